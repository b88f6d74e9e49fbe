Partial Public Class CartaPorteLog
    ''' <summary>
    ''' Same Data, Operador and Descricao fields as Log, without its leading Integer.
    ''' </summary>
    Public Property Data As Date
    Public Property Operador As String
    Public Property Descricao As String
End Class
