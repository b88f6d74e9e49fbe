Partial Public Class ContaEnvialia
    ''' <summary>
    ''' Agencia and CodigoCliente are strings, so any leading zeros survive, unlike with a numeric
    ''' type.
    ''' </summary>
    Public Property Agencia As String
    Public Property CodigoCliente As String
    Public Property Nome As String
End Class
