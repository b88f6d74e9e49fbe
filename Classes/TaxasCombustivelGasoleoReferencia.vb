Partial Public Class TaxasCombustivelGasoleoReferencia
    Public Property Data As Date
    Public Property Valor As Decimal
    ''' <summary>
    ''' List of TaxaCombustivel under one Data and Valor, Nothing until assigned.
    ''' </summary>
    Public Property Taxas As List(Of TaxaCombustivel)
End Class
