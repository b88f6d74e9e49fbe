Partial Public Class NotificacaoTracking
    Public Property ID As Guid
    Public Property CartaPorte As String
    ''' <summary>
    ''' ReferenciaCliente sits beside CartaPorte as a String, as in ItemURL and TrackingCartaPorte.
    ''' </summary>
    Public Property ReferenciaCliente As String
    Public Property Estado As String
    Public Property Data As Date
    Public Property NomeDestinatario As String
    Public Property EmailDestinatario As String
End Class
