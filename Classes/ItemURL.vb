Partial Public Class ItemURL
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property ReferenciaCliente As String
    ''' <summary>
    ''' URL is a plain String; nothing in this type checks its format.
    ''' </summary>
    Public Property URL As String
    Public Property Data As Date
End Class
