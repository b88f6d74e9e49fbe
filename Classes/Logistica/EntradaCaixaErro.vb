Namespace Logistica
Partial Public Class EntradaCaixaErro
    ''' <summary>
    ''' Linha is an Integer kept alongside the Barcode and its Erro text.
    ''' </summary>
    Public Property Linha As Integer
    Public Property Barcode As String
    Public Property Erro As String
End Class
End Namespace
