Partial Public Class clsCliente_Carta_Porte_CODs
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property Cliente As String
    Public Property Data As Date
    ''' <summary>
    ''' Valor is Decimal, so amounts keep exact decimal cents.
    ''' </summary>
    Public Property Valor As Decimal
    Public Property CobrancaDinheiro As Boolean
    Public Property NomeDestinatario As String
    Public Property Assinado As Boolean
    Public Property Observacoes As String
End Class
