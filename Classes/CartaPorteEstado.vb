Partial Public Class CartaPorteEstado
    ''' <summary>
    ''' CartaPorte is a String and Data is nullable, so a state may carry no date.
    ''' </summary>
    Public Property CartaPorte As String
    Public Property Estado As String
    Public Property Data As Date?
End Class
