Namespace Logistica
Partial Public Class clsPedido_Expedicao
    Public Property Pedido_Expedicao As Guid
    Public Property Numero As Long
    ''' <summary>
    ''' Cliente is a clsUtilizadores object here, whereas PedidoExpedicaoAutomatico keeps Cliente as
    ''' a String.
    ''' </summary>
    Public Property Cliente As clsUtilizadores
    Public Property Referencia As String
    Public Property Observacoes As String
    Public Property Morada As clsMorada
    Public Property Data As Date
    ''' <summary>
    ''' Non-nullable; the enum's members start at 1, so an unset Estado reads 0 and matches none.
    ''' </summary>
    Public Property Estado As enumPedidoExpedicaoEstado
    Public Property LocalizadorNCaixas As List(Of clsLocalizadorNCaixas)
End Class
End Namespace
