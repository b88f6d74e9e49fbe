Namespace Logistica
Partial Public Class PedidoExpedicaoAutomaticoReturn
    ''' <summary>
    ''' Nullable, so it can be Nothing; Erro is a separate String held beside it.
    ''' </summary>
    Public Property Pedido_Expedicao As Guid?
    Public Property Numero As Long
    Public Property Erro As String
End Class
End Namespace
