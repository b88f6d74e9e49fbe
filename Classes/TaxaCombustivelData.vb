Partial Public Class TaxaCombustivelData
    ''' <summary>
    ''' Wraps a single non-nullable Date.
    ''' </summary>
    Public Property Data As Date
End Class
