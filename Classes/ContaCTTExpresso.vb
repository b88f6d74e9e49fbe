Partial Public Class ContaCTTExpresso
    Public Property Conta As String
    ''' <summary>
    ''' AuthenticationID and UserID are nullable and can be Nothing, while ClientId and ContractId
    ''' are strings.
    ''' </summary>
    Public Property AuthenticationID As Guid?
    Public Property ClientId As String
    Public Property ContractId As String
    Public Property UserID As Integer?
End Class
