Namespace Logistica
Partial Public Class PedidoExpedicaoEstado
    Public Property Id As Integer
    Public Property Pedido_Expedicao As Guid
    Public Property Numero As Long
    Public Property Referencia As String
    ''' <summary>
    ''' Non-nullable enumPedidoExpedicaoEstado; its members start at 1, so an unset Estado reads 0
    ''' and matches no member.
    ''' </summary>
    Public Property Estado As enumPedidoExpedicaoEstado
    Public Property Data As Date
    Public Property Operador As String
End Class
End Namespace
