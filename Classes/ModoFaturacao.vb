Partial Public Class ModoFaturacao
    ''' <summary>
    ''' Codigo is a String, the same type as the ModoFaturacao fields on ClienteServicoPrecos and
    ''' CotacaoValor.
    ''' </summary>
    Public Property Codigo As String
    Public Property Descricao As String
End Class
