Partial Public Class PaisEstado
    ''' <summary>
    ''' Pais, Estado and Nome are all strings.
    ''' </summary>
    Public Property Pais As String
    Public Property Estado As String
    Public Property Nome As String
End Class
