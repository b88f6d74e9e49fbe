''' <summary>
''' Applies business rules to pickups. Valida normalises the state, checks the date, the addresses
''' and the declared goods, and throws one combined message; Inserir and Alterar reach the
''' DAL.Recolhas singleton only after it passes. RegistarRecolha and AtribuirEstafeta apply their
''' own narrower checks and throw on the first failure. The remaining methods, including the Lista
''' overloads chosen by parameter types, forward to the same singleton, and
''' GerarGuiaEstafetaRecolhas feeds one of them into the report generator.
''' </summary>
Public Class Recolhas
    Inherits bllBase

    Shared adp_aux As DAL.Recolhas

    ''' <summary>
    ''' Mutates its argument: an Estado outside RecolhaEstados is reset to Registada before the
    ''' other checks, and that change stays even when validation then throws.
    ''' </summary>
    Shared Function Valida(ByVal umaRecolha As Classes.Recolha) As Boolean
        Dim erros As String = ""

        ' A Nothing request throws at once, before any message is combined.
        If umaRecolha Is Nothing Then Throw New Exception("Recolha inválida.")

        If Not [Enum].IsDefined(GetType(Classes.RecolhaEstados), umaRecolha.Estado) Then
            umaRecolha.Estado = Classes.RecolhaEstados.Registada
        End If

        ' Only the date part is compared, so a pickup later today passes and one for yesterday
        ' fails.
        If umaRecolha.DataRecolhaPedida.Date < Now.Date Then erros += "A recolha não pode ser anterior ao dia de hoje" & Environment.NewLine

        ' Each address failure is caught and its message appended, so both address problems appear
        ' in one exception. The delivery address is checked only for the Entrega type.
        Try
            If umaRecolha.Tipo = Classes.RecolhaTipos.Entrega Then
                bllMoradas.Valida(umaRecolha.MoradaEntrega)
            End If
        Catch ex As Exception
            erros += $"Erro na morada de entregua.{vbNewLine}{ex.Message}{vbNewLine}"
        End Try

        Try
            bllMoradas.Valida(umaRecolha.MoradaRecolha)
        Catch ex As Exception
            erros += $"Erro na morada de recolha.{vbNewLine}{ex.Message}{vbNewLine}"
        End Try

        ' Volumes may be Nothing, which leaves both totals at zero and so triggers the goods error
        ' below.
        Dim PesoTotal As Decimal = 0D
        Dim CaixasTotal As Short = 0
        If umaRecolha.Volumes IsNot Nothing Then umaRecolha.Volumes.ForEach(Sub(umVolume)
                                                                                PesoTotal += umVolume.Peso
                                                                                CaixasTotal += umVolume.Volumes
                                                                            End Sub)

        ' Weight and box count must both be non-zero, so volumes totalling 5 kg in 0 boxes still
        ' fail.
        If PesoTotal = 0 OrElse CaixasTotal = 0 Then
            erros += $"Tem de descrever a mercadoria a carregar."
        End If

        If erros <> "" Then Throw New Exception(erros)

        Return True
    End Function

    Shared Sub InserirEnvialia(ByVal umaRecolha As Classes.Recolha)
        Valida(umaRecolha)

    End Sub

    Shared Sub Inserir(ByVal umaRecolha As Classes.Recolha)
        ' The branch is taken whenever Valida returns, since it signals failure only by throwing.
        If Valida(umaRecolha) Then
            adp_aux = DAL.Recolhas.GetInstance
            adp_aux.Inserir(umaRecolha)
        End If
    End Sub

    Shared Sub Alterar(ByVal umaRecolha As Classes.Recolha)
        If Valida(umaRecolha) Then DAL.Recolhas.GetInstance.Alterar(umaRecolha)
    End Sub

    Shared Function Ficha(ByVal ID As Guid) As Classes.Recolha
        adp_aux = DAL.Recolhas.GetInstance
        Return adp_aux.Ficha(ID)
    End Function

    Shared Function Ficha(ByVal Numero As String) As Classes.Recolha
        adp_aux = DAL.Recolhas.GetInstance
        Return adp_aux.Ficha(Numero)
    End Function

    Shared Function Lista(ByVal Filial As String, ByVal Tipo As Classes.RecolhaTipos, Optional ByVal Empresa As String = "") As List(Of Classes.Recolha)
        adp_aux = DAL.Recolhas.GetInstance
        Return adp_aux.Lista(Filial, Tipo, Empresa)
    End Function

    Shared Function Lista(ByVal Filial As String, ByVal Tipo As Classes.RecolhaTipos, ByVal Empresa As String, ByVal DataInicio As Date, ByVal DataFim As Date) As List(Of Classes.Recolha)
        adp_aux = DAL.Recolhas.GetInstance
        Return adp_aux.Lista(Filial, Tipo, Empresa, DataInicio, DataFim)
    End Function

    Shared Function Lista(ByVal Filial As String, ByVal Tipo As Classes.RecolhaTipos, ByVal Dia As Date) As List(Of Classes.Recolha)
        adp_aux = DAL.Recolhas.GetInstance
        Return adp_aux.Lista(Filial, Tipo, Dia)
    End Function

    Shared Function Lista(ByVal Cliente As String, ByVal DataInicial As Date, ByVal DataFinal As Date) As List(Of Classes.Recolha)
        adp_aux = DAL.Recolhas.GetInstance
        Return adp_aux.Lista(Cliente, DataInicial, DataFinal)
    End Function

    ''' <summary>
    ''' These checks stop at the first failure. The DAL instance is stored in adp_aux before them,
    ''' so it is set even when a check throws.
    ''' </summary>
    Shared Sub RegistarRecolha(ByVal umaRecolha As Classes.Recolha)
        adp_aux = DAL.Recolhas.GetInstance
        If String.IsNullOrEmpty(umaRecolha.RecolhaExt) Then Throw New Exception("Tem de espefificar o nº da referência externa.")
        If String.IsNullOrEmpty(umaRecolha.ServicoMarcado) Then Throw New Exception("Tem de espefificar o serviço")
        ' Zero and negative box counts are both rejected.
        If umaRecolha.NCaixasMarcadas <= 0 Then Throw New Exception("O n.º de caixas tem de ser superior a 0.")
        adp_aux.RegistarRecolha(umaRecolha)
    End Sub

    Shared Sub AlterarEstado(ByVal Recolha As Guid, ByVal Operador As String, ByVal Motivo As String, ByVal Estado As Classes.RecolhaEstados)
        DAL.Recolhas.GetInstance.AlterarEstado(Recolha, Operador, Motivo, Estado)
    End Sub

    Shared Function NumeroRecolhasPendentes() As Integer
        adp_aux = DAL.Recolhas.GetInstance
        Return adp_aux.NumeroRecolhasPendentes()
    End Function

    Shared Function getRecolhasTransportaPorExportar() As List(Of Classes.clsCartas_Porte)
        adp_aux = DAL.Recolhas.GetInstance
        Return adp_aux.getRecolhasTransportaPorExportar()
    End Function

    Shared Sub RegistarRecolhaExterna(ByVal CartaPorte As Classes.clsCartas_Porte)
        adp_aux = DAL.Recolhas.GetInstance
        adp_aux.RegistarRecolhaExterna(CartaPorte)
    End Sub

    Shared Function getTiposVolume() As List(Of Classes.RecolhaVolume)
        Return DAL.Recolhas.GetInstance.getTiposVolume
    End Function

    ''' <summary>
    ''' Checks run in order and the first failure throws.
    ''' </summary>
    Shared Sub AtribuirEstafeta(ByVal registo As Classes.AtribuirRecolhaEstafeta)
        If registo Is Nothing Then Throw New Exception("Pedido inválido.")
        If String.IsNullOrEmpty(registo.Operador) Then Throw New Exception("Operador inválido.")
        If String.IsNullOrEmpty(registo.Estafeta) Then Throw New Exception("Estafeta inválido.")
        ' A route is required only when PorDefeito is set; otherwise an empty Rota is accepted.
        If String.IsNullOrEmpty(registo.Rota) AndAlso registo.PorDefeito Then Throw New Exception("Rota inválida.")

        DAL.Recolhas.GetInstance.AtribuirEstafeta(registo)
    End Sub

    ''' <summary>
    ''' The DAL call takes MarcarLido before Operador, the reverse of this method's parameter order.
    ''' </summary>
    Shared Function Lista(ByVal Estafeta As String, ByVal Data As Date, ByVal Operador As String, Optional ByVal MarcarLido As Boolean = False) As List(Of Classes.Recolha)
        Return DAL.Recolhas.GetInstance.Lista(Estafeta, Data, MarcarLido, Operador)
    End Function

    Shared Function Lista(ByVal Recolhas As List(Of String), ByVal Operador As String) As List(Of Classes.Recolha)
        Return DAL.Recolhas.GetInstance.Lista(Recolhas, Operador)
    End Function

    ''' <summary>
    ''' Nome is passed both as the name on the sheet and as the Operador argument of Lista.
    ''' </summary>
    Shared Function GerarGuiaEstafetaRecolhas(ByVal Estafeta As String, ByVal Dia As Date, ByVal Nome As String) As Classes.EtiquetaPDFReturn
        ' The courier's sheet is built from the pickups that Lista returns for that courier and
        ' day, which are marked as read.
        Return TransReports.Gerar.GerarGuiaEstafetaRecolhas(Nome, Dia, Lista(Estafeta, Dia, Nome, True))
    End Function

    Shared Sub RegistarRecolhaAlteracaoEstafeta(ByVal Recolha As Guid, ByVal Estafeta As String, ByVal Operador As String)
        DAL.Recolhas.GetInstance.RegistarRecolhaAlteracaoEstafeta(Recolha, Estafeta, Operador)
    End Sub

    Shared Sub MarcarComoLida(ByVal Recolhas As List(Of Guid))
        DAL.Recolhas.GetInstance.MarcarComoLida(Recolhas)
    End Sub

    Shared Function getEstafetaRecolhas(ByVal Estafeta As String) As List(Of Classes.Recolha)
        Return DAL.Recolhas.GetInstance.getEstafetaRecolhas(Estafeta)
    End Function

    Shared Sub RegistarRecolhas(ByVal Recolhas As List(Of Classes.RegistoRecolha))
        DAL.Recolhas.GetInstance.RegistarRecolhas(Recolhas)
    End Sub

    Shared Sub TransferirRecolhas(ByVal Transferencias As List(Of Classes.RecolhaTransferencia))
        DAL.Recolhas.GetInstance.TransferirRecolhas(Transferencias)
    End Sub

    Shared Sub RegistarLeitura(ByVal recolhas As List(Of String))
        DAL.Recolhas.GetInstance.RegistarLeitura(recolhas)
    End Sub

End Class
