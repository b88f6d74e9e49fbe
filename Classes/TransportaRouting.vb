Partial Public Class TransportaRouting
    Public Property CodigoPostal As String
    Public Property Rota As String
    Public Property Agencia As String
    ''' <summary>
    ''' Non-nullable, so an unset DataAtualizacao reads as Date.MinValue.
    ''' </summary>
    Public Property DataAtualizacao As Date
End Class
