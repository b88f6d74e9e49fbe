Partial Public Class PesquisaTransTalkPendentes
    Public Property Tipo As String
    ''' <summary>
    ''' Same nullable DataInicio and DataFim pair as PesquisaCartasPorte.
    ''' </summary>
    Public Property DataInicio As Date?
    Public Property DataFim As Date?
End Class
