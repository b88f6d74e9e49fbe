Partial Public Class clsParametros
    ''' <summary>
    ''' Both folders are plain path strings.
    ''' </summary>
    Public Property PastaTabelas As String
    Public Property PastaAnexos As String
End Class
