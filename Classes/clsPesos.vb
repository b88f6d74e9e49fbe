Partial Public Class clsPesos
    Public Property Servico As String
    Public Property Pacote As String
    ''' <summary>
    ''' Pacote is text here, while Peso is Decimal.
    ''' </summary>
    Public Property Peso As Decimal
    Public Property Descricao As String
End Class
