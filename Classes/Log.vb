Partial Public Class Log
    Public Property ID As Integer
    ''' <summary>
    ''' Non-nullable, reading Date.MinValue when unset; CartaPorteLog uses the same Data, Operador
    ''' and Descricao fields.
    ''' </summary>
    Public Property Data As Date
    Public Property Operador As String
    Public Property Descricao As String
End Class
