Partial Public Class CartaPorteReferencia
    Public Property ID As Guid
    Public Property CartaPorte As String
    ''' <summary>
    ''' One Referencia per instance, so several references need several instances.
    ''' </summary>
    Public Property Referencia As String
End Class
