Partial Public Class EnvialiaAgencia
    ''' <summary>
    ''' Agencia is a String, so any leading zeros are kept as written.
    ''' </summary>
    Public Property Agencia As String
    Public Property Nome As String
End Class
