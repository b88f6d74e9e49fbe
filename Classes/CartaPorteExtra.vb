Partial Public Class CartaPorteExtra
    Public Property CartaPorte As Guid?
    Public Property Extra As String
    Public Property Descricao As String
    ''' <summary>
    ''' Extras carries the same Extra, Descricao and Valor, plus a ValorFinal.
    ''' </summary>
    Public Property Valor As Decimal
End Class
