' Business-layer entry points for shipping orders: validation before insert or update, lookups by
' Guid, number, state and date, and pass-through calls whose work is done in the data layer. Every
' method forwards to the dalPedidos_Expedicao instance from GetInstance, most of them through the
' shared adp_aux field, which each method reassigns before use. Valida throws a single Exception
' holding all collected messages, so Inserir and Alterar reach the data layer only for orders that
' pass. ReportPDF fetches report data and passes it to TransReports.Gerar for rendering.
Imports Classes
Imports Classes.Logistica

Namespace Logistica
Public Class bllPedidos_Expedicao
    Inherits bllBase


    Private Shared adp_aux As DAL.Logistica.dalPedidos_Expedicao

    ''' <summary>
    ''' Requires a client with a non-empty Username, an address, and at least one LocalizadorNCaixas
    ''' entry, each with a localizador. Messages are joined with CRLF and thrown together; otherwise
    ''' the method returns True.
    ''' </summary>
    Public Shared Function Valida(ByVal umPedido_Expedicao As Classes.Logistica.clsPedido_Expedicao) As Boolean
        Dim strErro As String = ""

        ' A missing client and an empty Username give the same message. The ElseIf keeps Username
        ' from being read when Cliente is Nothing.
        If umPedido_Expedicao.Cliente Is Nothing Then
            strErro &= "Tem de especificar o cliente." & vbCrLf
        ElseIf String.IsNullOrEmpty(umPedido_Expedicao.Cliente.Username) Then
            strErro &= "Tem de especificar o cliente." & vbCrLf
        End If

        If umPedido_Expedicao.Morada Is Nothing Then
            strErro &= "Tem de especificar a morada." & vbCrLf
        Else
            ' Address checks are delegated and their return value is ignored. If bllMoradas.Valida
            ' throws, that exception leaves this method at once and the messages collected so far
            ' are not reported.
            bllMoradas.Valida(umPedido_Expedicao.Morada)
        End If

        If umPedido_Expedicao.LocalizadorNCaixas Is Nothing OrElse umPedido_Expedicao.LocalizadorNCaixas.Count = 0 Then
            strErro &= "Tem de especificar pelo menos 1 caixa" & vbCrLf
        Else
            ' Adds one message per entry with no localizador, so two empty entries repeat the
            ' message twice.
            For Each x In umPedido_Expedicao.LocalizadorNCaixas
                If String.IsNullOrEmpty(x.Localizador) Then
                    strErro &= "Tem de especificar o localizador." & vbCrLf
                End If
            Next
        End If

        If strErro <> "" Then
            Throw New Exception(strErro)
        End If
        Return True
    End Function

    Public Shared Sub Inserir(ByVal umPedido_Expedicao As Classes.Logistica.clsPedido_Expedicao)

        If Valida(umPedido_Expedicao) Then
            adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
            adp_aux.Inserir(umPedido_Expedicao)
        End If
    End Sub

    ''' <summary>
    ''' Validates all orders before the single DAL insert; one invalid order throws, and this call
    ''' inserts none of them.
    ''' </summary>
    Public Shared Sub Inserir(ByVal PedidosExpedicao As List(Of Classes.Logistica.clsPedido_Expedicao))
        PedidosExpedicao.ForEach(Sub(x)
                                     Valida(x)
                                 End Sub)


        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        adp_aux.Inserir(PedidosExpedicao)
    End Sub
    Public Shared Sub Eliminar(ByVal Pedido_Expedicao As Guid)
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        adp_aux.Eliminar(Pedido_Expedicao)
    End Sub


    Public Shared Sub Alterar(ByVal umPedido_Expedicao As Classes.Logistica.clsPedido_Expedicao)

        If Valida(umPedido_Expedicao) Then
            adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
            adp_aux.Alterar(umPedido_Expedicao)
        End If
    End Sub

    Public Shared Function Lista() As List(Of Classes.Logistica.clsPedido_Expedicao)
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.Lista
    End Function

    Public Shared Function Ficha(ByVal Pedido_Expedicao As Guid) As Classes.Logistica.clsPedido_Expedicao
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.Ficha(Pedido_Expedicao)
    End Function

    ''' <summary>
    ''' Overload that looks an order up by its Long number instead of its Guid.
    ''' </summary>
    Public Shared Function Ficha(ByVal Numero As Long) As Classes.Logistica.clsPedido_Expedicao
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.Ficha(Numero)
    End Function

    ''' <summary>
    ''' Fetches the report data set first, then renders it; the data layer decides what happens for
    ''' an unknown Guid.
    ''' </summary>
    Public Shared Function ReportPDF(Pedido_Expedicao As Guid) As EtiquetaPDFReturn
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Dim DS = adp_aux.Report(Pedido_Expedicao)
        Return TransReports.Gerar.GerarPedidoExpedicaoReportPDF(DS)

    End Function

    Public Shared Function RegistarCaixa(PedidoExpedicao As Guid, Barcode As String, Carta_Porte As String) As clsCaixa
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.RegistarCaixa(PedidoExpedicao, Barcode, Carta_Porte)
    End Function

    ''' <summary>
    ''' Filters on a single day; the next overload takes a start and an end date instead.
    ''' </summary>
    Public Shared Function Lista(Estado As enumPedidoExpedicaoEstado, Dia As Date, Cliente As String) As List(Of clsPedido_Expedicao)
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.Lista(Estado, Dia, Cliente)
    End Function

    Public Shared Function Lista(Estado As enumPedidoExpedicaoEstado, DataInicio As Date, Datafim As Date, Cliente As String) As List(Of clsPedido_Expedicao)
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.Lista(Estado, DataInicio, Datafim, Cliente)
    End Function

    Public Shared Function NumeroPedidosSemExpedicao() As Integer
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.NumeroPedidosSemExpedicao
    End Function
    Public Shared Function getPedidosExpedicaoNotSend(Cliente As String) As List(Of PedidosExpedicaoCartaPorteCaixas)
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.getPedidosExpedicaoNotSend(Cliente)
    End Function

    ''' <summary>
    ''' Passes the client and the Guid list straight through; no check is made here that the Guids
    ''' belong to the client.
    ''' </summary>
    Public Shared Sub setPedidosExpedicaoSendData(Cliente As String, PedidosExpedicao As List(Of Guid))
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        adp_aux.setPedidosExpedicaoSendData(Cliente, PedidosExpedicao)
    End Sub

    Public Shared Function getEstadosNotSend(Cliente As String) As List(Of PedidoExpedicaoEstado)
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.getEstadosNotSend(Cliente)
    End Function

    Public Shared Sub setEstadosSendData(Estados As List(Of PedidoExpedicaoEstado))
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        adp_aux.setEstadosSendData(Estados)
    End Sub

    Public Shared Function Historico(Cliente As String, Inicio As Date, Fim As Date, Empresa As String, Servicos As List(Of String)) As List(Of PedidoExpedicaoHistorico)
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.Historico(Cliente, Inicio, Fim, Empresa, Servicos)
    End Function
    Public Shared Function getPedidoExpedicaoReferencia(Cliente As String, Referencia As String) As Long
        adp_aux = DAL.Logistica.dalPedidos_Expedicao.GetInstance
        Return adp_aux.getPedidoExpedicaoReferencia(Cliente, Referencia)
    End Function

    ''' <summary>
    ''' This and the remaining methods call GetInstance directly and do not touch adp_aux. None of
    ''' them runs Valida.
    ''' </summary>
    Public Shared Function NextCode() As Long
        Return DAL.Logistica.dalPedidos_Expedicao.GetInstance.NextCode
    End Function

    Public Shared Sub Finalizar(PedidoExpedicao As Guid, Operador As String)
        DAL.Logistica.dalPedidos_Expedicao.GetInstance.Finalizar(PedidoExpedicao, Operador)
    End Sub

    Public Shared Function InserirPedidoExpedicaoAutomatico(umPedido As PedidoExpedicaoAutomatico) As PedidoExpedicaoAutomaticoReturn
        Return DAL.Logistica.dalPedidos_Expedicao.GetInstance.InserirPedidoExpedicaoAutomatico(umPedido)
    End Function

End Class
End Namespace
