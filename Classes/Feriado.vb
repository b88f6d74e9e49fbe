Partial Public Class Feriado
    ''' <summary>
    ''' Non-nullable Date with its Descricao, one per instance.
    ''' </summary>
    Public Property Data As Date
    Public Property Descricao As String
End Class
