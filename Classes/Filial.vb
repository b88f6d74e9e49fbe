Partial Public Class Filial
    Public Property Filial As String
    Public Property Nome As String
    Public Property Morada As clsMorada
    ''' <summary>
    ''' Morada and Centro are both clsMorada, so each Filial carries two separate addresses.
    ''' </summary>
    Public Property Centro As clsMorada
End Class
