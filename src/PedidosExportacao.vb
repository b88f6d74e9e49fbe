' Gives export requests a business layer: Valida gathers every problem into one message before
' throwing. Both insert paths call the DAL.PedidosExportacao singleton only after validation
' passes. The other methods forward directly to that singleton, and most of them first store it in
' the shared adp_aux field, which each such call overwrites.
Imports DAL
Imports Classes

Public Class PedidosExportacao
    Inherits bllBase

    Shared adp_aux As DAL.PedidosExportacao

    ''' <summary>
    ''' Collects all failures rather than stopping at the first, each message ending in a newline. A
    ''' missing operator plus an empty CartasPorte, for example, give two lines in one exception.
    ''' </summary>
    Shared Function Valida(ByVal umPedido As PedidoExportacao) As Boolean
        Dim erros As String = ""

        If String.IsNullOrEmpty(umPedido.Modelo.ToString) Then erros += "O modelo de exportação não foi definido." & vbNewLine
        If String.IsNullOrEmpty(umPedido.Operador) Then erros += "O operador não foi definido." & vbNewLine
        ' Nothing and an empty list are both rejected with the same message.
        If umPedido.CartasPorte Is Nothing OrElse umPedido.CartasPorte.Count = 0 Then erros += "Não existem cartas de porte para exportar." & vbNewLine

        If erros <> "" Then Throw New Exception(erros)

        Return True
    End Function

    Shared Sub Inserir(ByVal umPedido As PedidoExportacao)
        ' When reached, this condition is true, because Valida throws instead of returning False.
        If Valida(umPedido) Then
            adp_aux = DAL.PedidosExportacao.GetInstance
            adp_aux.Inserir(umPedido)
        End If
    End Sub

    Shared Sub InserirPedidos(ByVal umPedido As PedidoExportacao)
        If Valida(umPedido) Then
            ' Same validation as Inserir, but this calls the DAL's InserirPedidos and does not
            ' touch adp_aux.
            DAL.PedidosExportacao.GetInstance.InserirPedidos(umPedido)
        End If
    End Sub

    Shared Sub RegistarEnvio(ByVal Pedido As Long)
        adp_aux = DAL.PedidosExportacao.GetInstance
        adp_aux.RegistarEnvio(Pedido)
    End Sub

    Shared Function getPedidosExportacaoHistorico(ByVal dia As Date) As List(Of PedidoExportacao)
        adp_aux = DAL.PedidosExportacao.GetInstance
        Return adp_aux.getPedidosExportacaoHistorico(dia)
    End Function

    Shared Function getPedidosExportacaoPorExportar(Optional ByVal emErro As Boolean = False) As List(Of PedidoExportacao)
        adp_aux = DAL.PedidosExportacao.GetInstance
        Return adp_aux.getPedidosExportacaoPorExportar(emErro)
    End Function

    Shared Sub registarPedidosExportacaoErros(ByVal umPedido As PedidoExportacao)
        adp_aux = DAL.PedidosExportacao.GetInstance
        adp_aux.registarPedidosExportacaoErros(umPedido)
    End Sub

    Shared Sub ExportacaoAutomatica(ByVal Empresa As String)
        adp_aux = DAL.PedidosExportacao.GetInstance
        adp_aux.ExportacaoAutomatica(Empresa)
    End Sub

    Shared Sub Separar(ByVal Pedido As Long)
        adp_aux = DAL.PedidosExportacao.GetInstance
        adp_aux.Separar(Pedido)
    End Sub

End Class
