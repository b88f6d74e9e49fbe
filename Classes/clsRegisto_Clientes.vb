Partial Public Class clsRegisto_Clientes
    ''' <summary>
    ''' ID is text, not a Guid, and Data is nullable.
    ''' </summary>
    Public Property ID As String
    Public Property Nome As String
    Public Property Email As String
    Public Property Telefone As String
    Public Property NIF As String
    Public Property Data As Date?
End Class
