Partial Public Class clsZonas
    Public Property Zona As String
    Public Property Descricao As String
    ''' <summary>
    ''' Tipo is free text.
    ''' </summary>
    Public Property Tipo As String
End Class
