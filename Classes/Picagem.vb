Partial Public Class Picagem
    ''' <summary>
    ''' Picagem and Data are nullable; the first is a Long in a property named like its class.
    ''' </summary>
    Public Property Picagem As Long?
    Public Property Sessao As String
    Public Property BarCode As String
    Public Property CartaPorte As String
    Public Property Data As Date?
    Public Property Operador As String
End Class
