Partial Public Class clsEstafetasEntregasCOD
    Public Property CartaPorte As String
    Public Property Estafeta As String
    Public Property Data As Date
    ''' <summary>
    ''' Valor is Decimal; CobrancaDinheiro is a separate flag on the same record.
    ''' </summary>
    Public Property Valor As Decimal
    Public Property CobrancaDinheiro As Boolean
    Public Property Cliente As String
    Public Property NomeDestinatario As String
End Class
