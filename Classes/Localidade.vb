Partial Public Class Localidade
    ''' <summary>
    ''' Property named like its class, which VB allows; CodigoPostal is a String.
    ''' </summary>
    Public Property Localidade As String
    Public Property CodigoPostal As String
End Class
