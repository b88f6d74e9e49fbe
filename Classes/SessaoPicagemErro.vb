Partial Public Class SessaoPicagemErro
    Public Property Sessao As String
    Public Property BarCode As String
    Public Property Erro As String
    ''' <summary>
    ''' Nullable Data added to the same BarCode and Erro pair as ErroPicagem.
    ''' </summary>
    Public Property Data As Date?
End Class
