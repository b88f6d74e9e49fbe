Partial Public Class clsSimples
    ''' <summary>
    ''' A generic code and description pair.
    ''' </summary>
    Public Property Codigo As String
    Public Property Descricao As String
End Class
