Partial Public Class clsZonas_Precos
    Public Property Servico As String
    Public Property Zona As String
    Public Property Cliente As String
    Public Property Pacote As String
    ''' <summary>
    ''' Same keys as clsZona_Preco_KG plus a Peso, both Decimal.
    ''' </summary>
    Public Property Peso As Decimal
    Public Property Preco As Decimal
End Class
