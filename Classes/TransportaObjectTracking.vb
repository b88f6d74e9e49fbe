Partial Public Class TransportaObjectTracking
    Public Property ID As Long?
    Public Property CartaPorte As String
    Public Property Estado As String
    Public Property Descricao As String
    ''' <summary>
    ''' Data is nullable and can be Nothing, while Estado and Descricao are strings.
    ''' </summary>
    Public Property Data As Date?
End Class
