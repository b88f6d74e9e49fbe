Partial Public Class TalnoNixPOD
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property Data As Date?
    ''' <summary>
    ''' Recetor is a String beside a nullable Data.
    ''' </summary>
    Public Property Recetor As String
End Class
