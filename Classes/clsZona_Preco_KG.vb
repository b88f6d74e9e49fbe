Partial Public Class clsZona_Preco_KG
    Public Property Servico As String
    Public Property Zona As String
    Public Property Cliente As String
    Public Property Pacote As String
    ''' <summary>
    ''' Keyed by service, zone, client and package; Preco is Decimal.
    ''' </summary>
    Public Property Preco As Decimal
End Class
