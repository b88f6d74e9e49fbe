Namespace Logistica
Partial Public Class PedidosExpedicaoCartaPorteCaixas
    Public Property Pedido_Expedicao As Guid
    Public Property Numero As Long
    Public Property Referencia As String
    Public Property Carta_Porte As String
    ''' <summary>
    ''' Caixas holds String values, whereas clsCaixa.Caixa is a Guid; the list is Nothing until
    ''' assigned.
    ''' </summary>
    Public Property Caixas As List(Of String)
End Class
End Namespace
