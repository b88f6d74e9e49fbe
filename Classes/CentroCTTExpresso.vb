Partial Public Class CentroCTTExpresso
    Public Property Centro As String
    ''' <summary>
    ''' Address uses the shared clsMorada type, as Filial and Recolha do.
    ''' </summary>
    Public Property Morada As clsMorada
End Class
