Partial Public Class ContactoFuncao
    ''' <summary>
    ''' Integer code in a property named like its class, which VB allows.
    ''' </summary>
    Public Property ContactoFuncao As Integer
    Public Property Descricao As String
End Class
