Namespace Logistica
Partial Public Class EntradaCaixa
    ''' <summary>
    ''' Caixa is a plain Guid, as in clsCaixa; Posicao is a String, whereas clsCaixa uses a
    ''' clsPosicao_Logistica object.
    ''' </summary>
    Public Property Caixa As Guid
    Public Property Barcode As String
    Public Property Localizador As String
    Public Property PedidoCliente As String
    Public Property Posicao As String
    Public Property Data As Date
End Class
End Namespace
