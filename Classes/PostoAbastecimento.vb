Partial Public Class PostoAbastecimento
    ''' <summary>
    ''' Integer Posto, the same type as Abastecimento.Posto.
    ''' </summary>
    Public Property Posto As Integer
    Public Property Nome As String
End Class
