Partial Public Class NotificacaoEstado
    Public Property ID As Long
    Public Property CartaPorte As String
    Public Property Estado As String
    Public Property Data As Date
    ''' <summary>
    ''' A plain String; NotificacaoTracking carries the same field plus a name and a reference.
    ''' </summary>
    Public Property EmailDestinatario As String
End Class
