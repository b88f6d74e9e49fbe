Partial Public Class MetodoPagamento
    ''' <summary>
    ''' Property named like its class, which VB allows; both fields are strings.
    ''' </summary>
    Public Property MetodoPagamento As String
    Public Property Descricao As String
End Class
