' Business-layer entry points for waybills (cartas de porte) used by back-office screens, each
' reaching the data layer through the shared DAL.dalCartas_Porte.GetInstance() object. Most
' methods pass their arguments straight through and return the data layer's result unchanged. The
' alert and approval methods first check their input and throw a plain Exception with a Portuguese
' message before anything is written. A few methods do more work: ImprimirReclamacao loads a
' waybill and fills in its complaint lookups before rendering a PDF, getCartasPorteCOD trims its
' rows to the current user's branch, and the two COD delivery-guide methods build a delivery list
' and hand it to Gerar.
Imports Classes
Imports TransReports

Partial Public Class bllCartas_Porte
    Inherits BLL.bllBase

    ''' <summary>
    ''' Esta procedimento é usado quando foi detectado um problema a auditar
    ''' No momento apenas suporta auditoria para correios
    ''' </summary>
    Public Shared Sub AuditarVolume(ByVal auditoria As AuditoriaVolume)
        ' The audit record goes to the data layer as is; nothing here checks it, so a Nothing
        ' argument is passed on unchanged.
        DAL.dalCartas_Porte.GetInstance().AuditarVolume(auditoria)
    End Sub

    ''' <summary>
    ''' The whole list is handed over in one call, so any per-item handling happens in the data
    ''' layer.
    ''' </summary>
    Public Shared Sub AuditarVolumes(ByVal auditoria As List(Of AuditoriaVolume))
        DAL.dalCartas_Porte.GetInstance().AuditarVolumes(auditoria)
    End Sub

    Public Shared Function getAlertasFaturacao() As List(Of AlertaFaturacao)
        Return DAL.dalCartas_Porte.GetInstance().getAlertasFaturacao()
    End Function

    ''' <summary>
    ''' The checks run in this order and the first failure wins: an alert with no CartaPorte and an
    ''' empty Operador throws "Carta de porte inválida", not the operator message. IsNullOrEmpty
    ''' rejects Nothing and "", but an Observacoes of only spaces passes.
    ''' </summary>
    Public Shared Sub gravarAlerta(ByVal umAlerta As CartaPorteAlertaFaturacao)
        If (umAlerta Is Nothing) Then
            Throw New System.Exception("Alerta inválido")
        End If
        If (umAlerta.CartaPorte Is Nothing) Then
            Throw New System.Exception("Carta de porte inválida")
        End If
        If String.IsNullOrEmpty(umAlerta.Operador) Then
            Throw New System.Exception("Operador inválido")
        End If
        If String.IsNullOrEmpty(umAlerta.Observacoes) Then
            Throw New System.Exception("Descrição do alerta inválida")
        End If
        DAL.dalCartas_Porte.GetInstance().gravarAlerta(umAlerta)
    End Sub

    ''' <summary>
    ''' Only the alert and its waybill are checked; Operador is forwarded without any check, so an
    ''' empty or Nothing operator reaches the data layer.
    ''' </summary>
    Public Shared Sub EliminarCartaPorteAlerta(ByVal umAlerta As CartaPorteAlertaFaturacao, ByVal Operador As String)
        If (umAlerta Is Nothing) Then
            Throw New System.Exception("Alerta inválido")
        End If
        If (umAlerta.CartaPorte Is Nothing) Then
            Throw New System.Exception("Carta de porte inválida")
        End If
        DAL.dalCartas_Porte.GetInstance().EliminarCartaPorteAlerta(umAlerta, Operador)
    End Sub

    Public Shared Function getAlertaPorAprovarAdministracao() As List(Of PedidoAprovacaoAlerta)
        Return DAL.dalCartas_Porte.GetInstance().getAlertaPorAprovarAdministracao()
    End Function

    ''' <summary>
    ''' Alerta is a Byte, so callers can only pass values from 0 to 255; the value is forwarded
    ''' unchanged.
    ''' </summary>
    Public Shared Function getAlertaPorTratar(ByVal Alerta As Byte) As List(Of PedidoAprovacaoAlerta)
        Return DAL.dalCartas_Porte.GetInstance().getAlertaPorTratar(Alerta)
    End Function

    ''' <summary>
    ''' Marks a request as handled. Only Operador is required here, unlike
    ''' RegistarAlertaAprovarAdministracao, which requires OperadorAprovacao instead.
    ''' </summary>
    Public Shared Sub RegistarAlertaTratado(ByVal umPedido As PedidoAprovacaoAlerta)
        If (umPedido Is Nothing) Then
            Throw New System.Exception("Pedido inválido")
        End If
        If String.IsNullOrEmpty(umPedido.Operador) Then
            Throw New Exception("Utilizador inválido")
        End If
        DAL.dalCartas_Porte.GetInstance().RegistarAlertaTratado(umPedido)
    End Sub

    ''' <summary>
    ''' Approval by administration checks OperadorAprovacao, not Operador, so a request whose
    ''' Operador is empty still passes this check.
    ''' </summary>
    Public Shared Sub RegistarAlertaAprovarAdministracao(ByVal umPedido As PedidoAprovacaoAlerta)
        If (umPedido Is Nothing) Then
            Throw New System.Exception("Pedido inválido")
        End If
        If String.IsNullOrEmpty(umPedido.OperadorAprovacao) Then
            Throw New Exception("Administrador inválido")
        End If
        DAL.dalCartas_Porte.GetInstance().RegistarAlertaAprovarAdministracao(umPedido)
    End Sub

    Public Shared Function Lista(ByVal Barcodes As List(Of String)) As List(Of clsCartas_Porte)
        Return DAL.dalCartas_Porte.GetInstance().Lista(Barcodes)
    End Function

    Public Shared Sub RegistarEntregas(ByVal Entregas As List(Of RegistoEntrega))
        DAL.dalCartas_Porte.GetInstance().RegistarEntregas(Entregas)
    End Sub

    Public Shared Function getPODsDigitais() As List(Of PODDigital)
        Return DAL.dalCartas_Porte.GetInstance().getPODsDigitais()
    End Function

    ''' <summary>
    ''' Receives the Guid identifiers of the digital proofs of delivery to remove, matching the
    ''' items returned by getPODsDigitais.
    ''' </summary>
    Public Shared Sub EliminarPODsDigitais(ByVal Pods As List(Of System.Guid))
        DAL.dalCartas_Porte.GetInstance().EliminarPODsDigitais(Pods)
    End Sub

    ''' <summary>
    ''' Cliente and CartaPorte are forwarded without validation.
    ''' </summary>
    Public Shared Sub PedidoAnulacaoCartaPorteCliente(ByVal CartaPorte As System.Guid, ByVal Cliente As String)
        DAL.dalCartas_Porte.GetInstance().PedidoAnulacaoCartaPorteCliente(CartaPorte, Cliente)
    End Sub

    Public Shared Function ExistTrackingNumbers(ByVal TrackingNumbers As List(Of String)) As List(Of String)
        Return DAL.dalCartas_Porte.GetInstance().ExistTrackingNumbers(TrackingNumbers)
    End Function

    Public Shared Sub InserirCartasPorteUPS(ByVal CartasPorte As List(Of clsCartas_Porte))
        DAL.dalCartas_Porte.GetInstance().InserirCartasPorteUPS(CartasPorte)
    End Sub

    Public Shared Sub AlterarCartaPorteCliente(ByVal ID As System.Guid, ByVal Cliente As String, ByVal Operador As String)
        DAL.dalCartas_Porte.GetInstance.AlterarCartaPorteCliente(ID, Cliente, Operador)
    End Sub

    ''' <summary>
    ''' Loads the waybill by its number and returns Nothing when either the waybill or its complaint
    ''' is missing, so callers must check for Nothing before using the PDF result.
    ''' </summary>
    Public Shared Function ImprimirReclamacao(ByVal CartaPorte As String) As EtiquetaPDFReturn
        Dim umaCartaPorte = DAL.dalCartas_Porte.GetInstance().FichaNumero(CartaPorte)
        If umaCartaPorte Is Nothing OrElse umaCartaPorte.Reclamacao Is Nothing Then
            Return Nothing
        Else
            ' The complaint type is looked up only when TipoId holds non-blank text; a Nothing,
            ' empty or whitespace id leaves Tipo as loaded.
            If Not String.IsNullOrWhiteSpace(umaCartaPorte.Reclamacao.TipoId) Then
                umaCartaPorte.Reclamacao.Tipo = Reclamacoes.getTipoReclamacao(umaCartaPorte.Reclamacao.TipoId)
            End If
            ' The package type follows the same rule, using TipoEmbalagemId and
            ' bllTipos_Pacote.Ficha.
            If Not String.IsNullOrWhiteSpace(umaCartaPorte.Reclamacao.TipoEmbalagemId) Then
                umaCartaPorte.Reclamacao.TipoEmbalagem = bllTipos_Pacote.Ficha(umaCartaPorte.Reclamacao.TipoEmbalagemId)
            End If
            ' Both lookups must be filled before this call, because the waybill object is passed
            ' to the PDF generator in its current state.
            Return Gerar.ImprimirReclamacao(umaCartaPorte)
        End If
    End Function

    Public Shared Function Pesquisa(ByVal parametros As PesquisaCartasPorte) As List(Of clsCartas_Porte)
        Return DAL.dalCartas_Porte.GetInstance().Pesquisa(parametros)
    End Function

    Public Shared Function getCartaPorteLogs(ByVal ID As System.Guid) As List(Of CartaPorteLog)
        Return DAL.dalCartas_Porte.GetInstance.getCartaPorteLogs(ID)
    End Function

    Public Shared Sub AnularCartaPorteDAC(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Operador As String)
        ' The data-layer instance is stored in the shared field adp_aux and then used through that
        ' field, rather than through a local variable as the other methods do.
        adp_aux = DAL.dalCartas_Porte.GetInstance()

        adp_aux.AnularCartaPorteDAC(Serie, Carta_Porte, Operador)

    End Sub

    Public Shared Sub AdicionarCartaPorteDAC(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Operador As String)
        ' Same pattern as AnularCartaPorteDAC: adp_aux is set first and then used to add the DAC
        ' entry.
        adp_aux = DAL.dalCartas_Porte.GetInstance()

        adp_aux.AdicionarCartaPorteDAC(Serie, Carta_Porte, Operador)

    End Sub

    Public Shared Function getCartasPorteAvisosExtras(ByVal Cliente As String, ByVal Servico As String, ByVal CodigoPostalOrigem As String, _
                                                      ByVal LocalidadeOrigem As String, ByVal PaisOrigem As String, ByVal CodigoPostalDestino As String, _
                                                      ByVal LocalidadeDestino As String, ByVal PaisDestino As String, ByVal TipoPacote As String) As List(Of String)
        ' The nine filters are passed by position, so their order here must match the data-layer
        ' signature exactly.
        Return DAL.dalCartas_Porte.GetInstance().getCartasPorteAvisosExtras(Cliente, Servico, CodigoPostalOrigem, LocalidadeOrigem, PaisOrigem, CodigoPostalDestino, LocalidadeDestino, PaisDestino, TipoPacote)
    End Function

    Public Shared Function getCartasPorteAvisosRedur(ByVal CodigoPostalDestino As String, ByVal PaisDestino As String) As List(Of String)
        Return DAL.dalCartas_Porte.GetInstance().getCartasPorteAvisosRedur(CodigoPostalDestino, PaisDestino)
    End Function

    ''' <summary>
    ''' Returns the data layer's Boolean for the destination postcode, locality and country with no
    ''' further logic.
    ''' </summary>
    Public Shared Function getSeZonaExtentidaUPS(ByVal CodigoPostalDestino As String, ByVal LocalidadeDestino As String, ByVal PaisDestino As String) As Boolean
        Return DAL.dalCartas_Porte.GetInstance().getSeZonaExtentidaUPS(CodigoPostalDestino, LocalidadeDestino, PaisDestino)
    End Function

    ''' <summary>
    ''' Proof of delivery is recorded against an external waybill number (Carta_Porte_Ext) for a
    ''' company; Registar_Provas_Entrega_Int below records it by internal series and number, with a
    ''' signature.
    ''' </summary>
    Public Shared Sub Registar_Provas_Entrega(ByVal Empresa As String, ByVal Carta_Porte_Ext As String, ByVal URL As String)
        DAL.dalCartas_Porte.GetInstance.Registar_Provas_Entrega(Empresa, Carta_Porte_Ext, URL)
    End Sub

    Public Shared Sub Registar_Provas_Entrega_Int(ByVal Serie As String, ByVal Carta_Porte As String, ByVal Assinatura As String, ByVal URL As String)
        DAL.dalCartas_Porte.GetInstance().Registar_Provas_Entrega_Int(Serie, Carta_Porte, Assinatura, URL)
    End Sub

    ''' <summary>
    ''' Users whose branch is exactly "sede" get every row. Everyone else only gets rows whose
    ''' Filial column equals their own branch.
    ''' </summary>
    Public Shared Function getCartasPorteCOD() As DataTable
        Dim Dados As DataTable = DAL.dalCartas_Porte.GetInstance().getCartasPorteCOD

        ' A Nothing table is returned as Nothing, because the filter is skipped when Dados is
        ' Nothing.
        If Dados IsNot Nothing AndAlso bllUtilizadores.UtilizadorAtual.Filial <> "sede" Then

            ' Single quotes in the branch name are doubled so the DataTable filter expression
            ' stays valid; a branch O'Neil becomes Filial = 'O''Neil'. The Count check is needed
            ' because CopyToDataTable throws on an empty row set.
            If Dados.Select("Filial = '" & Replace(bllUtilizadores.UtilizadorAtual.Filial, "'", "''") & "'").Count > 0 Then
                ' Builds a new table from only the matching rows: with 10 rows, 3 of them for
                ' branch Porto, a Porto user gets a 3-row table.
                Dados = Dados.Select("Filial = '" & Replace(bllUtilizadores.UtilizadorAtual.Filial, "'", "''") & "'").ToList.CopyToDataTable
            Else
                ' When no row matches, the table is emptied in place, so the caller gets an empty
                ' table that keeps its columns instead of Nothing.
                Dados.Clear()
            End If

        End If

        Return Dados
    End Function

    ''' <summary>
    ''' Argument order differs from AnularCartaPorteDAC and AdicionarCartaPorteDAC: here the number
    ''' comes before the series.
    ''' </summary>
    Public Shared Sub AlterarServico(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Servico As String, ByVal Utilizador As String)
        DAL.dalCartas_Porte.GetInstance().AlterarServico(Carta_Porte, Serie, Servico, Utilizador)
    End Sub

    Public Shared Function Ver_CP_Seguimentos(ByVal Servico As String, ByVal Datas As Boolean, ByVal Data_Inicio As Date, ByVal Data_Fim As Date, ByVal Empresa As String) As List(Of clsCliente_Cartas_Porte)
        Return DAL.dalCartas_Porte.GetInstance().Ver_CP_Seguimentos(Servico, Datas, Data_Inicio, Data_Fim, Empresa)
    End Function

    Public Shared Function Ver_CP_SeguimentosReclamadas(ByVal Servico As String, ByVal Datas As Boolean, ByVal Data_Inicio As Date, ByVal Data_Fim As Date, ByVal Empresa As String) As List(Of clsCliente_Cartas_Porte)
        Return DAL.dalCartas_Porte.GetInstance().Ver_CP_SeguimentosReclamadas(Servico, Datas, Data_Inicio, Data_Fim, Empresa)
    End Function

    ''' <summary>
    ''' ID is a String here, unlike the Guid IDs used elsewhere in this class; the two Boolean flags
    ''' and the operator are forwarded as given.
    ''' </summary>
    Public Shared Sub AlterarSeguimentoObservacoes(ByVal ID As String, ByVal Observacoes As String, ByVal Erro_Faturacao As Boolean, ByVal AcompanhamentoManual As Boolean, ByVal Operador As String)
        DAL.dalCartas_Porte.GetInstance().AlterarSeguimentoObservacoes(ID, Observacoes, Erro_Faturacao, AcompanhamentoManual, Operador)
    End Sub

    Public Shared Function ListaAbertas() As List(Of clsCliente_Cartas_Porte)
        Return DAL.dalCartas_Porte.GetInstance().ListaAbertas()
    End Function

    Public Shared Function Ver_CP_Espera_Levantamento(ByVal Empresa As String, ByVal Servico As String) As List(Of clsCliente_Cartas_Porte)
        Return DAL.dalCartas_Porte.GetInstance().Ver_CP_Espera_Levantamento(Empresa, Servico)
    End Function

    Public Shared Function Ver_Cartas_Porte_Seguro() As List(Of CartaPorteSeguro)
        Return DAL.dalCartas_Porte.GetInstance().Ver_Cartas_Porte_Seguro()
    End Function

    Public Shared Sub Registar_Seguro(ByVal lstCPs As List(Of CartaPorteSeguro))
        DAL.dalCartas_Porte.GetInstance().Registar_Seguro(lstCPs)
    End Sub

    Public Shared Function Ver_Cartas_Portes_CODs_Cartas(ByVal ID As System.Guid) As DataTable
        Return DAL.dalCartas_Porte.GetInstance().Ver_Cartas_Portes_CODs_Cartas(ID)
    End Function
    Public Shared Function Ver_Cartas_Portes_DACs_Cartas(ByVal ID As System.Guid) As DataTable
        Return DAL.dalCartas_Porte.GetInstance().Ver_Cartas_Portes_DACs_Cartas(ID)
    End Function
    ''' <summary>
    ''' Returns the count computed by the data layer, with no adjustment here.
    ''' </summary>
    Public Shared Function Numero_CP_Espera_Guias() As Integer
        Return DAL.dalCartas_Porte.GetInstance().Numero_CP_Espera_Guias()
    End Function

    Public Shared Function Ver_CP_Seguimentos_Cliente(ByVal Cliente As String, ByVal Datas As Boolean, ByVal Data_Inicio As Date, ByVal Data_Fim As Date) As List(Of clsServico_Cartas_Porte)
        Return DAL.dalCartas_Porte.GetInstance().Ver_CP_Seguimentos_Cliente(Cliente, Datas, Data_Inicio, Data_Fim)
    End Function

    ''' <summary>
    ''' Returns the Guid produced by the data layer for this dispatch of DAC waybills; callers can
    ''' use it to refer to the batch.
    ''' </summary>
    Public Shared Function Registar_Envio_Cartas_Portes_DACs(ByVal Lista As List(Of clsCliente_Carta_Porte_DACs)) As System.Guid
        Return DAL.dalCartas_Porte.GetInstance().Registar_Envio_Cartas_Portes_DACs(Lista)
    End Function

    Public Shared Function Ver_Cartas_Portes_DACs_Abertas(ByVal Empresa As String) As List(Of clsCliente_Carta_Porte_DACs)
        Return DAL.dalCartas_Porte.GetInstance.Ver_Cartas_Portes_DACs_Abertas(Empresa)
    End Function

    Public Shared Function Ver_Cartas_Portes_DACs_Falta_Assinatura(ByVal Empresa As String) As List(Of clsCliente_Carta_Porte_DACs)
        Return DAL.dalCartas_Porte.GetInstance().Ver_Cartas_Portes_DACs_Falta_Assinatura(Empresa)
    End Function

    Public Shared Function Ver_Cartas_Portes_DACs_Abertas_Exportar(ByVal Empresa As String) As DataTable
        Return DAL.dalCartas_Porte.GetInstance().Ver_Cartas_Portes_DACs_Abertas_Exportar(Empresa)
    End Function

    Public Shared Sub Alterar_Carta_Porte_DACs(ByVal umaCarta_Porte As clsCarta_Porte_DACs)
        DAL.dalCartas_Porte.GetInstance().Alterar_Carta_Porte_DACs(umaCarta_Porte)
    End Sub

    Public Shared Sub Alterar_Carta_Porte_CODs(ByVal umaCarta_Porte As clsCarta_Porte_CODs)
        DAL.dalCartas_Porte.GetInstance().Alterar_Carta_Porte_CODs(umaCarta_Porte)
    End Sub

    Public Shared Function Ver_Cartas_Portes_CODs_Abertas_Exportar(ByVal Empresa As String) As DataTable
        Return DAL.dalCartas_Porte.GetInstance().Ver_Cartas_Portes_CODs_Abertas_Exportar(Empresa)
    End Function

    ''' <summary>
    ''' COD counterpart of Registar_Envio_Cartas_Portes_DACs, also returning the Guid from the data
    ''' layer.
    ''' </summary>
    Public Shared Function Registar_Envio_Cartas_Portes_CODs(ByVal Lista As List(Of clsCliente_Carta_Porte_CODs)) As System.Guid
        Return DAL.dalCartas_Porte.GetInstance().Registar_Envio_Cartas_Portes_CODs(Lista)
    End Function

    Public Shared Function Ver_Cartas_Portes_CODs_Abertas(ByVal Empresa As String) As List(Of clsCliente_Carta_Porte_CODs)
        Return DAL.dalCartas_Porte.GetInstance().Ver_Cartas_Portes_CODs_Abertas(Empresa)
    End Function

    Public Shared Function Ver_Cartas_Portes_CODs_Falta_Assinatura(ByVal Empresa As String) As List(Of clsCliente_Carta_Porte_CODs)
        Return DAL.dalCartas_Porte.GetInstance().Ver_Cartas_Portes_CODs_Falta_Assinatura(Empresa)
    End Function

    Public Shared Function Ver_Cartas_Portes_CODs_Falta_Assinatura_Exportar(ByVal Empresa As String) As DataTable
        Return DAL.dalCartas_Porte.GetInstance().Ver_Cartas_Portes_CODs_Falta_Assinatura_Exportar(Empresa)
    End Function

    ''' <summary>
    ''' Also returns a Guid from the data layer, here for recording an email for the listed COD
    ''' waybills.
    ''' </summary>
    Public Shared Function RegistarEmailCartasPortesCODs(ByVal Lista As List(Of clsCliente_Carta_Porte_CODs)) As System.Guid
        Return DAL.dalCartas_Porte.GetInstance().RegistarEmailCartasPortesCODs(Lista)
    End Function

    Public Shared Sub AlterarCartaPorteEmpresa(ByVal alteracao As CartaPorteEmpresa, ByVal Operador As String)
        DAL.dalCartas_Porte.GetInstance().AlterarCartaPorteEmpresa(alteracao, Operador)
    End Sub

    ''' <summary>
    ''' Builds the COD delivery list for one courier and date, then passes the same Estafeta and
    ''' Data to Gerar, so the guide's header and its rows refer to the same courier and day.
    ''' </summary>
    Public Shared Function GerarGuiaEntregasCOD(ByVal Estafeta As String, ByVal Data As Date) As EtiquetaPDFReturn
        Dim Lista = ListaEntregasCOD(Estafeta, Data)
        Return Gerar.GerarGuiaEntregasCOD(Estafeta, Data, Lista)
    End Function

    ''' <summary>
    ''' Same as GerarGuiaEntregasCOD but for all couriers: the list comes from ListaEntregasCODTodos
    ''' for the given date only.
    ''' </summary>
    Public Shared Function GerarGuiaEntregasCODTodos(ByVal Data As Date) As EtiquetaPDFReturn
        Dim Lista = ListaEntregasCODTodos(Data)
        Return Gerar.GerarGuiaEntregasCODTodos(Data, Lista)
    End Function

End Class
