Partial Public Class SessaoPicagemCaixa
    Public Property Sessao As String
    ''' <summary>
    ''' Caixa is a String here, whereas clsCaixa.Caixa is a Guid.
    ''' </summary>
    Public Property Caixa As String
    Public Property Operador As String
    Public Property Data As Date?
End Class
