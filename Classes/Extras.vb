Partial Public Class Extras
    Public Property Extra As String
    Public Property Descricao As String
    Public Property Valor As Decimal
    ''' <summary>
    ''' Valor and ValorFinal are both plain stored Decimals; the type computes neither.
    ''' </summary>
    Public Property ValorFinal As Decimal
End Class
