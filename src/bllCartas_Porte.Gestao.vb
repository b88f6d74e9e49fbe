' Business-layer entry points for consignment notes (cartas de porte). Most methods get the
' dalCartas_Porte singleton, often storing it in the shared adp_aux field first, and hand back its
' result unchanged. The methods that do more fall into a few groups. Several list and detail
' methods fill each returned record with its packages and states through bllCP_Pacotes and
' bllCP_Estados. The label, summary, guide and day-close methods pass a DAL table to Gerar to
' build PDF output. Anular cancels shipments with UPS or Envialia and emails the operator's
' address when that fails. The extra-cost and manual-price methods validate their input before
' writing. The UPS accounts list is cached in a shared field.
Imports TransReports

Partial Public Class bllCartas_Porte
    Inherits bllBase

    ''' <summary>
    ''' Hands the record straight to the DAL singleton; any validation rules, and any exception they
    ''' raise, come from the DAL, not from this layer.
    ''' </summary>
    Private Shared Sub Validar(ByRef umaCarta_Porte As Classes.clsCartas_Porte)
        DAL.dalCartas_Porte.GetInstance().Validar(umaCarta_Porte)
    End Sub

    ''' <summary>
    ''' Delegates numbering to the DAL, passing the record by reference so the DAL receives the
    ''' caller's own variable.
    ''' </summary>
    Private Shared Sub getNextNumber(ByRef umaCarta_Porte As Classes.clsCartas_Porte)
        DAL.dalCartas_Porte.GetInstance().getNextNumber(umaCarta_Porte)
    End Sub

    Private Shared Sub getFilial(ByRef umaCarta_Porte As Classes.clsCartas_Porte)
        DAL.dalCartas_Porte.GetInstance().getFilial(umaCarta_Porte)
    End Sub

    ''' <summary>
    ''' Inserts through the DAL with no checks here; callers that need validation, numbering or
    ''' branch assignment must call those helpers themselves before this.
    ''' </summary>
    Private Shared Sub InserirCP(ByRef umaCarta_Porte As Classes.clsCartas_Porte)
        DAL.dalCartas_Porte.GetInstance().Inserir(umaCarta_Porte)
    End Sub

    ''' <summary>
    ''' The operator name is passed through to the DAL update together with the record.
    ''' </summary>
    Private Shared Sub AlterarCP(ByRef umCarta_Porte As Classes.clsCartas_Porte, ByVal Operador As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.Alterar(umCarta_Porte, Operador)
    End Sub

    ''' <summary>
    ''' A note is identified by the pair of number and series, here and in the other methods that
    ''' take Carta_Porte and Serie.
    ''' </summary>
    Public Shared Sub Eliminar(ByVal Carta_Porte As Integer, ByVal Serie As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.Eliminar(Carta_Porte, Serie)
    End Sub

    Public Shared Function Lista() As List(Of Classes.clsCartas_Porte)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Lista()
    End Function
    Public Shared Function ListaEntregasCOD(ByVal Estafeta As String, ByVal Data As Date) As List(Of Classes.clsEstafetasEntregasCOD)
        Return DAL.dalCartas_Porte.GetInstance.ListaEntregasCOD(Estafeta, Data)
    End Function
    Public Shared Function ListaEntregasCODTodos(ByVal Data As Date) As List(Of Classes.clsEstafetasEntregasCOD)
        Return DAL.dalCartas_Porte.GetInstance.ListaEntregasCODTodos(Data)
    End Function
    Public Shared Function ListaEntregasEstafeta(ByVal Estafeta As String, ByVal Data As Date) As List(Of Classes.clsEntregasEstafeta)
        Return DAL.dalCartas_Porte.GetInstance.ListaEntregasEstafeta(Estafeta, Data)
    End Function
    ''' <summary>
    ''' Each UPS note returned by the DAL gets its Pacotes list loaded separately, so the work grows
    ''' by one bllCP_Pacotes.Lista call per note. The notes are changed in place and the same list
    ''' is returned.
    ''' </summary>
    Public Shared Function Lista_UPS() As List(Of Classes.clsCarta_Porte_UPS)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Dim X = adp_aux.Lista_UPS()
        For Each CP In X
            CP.Pacotes = bllCP_Pacotes.Lista(CP.Carta_Porte, CP.Serie)
        Next
        Return X
    End Function

    ''' <summary>
    ''' The lookup is by the external carrier's number, scoped to the external company passed in
    ''' Empresa.
    ''' </summary>
    Public Shared Function PesquisaNumeroCartaPorteExt(ByVal Numero_Carta_Porte_Ext As String, ByVal Empresa As String) As Classes.clsCartas_Porte
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.PesquisaNumeroCartaPorteExt(Numero_Carta_Porte_Ext, Empresa)
    End Function
    Public Shared Function FichaNumero(ByVal CartaPorte As String) As Classes.clsCartas_Porte
        Return DAL.dalCartas_Porte.GetInstance.FichaNumero(CartaPorte)
    End Function
    Public Shared Function Ficha(ByVal Carta_Porte As Integer, ByVal Serie As String) As Classes.clsCartas_Porte
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Ficha(Carta_Porte, Serie)
    End Function
    Public Shared Function Ficha(ByVal ID As String) As Classes.clsCartas_Porte
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Ficha(ID)
    End Function
    ''' <summary>
    ''' Prepares a note to be used as the template for a new one. The object passed in is modified
    ''' and returned, so the caller's instance changes too. When it is Nothing, a blank note is
    ''' created first.
    ''' </summary>
    Public Shared Function Duplicar(ByVal umaCartaPorte As Classes.clsCartas_Porte) As Classes.clsCartas_Porte
        If umaCartaPorte Is Nothing Then
            umaCartaPorte = New Classes.clsCartas_Porte
        End If
        ' The customer's record is read because the branch below needs its payment defaults.
        Dim UserInc = bllUtilizadores.FichaCompleta(umaCartaPorte.Cliente)
        ' Clears the state, number, series, external carrier references, pickup number and user,
        ' so the copy starts open and has no link to the source note's identity or shipments.
        umaCartaPorte.Estado = "Aberta"
        umaCartaPorte.Carta_Porte = 0
        umaCartaPorte.Serie = ""
        umaCartaPorte.Empresa_Externa = ""
        umaCartaPorte.Num_Carta_Porte_Ext = ""
        umaCartaPorte.Servico_Ext = ""
        umaCartaPorte.N_Recolha = ""
        umaCartaPorte.Utilizador = Nothing

        ' The note keeps its own payment settings only when freight is billed to Conta, or when it
        ' is Transportado with a third-party account other than the literal shown. In every other
        ' case the four payment fields are reset to the customer's defaults. For example, a
        ' Transportado note whose ContaTerceiros equals that literal takes UserInc's values.
        If Not (umaCartaPorte.PagamentoPortes = Classes.PagamentoPortesTipo.Conta OrElse (umaCartaPorte.PagamentoPortes = Classes.PagamentoPortesTipo.Transportado AndAlso umaCartaPorte.ContaTerceiros <> "Y6W565")) Then
            umaCartaPorte.PagamentoPortes = UserInc.PagamentoPortes
            umaCartaPorte.ContaTerceiros = UserInc.ContaTerceiros
            umaCartaPorte.PagamentoDespesasAlfandegarias = UserInc.PagamentoDespesasAlfandegarias
            umaCartaPorte.PagamentoDespesasAlfandegariasConta = UserInc.PagamentoDespesasAlfandegariasConta
        End If

        Return umaCartaPorte
    End Function
    ''' <summary>
    ''' Ficha2 returns Nothing when the DAL finds no note. Otherwise the note comes back with both
    ''' its packages and its state history loaded.
    ''' </summary>
    Public Shared Function Ficha2(ByVal Carta_Porte As String) As Classes.clsCartas_Porte
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Dim umaCarta_Porte = adp_aux.Ficha2(Carta_Porte)
        If umaCarta_Porte IsNot Nothing Then
            ' Packages and states are keyed by the number and series the DAL just returned, so
            ' they load only after that lookup succeeds.
            umaCarta_Porte.Pacotes = bllCP_Pacotes.Lista(umaCarta_Porte.Carta_Porte, umaCarta_Porte.Serie)
            umaCarta_Porte.Estados = bllCP_Estados.Lista(umaCarta_Porte.Carta_Porte, umaCarta_Porte.Serie)
        End If

        Return umaCarta_Porte
    End Function

    ''' <summary>
    ''' The three Historico overloads narrow the query progressively: by date range only, then by
    ''' customer as well, then paged by page number and records per page. Both paging arguments are
    ''' Short.
    ''' </summary>
    Public Shared Function Historico(ByVal DataInicio As Date, ByVal DataFim As Date) As DataTable
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Historico(DataInicio, DataFim)
    End Function
    ''' <summary>
    ''' The two Lista_Faturacao overloads select the notes for invoicing either from an explicit
    ''' list of note identifiers or from a date range.
    ''' </summary>
    Public Shared Function Lista_Faturacao(ByVal Carta_Porte As List(Of String)) As List(Of Classes.clsCartas_Porte)
        Return DAL.dalCartas_Porte.GetInstance.Lista_Faturacao(Carta_Porte)
    End Function
    Public Shared Function Lista_Faturacao(ByVal DataInicio As Date, ByVal DataFim As Date) As List(Of Classes.clsCartas_Porte)
        Return DAL.dalCartas_Porte.GetInstance.Lista_Faturacao(DataInicio, DataFim)
    End Function
    Public Shared Function Historico(ByVal Cliente As String, ByVal DataInicio As Date, ByVal DataFim As Date) As DataTable
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Historico(Cliente, DataInicio, DataFim)
    End Function
    Public Shared Function Historico(ByVal Cliente As String, ByVal DataInicio As Date, ByVal DataFim As Date, ByVal Pagina As Short, ByVal Numero_Registos As Short) As DataTable
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Historico(Cliente, DataInicio, DataFim, Pagina, Numero_Registos)
    End Function
    Public Shared Function Abertas(ByVal Cliente As String) As DataTable
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Abertas(Cliente)
    End Function
    ''' <summary>
    ''' Fechar_Dia performs the day close for a customer, recording the operator. Fecho_Dia, further
    ''' down, only reads the closing data for a given day.
    ''' </summary>
    Public Shared Sub Fechar_Dia(ByVal Cliente As String, ByVal Operador As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.Fechar_Dia(Cliente, Operador)
    End Sub
    Public Shared Function Lista_Cartas_Porte_N_Ext(ByVal Empresa As String, ByVal Cartas_Porte As List(Of String)) As List(Of Classes.clsCarta_Porte_Cliente)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Lista_Cartas_Porte_N_Ext(Empresa, Cartas_Porte)
    End Function
    ''' <summary>
    ''' Unlike Lista_Cartas_Porte_N_Ext, this variant takes no company argument and goes to a
    ''' separate UPS-specific DAL query.
    ''' </summary>
    Public Shared Function Lista_Cartas_Porte_N_Ext_UPS(ByVal Cartas_Porte As List(Of String)) As List(Of Classes.clsCarta_Porte_Cliente)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Lista_Cartas_Porte_N_Ext_UPS(Cartas_Porte)
    End Function
    Public Shared Function Ver_Carta_Porte_N_Ext(ByVal Empresa As String, ByVal Cartas_Porte As String) As Classes.clsCarta_Porte_Cliente
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Ver_Carta_Porte_N_Ext(Empresa, Cartas_Porte)
    End Function
    Public Shared Function Fecho_Dia(ByVal Cliente As String, ByVal Dia As Date) As DataTable
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Fecho_Dia(Cliente, Dia)
    End Function
    Public Shared Sub Alterar_Carta_Porte_Empresa_Ext(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Empresa_Externa As String, ByVal Num_Carta_Porte_Ext As String, ByVal Servico_Ext As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.Alterar_Carta_Porte_Empresa_Ext(Serie, Carta_Porte, Empresa_Externa, Num_Carta_Porte_Ext, Servico_Ext)
    End Sub
    ''' <summary>
    ''' This overload takes an explicit event date. The two AlterarEstado overloads below leave the
    ''' date to the DAL and optionally omit the operator.
    ''' </summary>
    Public Shared Sub Alterar_Estado(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Estado As String, ByVal Observacoes As String, ByVal Operador As String, ByVal Data As Date)
        DAL.dalCartas_Porte.GetInstance.Alterar_Estado(Carta_Porte, Serie, Estado, Observacoes, Operador, Data)
    End Sub
    Public Shared Sub AlterarEstado(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Estado As String, ByVal Observacoes As String, ByVal Operador As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.AlterarEstado(Carta_Porte, Serie, Estado, Observacoes, Operador)
    End Sub
    Public Shared Sub AlterarEstado(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Estado As String, ByVal Observacoes As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.AlterarEstado(Carta_Porte, Serie, Estado, Observacoes)
    End Sub
    ''' <summary>
    ''' This overload adds a validation value ahead of the state. Because every argument here is a
    ''' String, the argument order must match this signature exactly.
    ''' </summary>
    Public Shared Sub Alterar_Estado(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Validacao As String, ByVal Estado As String, ByVal Observacoes As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.Alterar_Estado(Carta_Porte, Serie, Validacao, Estado, Observacoes)
    End Sub
    Public Shared Sub Anular(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Cliente As String, ByVal Operador As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.Anular(Carta_Porte, Serie, Cliente, Operador)
    End Sub
    ''' <summary>
    ''' The customer-side cancellation takes a nullable Guid as the note's identifier, plus a number
    ''' and the customer, and goes straight to the DAL.
    ''' </summary>
    Public Shared Sub AnularCPCliente(ByVal ID As Guid?, ByVal Numero As String, ByVal Cliente As String)
        DAL.dalCartas_Porte.GetInstance.AnularCPCliente(ID, Numero, Cliente)
    End Sub
    ''' <summary>
    ''' Cancels the shipment with the external carrier chosen by Empresa_Externa, compared
    ''' case-insensitively. Any other carrier value does nothing. This method does not change the
    ''' note's own record.
    ''' </summary>
    Public Shared Sub Anular(ByVal CartaPorte As Classes.clsCartas_Porte, ByVal Operador As String, ByVal Email As String)
        Try
            Select Case CartaPorte.Empresa_Externa.ToLower
                Case "ups"
                    ' UPS cancellation uses the customer's own UPS credentials, so a missing
                    ' customer is reported as an exception before any call is made.
                    Dim UserInc = bllUtilizadores.Ficha(CartaPorte.Cliente)
                    If UserInc Is Nothing Then
                        Throw New Exception("O cliente não foi encontrado!")
                    End If
                    With CartaPorte
                        Integration.Fornecedores.UPS.Service.Eliminar(.Num_Carta_Porte_Ext, UserInc.UPS_User, UserInc.UPS_Pass)
                    End With
                Case "envia"
                    ' Envialia is contacted only when the external number starts with "0". Other
                    ' numbers are skipped without an error.
                    If CartaPorte.Num_Carta_Porte_Ext.StartsWith("0") Then
                        Integration.Fornecedores.Envialia.Client.Eliminar(CartaPorte.Num_Carta_Porte_Ext, CartaPorte.AgenciaEnvialia, CartaPorte.CodigoClienteEnvialia)
                    End If
            End Select
        Catch ex As Exception
            SendEmailErroAnulacao(CartaPorte.CartaPorte, CartaPorte.Empresa_Externa, ex.Message, Email, Operador)
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds an HTML body naming the note, the company and the error message, and sends it to the
    ''' single address given. Any exception while sending is discarded, so a mail problem never
    ''' replaces the original cancellation error.
    ''' </summary>
    Private Shared Sub SendEmailErroAnulacao(ByVal CartaPorte As String, ByVal Empresa As String, ByVal Erro As String, ByVal email As String, ByVal operador As String)
        Try
            Dim html = String.Format("Não foi possível anular a carta de porte {0} na {1}.<br />{2}", CartaPorte, Empresa, Erro)
            Dim umEmail As New Classes.Email
            umEmail.Assunto = "Erro ao anular carta de porte"
            umEmail.Texto = html
            umEmail.Operador = operador
            umEmail.ToList = New List(Of String)
            umEmail.ToList.Add(email)
            Emails.Enviar(umEmail)
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Function Numero_CP_Abertas(ByVal Cliente As String) As Integer
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Numero_CP_Abertas(Cliente)
    End Function

    ''' <summary>
    ''' Returns the notes still to be checked for a company and date range. Packages and states are
    ''' loaded per note, which costs two extra calls for each record returned.
    ''' </summary>
    Public Shared Function Lista_Em_Falta_Verificar(ByVal Data_Inicio As Date, ByVal Data_Fim As Date, ByVal Empresa As String) As List(Of Classes.clsCartas_Porte)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Dim ListaX = adp_aux.Lista_Em_Falta_Verificar(Data_Inicio, Data_Fim, Empresa)
        For Each umaC In ListaX
            umaC.Pacotes = bllCP_Pacotes.Lista(umaC.Carta_Porte, umaC.Serie)
            umaC.Estados = bllCP_Estados.Lista(umaC.Carta_Porte, umaC.Serie)

        Next
        Return ListaX
    End Function
    ''' <summary>
    ''' The second version is filtered by company, branch and a single day, and returns per-customer
    ''' rows instead of full notes.
    ''' </summary>
    Public Shared Function Lista_Em_Falta_Verificar_2(ByVal Empresa As String, ByVal Filial As String, ByVal Dia As Date) As List(Of Classes.ClientesPorVerificar)
        Return DAL.dalCartas_Porte.GetInstance.Lista_Em_Falta_Verificar_2(Empresa, Filial, Dia)
    End Function
    Public Shared Function ver_Cartas_Porte_Erro_Faturacao() As List(Of Classes.clsCarta_Porte_Erro_Faturacao)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.ver_Cartas_Porte_Erro_Faturacao()
    End Function

    ''' <summary>
    ''' Records that a note listed by ver_Cartas_Porte_Erro_Faturacao has been checked.
    ''' </summary>
    Public Shared Sub Registar_Cartas_Porte_Erro_Faturacao_Verificado(ByVal umaCarta_Porte As Classes.clsCarta_Porte_Erro_Faturacao)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.Registar_Cartas_Porte_Erro_Faturacao_Verificado(umaCarta_Porte)
    End Sub
    Public Shared Function Cartas_Porte_Faturar(ByVal Dia As Date) As List(Of String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Cartas_Porte_Faturar(Dia)
    End Function
    ''' <summary>
    ''' Returns a BindingList, so the result can be bound directly to a list-change-aware UI
    ''' control.
    ''' </summary>
    Public Shared Function Ver_Cartas_Porte_Exportar(ByVal Empresa As String, ByVal Servicos As List(Of String)) As ComponentModel.BindingList(Of Classes.ClienteCartasPorte)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.Ver_Cartas_Porte_Exportar(Empresa, Servicos)
    End Function
    ''' <summary>
    ''' All four label methods follow the same two steps: the DAL returns a data table for the note,
    ''' then Gerar renders it in the requested format starting at label Posicao. The overloads
    ''' differ only in how the note is found: by number and series or by ID, each with or without a
    ''' customer.
    ''' </summary>
    Public Shared Function Carta_Porte_Etiqueta(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Formato As Classes.FormatoEtiqueta, ByVal Posicao As Short) As List(Of Classes.EtiquetaPDFReturn)
        Dim DT = DAL.dalCartas_Porte.GetInstance.Carta_Porte_Etiqueta(Carta_Porte, Serie)
        Return Gerar.GerarEtiquetaPDF(DT, Formato, Posicao)
    End Function
    Public Shared Function Carta_Porte_Etiqueta(ByVal Cliente As String, ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Formato As Classes.FormatoEtiqueta, ByVal Posicao As Short) As List(Of Classes.EtiquetaPDFReturn)
        Dim DT = DAL.dalCartas_Porte.GetInstance.Carta_Porte_Etiqueta(Cliente, Carta_Porte, Serie)
        Return Gerar.GerarEtiquetaPDF(DT, Formato, Posicao)
    End Function
    Public Shared Function Carta_Porte_Etiqueta_ID(ByVal ID As String, ByVal Formato As Classes.FormatoEtiqueta, ByVal Posicao As Short) As List(Of Classes.EtiquetaPDFReturn)
        Dim DT = DAL.dalCartas_Porte.GetInstance.Carta_Porte_Etiqueta_ID(ID)
        Return Gerar.GerarEtiquetaPDF(DT, Formato, Posicao)
    End Function
    Public Shared Function Carta_Porte_Etiqueta_ID(ByVal Cliente As String, ByVal ID As String, ByVal Formato As Classes.FormatoEtiqueta, ByVal Posicao As Short) As List(Of Classes.EtiquetaPDFReturn)
        Dim DT = DAL.dalCartas_Porte.GetInstance.Carta_Porte_Etiqueta_ID(Cliente, ID)
        Return Gerar.GerarEtiquetaPDF(DT, Formato, Posicao)
    End Function
    ''' <summary>
    ''' The centre lookup goes through CTTExpresso.FichaCentroCach using the customer's
    ''' CTTExpressoCentro. When no centre is returned, the report is built with Nothing in place of
    ''' the centre address.
    ''' </summary>
    Public Shared Function FechoDiaReport(ByVal Dia As Date, ByVal Cliente As Classes.clsUtilizadores) As Classes.EtiquetaPDFReturn
        Dim CentroInc = CTTExpresso.FichaCentroCach(Cliente.CTTExpressoCentro)
        ' Reuses the same DAL day-close query as Fecho_Dia, keyed by the customer's Username.
        Dim DT = DAL.dalCartas_Porte.GetInstance.Fecho_Dia(Cliente.Username, Dia)
        Return Gerar.GerarFechoDia(DT, Dia, Cliente, If(CentroInc IsNot Nothing, CentroInc.Morada, Nothing))
    End Function
    ''' <summary>
    ''' Updates the observations, the invoicing-error and manual-follow-up flags, and the invoicing
    ''' service in a single call, recording the operator.
    ''' </summary>
    Public Shared Sub AlterarObservacoes(ByVal CartaPorte As String, ByVal Observacoes As String, ByVal ErroFaturacao As Boolean, ByVal AcompanhamentoManual As Boolean, ByVal ServicoFaturacao As String, ByVal Operador As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.AlterarObservacoes(CartaPorte, Observacoes, ErroFaturacao, AcompanhamentoManual, ServicoFaturacao, Operador)
    End Sub

    ''' <summary>
    ''' The two summary methods build the same summary PDF, locating the note either by ID or by
    ''' number and series.
    ''' </summary>
    Public Shared Function Carta_Porte_Etiqueta_Resumo(ByVal ID As String) As Classes.EtiquetaPDFReturn
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Dim DT = adp_aux.Carta_Porte_Etiqueta_Resumo(ID)
        Return Gerar.GerarEtiquetaPDFResumo(DT)
    End Function

    Public Shared Function Carta_Porte_Etiqueta_Resumo_2(ByVal Carta_Porte As Integer, ByVal Serie As String) As Classes.EtiquetaPDFReturn
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Dim DT = adp_aux.Carta_Porte_Etiqueta_Resumo(Carta_Porte, Serie)
        Return Gerar.GerarEtiquetaPDFResumo(DT)
    End Function

    ''' <summary>
    ''' Builds the waiting-for-pickup guide for the listed notes.
    ''' </summary>
    Public Shared Function Carregar_Guia(ByVal CPs As List(Of String)) As Classes.EtiquetaPDFReturn
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Dim DT = adp_aux.Ver_Cartas_Porte_Guia(CPs)
        Return Gerar.GerarGuiaEsperaLevantamento(DT)
    End Function

    ''' <summary>
    ''' An empty or missing table raises an exception instead of producing an empty PDF. The
    ''' courier's deliveries are rendered with the same guide generator as Carregar_Guia.
    ''' </summary>
    Public Shared Function getEstafetaEntregas(ByVal Estafeta As String) As Classes.EtiquetaPDFReturn
        Dim DT = DAL.dalCartas_Porte.GetInstance.getEstafetaEntregas(Estafeta)
        If DT Is Nothing OrElse DT.Rows.Count = 0 Then Throw New Exception("Não existem entregas para o estafeta.")
        Return Gerar.GerarGuiaEsperaLevantamento(DT)
    End Function
    ''' <summary>
    ''' Same as getEstafetaEntregas, but limited to a single day.
    ''' </summary>
    Public Shared Function getEstafetaEntregasTodasDia(ByVal Estafeta As String, ByVal Data As Date) As Classes.EtiquetaPDFReturn
        Dim DT = DAL.dalCartas_Porte.GetInstance.getEstafetaEntregasTodasDia(Estafeta, Data)
        If DT Is Nothing OrElse DT.Rows.Count = 0 Then Throw New Exception("Não existem entregas para o estafeta.")
        Return Gerar.GerarGuiaEsperaLevantamento(DT)
    End Function
    ''' <summary>
    ''' Takes a list of note identifiers and returns those the DAL reports as cancelled for
    ''' invoicing purposes, so they can be excluded.
    ''' </summary>
    Public Shared Function verCartasPorteAnulasFaturacao(ByVal CartasPorte As List(Of String)) As List(Of String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.verCartasPorteAnulasFaturacao(CartasPorte)
    End Function

    Public Shared Sub RegistarExportacao(ByVal IDs As List(Of String))
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.RegistarExportacao(IDs)
    End Sub
    Public Shared Sub RegistarFaturacao(ByVal Cartas_Porte As List(Of Classes.clsCartas_Porte))
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.RegistarFaturacao(Cartas_Porte)
    End Sub
    Public Shared Sub RegistarRecolhaExportacao(ByVal IDs As List(Of String))
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.RegistarExportacao(IDs)
    End Sub
    ''' <summary>
    ''' A barcode scan is recorded against the operator; interpreting the barcode is left to the
    ''' DAL.
    ''' </summary>
    Public Shared Sub RegistarPicagem(ByVal BarCode As String, ByVal Operador As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.RegistarPicagem(BarCode, Operador)
    End Sub
    Public Shared Sub AnularExportacao(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Operador As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.AnularExportacao(Serie, Carta_Porte, Operador)
    End Sub

    ''' <summary>
    ''' Removes the cash-on-delivery charge from a note. AdicionarCartaPorteCOD below adds one with
    ''' the given value; no check on that value is made here.
    ''' </summary>
    Public Shared Sub AnularCartaPorteCOD(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Operador As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.AnularCartaPorteCOD(Serie, Carta_Porte, Operador)
    End Sub
    Public Shared Sub AdicionarCartaPorteCOD(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Valor As Decimal, ByVal Operador As String)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.AdicionarCartaPorteCOD(Serie, Carta_Porte, Valor, Operador)
    End Sub

    ''' <summary>
    ''' The tracking methods return state histories and differ only in the key combination used:
    ''' customer with reference, customer with AWB, AWB with postal code, AWB alone, or AWB with
    ''' reference.
    ''' </summary>
    Public Shared Function TrackingClienteReferencia(ByVal Cliente As String, ByVal Referencia As String) As List(Of Classes.clsCP_Estados)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.TrackingClienteReferencia(Cliente, Referencia)
    End Function

    Public Shared Function TrackingClienteAWB(ByVal Cliente As String, ByVal AWB As String) As List(Of Classes.clsCP_Estados)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.TrackingClienteAWB(Cliente, AWB)
    End Function
    Public Shared Function TrackingAWBCodigoPostal(ByVal AWB As String, ByVal CodigoPostal As String) As List(Of Classes.clsCP_Estados)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.TrackingAWBCodigoPostal(AWB, CodigoPostal)
    End Function
    ''' <summary>
    ''' This overload returns a single TrackingCartaPorte object, not a list of states, and accepts
    ''' the note, postal code, reference and customer together.
    ''' </summary>
    Public Shared Function TrackingAWB(ByVal CP As String, ByVal CodigoPostal As String, ByVal Referencia As String, ByVal Cliente As String) As Classes.TrackingCartaPorte
        Return DAL.dalCartas_Porte.GetInstance.TrackingAWB(CP, CodigoPostal, Referencia, Cliente)
    End Function
    Public Shared Function TrackingAWB(ByVal AWB As String) As List(Of Classes.clsCP_Estados)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.TrackingAWB(AWB)
    End Function

    Public Shared Function TrackingAWBReferencia(ByVal AWB As String, ByVal Referencia As String) As List(Of Classes.clsCP_Estados)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.TrackingAWBReferencia(AWB, Referencia)
    End Function
    ''' <summary>
    ''' ListaPorNotificar and RegistarNotificacao work as a pair: the first reads a customer's
    ''' pending tracking notifications, and the second marks the given note Guids as notified once
    ''' they are sent.
    ''' </summary>
    Public Shared Function ListaPorNotificar(ByVal Cliente As String) As List(Of Classes.NotificacaoTracking)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.ListaPorNotificar(Cliente)
    End Function
    Public Shared Sub RegistarNotificacao(ByVal AWBs As List(Of Guid))
        adp_aux = DAL.dalCartas_Porte.GetInstance
        adp_aux.RegistarNotificacao(AWBs)
    End Sub
    Public Shared Function verificaCartasPorteEstado(ByVal CartasPorte As List(Of String)) As List(Of Classes.CartaPorteEstado)
        adp_aux = DAL.dalCartas_Porte.GetInstance
        Return adp_aux.verificaCartasPorteEstado(CartasPorte)
    End Function

    Public Shared Function getCartasPorteRecolhidas(ByVal Dia As Date) As Classes.RegistoPicagens
        Return DAL.dalCartas_Porte.GetInstance.getCartasPorteRecolhidas(Dia)
    End Function

    ''' <summary>
    ''' Returns the list of problems found for a picked-up note; an empty list means no problems
    ''' were found. A note with no Volumes yields only the "no packages" message, and the state and
    ''' date checks are skipped.
    ''' </summary>
    Private Shared Function AnalisaErrosPicagem(ByVal CartaPorte As Classes.CartaPorteRecolhida) As List(Of String)
        Dim ListaErros As New List(Of String)

        If CartaPorte.Volumes IsNot Nothing Then
            ' Only the state "anulada" is flagged, compared case-insensitively. For example,
            ' "Anulada" adds one error.
            If CartaPorte.Estado.ToLower = "anulada" Then ListaErros.Add(String.Format("Estado inválido: {0}", CartaPorte.Estado))
            ' The dates are compared by day, as the messages show them (dd-MM-yyyy).
            If CartaPorte.DataInicial.Date <> CartaPorte.Data.Date Then ListaErros.Add(String.Format("Dia da Carta de Porte {0} diferente da Picagem {1}", CartaPorte.Data.ToString("dd-MM-yyyy"), CartaPorte.DataInicial.ToString("dd-MM-yyyy")))
            ' A scan that starts on 01-03 and ends on 02-03 adds this message, even when the start
            ' matches the note's date.
            If CartaPorte.DataInicial.Date <> CartaPorte.DataFinal.Date Then ListaErros.Add(String.Format("Dia do inicio da picagem {0} diferente do dia de fim {1}", CartaPorte.DataInicial.ToString("dd-MM-yyyy"), CartaPorte.DataFinal.ToString("dd-MM-yyyy")))
        Else
            ListaErros.Add("A carta de porte não tem pacotes")
        End If

        Return ListaErros
    End Function
    Public Shared Function getContasUPS() As List(Of Classes.clsContaTerceiros)
        ' The UPS accounts are read from the DAL once and kept in the shared ContasUPS field. An
        ' empty list is treated like no cache, so it triggers a new read on every call until the
        ' DAL returns at least one account.
        If ContasUPS Is Nothing OrElse ContasUPS.Count = 0 Then
            ContasUPS = DAL.dalCartas_Porte.GetInstance.getContasUPS
        End If
        Return ContasUPS
    End Function
    Public Shared Function ListaAtualizacaoEstados(ByVal cliente As String, ByVal Data As Date) As List(Of Classes.clsCP_Estados)
        Return DAL.dalCartas_Porte.GetInstance.ListaAtualizacaoEstados(cliente, Data)
    End Function
    ''' <summary>
    ''' POD and DAC updates are returned as ItemURL lists for a customer and date, while state
    ''' updates return clsCP_Estados.
    ''' </summary>
    Public Shared Function ListaAtualizacaoPODs(ByVal cliente As String, ByVal Data As Date) As List(Of Classes.ItemURL)
        Return DAL.dalCartas_Porte.GetInstance.ListaAtualizacaoPODs(cliente, Data)
    End Function
    Public Shared Function ListaAtualizacaoDACs(ByVal cliente As String, ByVal Data As Date) As List(Of Classes.ItemURL)
        Return DAL.dalCartas_Porte.GetInstance.ListaAtualizacaoDACs(cliente, Data)
    End Function

    Public Shared Function getCartaPorteID(ByVal cliente As String, ByVal CartaPorte As String) As String
        Return DAL.dalCartas_Porte.GetInstance.getCartaPorteID(cliente, CartaPorte)
    End Function
    ''' <summary>
    ''' The result type is Object, so callers must cast whatever the DAL returns.
    ''' </summary>
    Public Shared Function Ver_Filial_AWB(ByVal CartaPorte As String) As Object
        Return DAL.dalCartas_Porte.GetInstance.Ver_Filial_AWB(CartaPorte)
    End Function

    ''' <summary>
    ''' The checks run in order, and the first one that fails throws. The value must be strictly
    ''' positive, so 0 is rejected. Only after every check passes is the DAL called with the
    ''' operator.
    ''' </summary>
    Public Shared Sub InserirCartaorteCustoExtra(ByVal umExtra As Classes.CartaPorteExtra, ByVal Operador As String)
        If umExtra Is Nothing Then Throw New Exception("Extra valor inválido")
        If umExtra.CartaPorte Is Nothing Then Throw New Exception("Carta de porte inválida")
        If umExtra.Extra Is Nothing Then Throw New Exception("Extra valor inválido")
        If String.IsNullOrEmpty(umExtra.Descricao) Then Throw New Exception("Descrição inválida")
        If umExtra.Valor <= 0 Then Throw New Exception("Valor inválido")
        DAL.dalCartas_Porte.GetInstance.InserirCartaorteCustoExtra(umExtra, Operador)
    End Sub

    ''' <summary>
    ''' Deleting runs the same checks as inserting, except the value check, so an extra with any
    ''' value can be removed.
    ''' </summary>
    Public Shared Sub EliminarCartaPorteCustoExtra(ByVal umExtra As Classes.CartaPorteExtra, ByVal Operador As String)
        If umExtra Is Nothing Then Throw New Exception("Extra valor inválido")
        If umExtra.CartaPorte Is Nothing Then Throw New Exception("Carta de porte inválida")
        If umExtra.Extra Is Nothing Then Throw New Exception("Extra valor inválido")
        If String.IsNullOrEmpty(umExtra.Descricao) Then Throw New Exception("Descrição inválida")
        DAL.dalCartas_Porte.GetInstance.EliminarCartaPorteCustoExtra(umExtra, Operador)
    End Sub

    Public Shared Function getExtras() As List(Of Classes.Extras)
        Return DAL.dalCartas_Porte.GetInstance.getExtras
    End Function

    ''' <summary>
    ''' A null Guid or a negative Valor is rejected, while 0 is accepted. ValorFornecedor and
    ''' ValorTaxaCombustivel go to the DAL unchecked.
    ''' </summary>
    Public Shared Sub RegistarPrecoManual(ByVal CartaPorte As Guid?, ByVal Valor As Decimal, ByVal ValorFornecedor As Decimal, ByVal ValorTaxaCombustivel As Decimal, ByVal Operador As String)
        If CartaPorte Is Nothing Then Throw New Exception("Carta de porte inválida")
        If Valor < 0 Then Throw New Exception("Valor inválido")
        DAL.dalCartas_Porte.GetInstance.RegistarPrecoManual(CartaPorte.Value, Valor, ValorFornecedor, ValorTaxaCombustivel, Operador)
    End Sub
    Public Shared Function getClienteReferenciaCartasPorte(ByVal cliente As String, ByVal Referencias As List(Of String)) As List(Of Classes.CartaPorteReferencia)
        Return DAL.dalCartas_Porte.GetInstance.getClienteReferenciaCartasPorte(cliente, Referencias)
    End Function
    Public Shared Function getCartaPorteLogs(ByVal Serie As String, ByVal Carta_Porte As Integer) As List(Of Classes.CartaPorteLog)
        Return DAL.dalCartas_Porte.GetInstance.getCartaPorteLogs(Serie, Carta_Porte)
    End Function
    ''' <summary>
    ''' The next number comes back as a String straight from the DAL, independently of the
    ''' getNextNumber helper, which works on a record.
    ''' </summary>
    Public Shared Function ProximoNumero() As String
        Return DAL.dalCartas_Porte.GetInstance.ProximoNumero
    End Function
End Class
