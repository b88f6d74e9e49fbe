Partial Public Class clsCargos
    ''' <summary>
    ''' Cargo and Descricao are both strings.
    ''' </summary>
    Public Property Cargo As String
    Public Property Descricao As String
End Class
