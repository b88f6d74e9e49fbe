Partial Public Class TalnoNixDAC
    Public Property ID As Guid
    Public Property CartaPorte As String
    ''' <summary>
    ''' Data is nullable and can be Nothing, while CartaPorte is a String.
    ''' </summary>
    Public Property Data As Date?
End Class
