Partial Public Class ErroPicagem
    Public Property BarCode As String
    ''' <summary>
    ''' One Erro String per BarCode; SessaoPicagemErro adds Sessao and Data to the same pair.
    ''' </summary>
    Public Property Erro As String
End Class
