Partial Public Class clsCodigos_Postais
    Public Property Pais As String
    ''' <summary>
    ''' Codigo_Postal is text, so leading zeros and separators are kept.
    ''' </summary>
    Public Property Codigo_Postal As String
    Public Property Localidade As String
    Public Property Distrito As String
End Class
