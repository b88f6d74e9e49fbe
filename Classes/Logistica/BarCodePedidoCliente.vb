Namespace Logistica
Partial Public Class BarCodePedidoCliente
    ''' <summary>
    ''' Pairs one Barcode with one PedidoCliente; EntradaCaixa and clsCaixa carry both fields too.
    ''' </summary>
    Public Property Barcode As String
    Public Property PedidoCliente As String
End Class
End Namespace
