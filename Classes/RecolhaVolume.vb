Partial Public Class RecolhaVolume
    Public Property Tipo As String
    Public Property Descricao As String
    Public Property Peso As Decimal
    ''' <summary>
    ''' Volumes is a Short count and Peso a Decimal; both read 0 when unset.
    ''' </summary>
    Public Property Volumes As Short
End Class
