Partial Public Class Incidencia
    ''' <summary>
    ''' Estado is a String, not an enum value.
    ''' </summary>
    Public Property Estado As String
    Public Property Descricao As String
End Class
