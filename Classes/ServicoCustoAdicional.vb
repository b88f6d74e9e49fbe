Partial Public Class ServicoCustoAdicional
    Public Property CustoAdicional As String
    Public Property Descricao As String
    ''' <summary>
    ''' Percentagem is a Boolean flag beside Valor; the type does not itself apply it.
    ''' </summary>
    Public Property Percentagem As Boolean
    Public Property Valor As Decimal
End Class
