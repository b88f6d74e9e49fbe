Partial Public Class TaxaCombustivel
    Public Property Data As Date
    Public Property Servico As String
    ''' <summary>
    ''' A Decimal Taxa for one Servico and Data.
    ''' </summary>
    Public Property Taxa As Decimal
End Class
