Partial Public Class CartaPorteSeguro
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property Data As Date
    Public Property Cliente As String
    Public Property NomeDestinatario As String
    Public Property PaisDestinatario As String
    ''' <summary>
    ''' Decimal, so 0 when unset; unlike ClienteCartasPorte, this type has the destination country
    ''' but no city or package totals.
    ''' </summary>
    Public Property Valor_Mercadoria As Decimal
End Class
