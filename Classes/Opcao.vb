Partial Public Class Opcao
    ''' <summary>
    ''' Property named like its class, which VB allows; both fields are strings.
    ''' </summary>
    Public Property Opcao As String
    Public Property Descricao As String
End Class
