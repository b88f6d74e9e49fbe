Namespace Logistica
Partial Public Class PedidoExpedicaoHistorico
    Public Property Pedido_Expedicao As Guid
    Public Property Numero As Long
    Public Property Referencia As String
    Public Property Data As Date
    Public Property Estado As enumPedidoExpedicaoEstado
    ''' <summary>
    ''' Carta_Porte is a String here, while clsCP_Estados and CartaPorteHistorico use an Integer
    ''' with Serie.
    ''' </summary>
    Public Property Carta_Porte As String
    Public Property Empresa As String
    Public Property Servico As String
    ''' <summary>
    ''' Integer box count, 0 when unset.
    ''' </summary>
    Public Property NCaixas As Integer
End Class
End Namespace
