Partial Public Class SessaoPicagem
    Public Property Sessao As String
    Public Property Empresa As String
    Public Property Filial As String
    Public Property Data As Date?
    Public Property Operador As String
    ''' <summary>
    ''' Fechada is a plain Boolean, False when unset, while DataFecho is nullable.
    ''' </summary>
    Public Property Fechada As Boolean
    Public Property DataFecho As Date?
    ''' <summary>
    ''' Leituras, Caixas and Erros stay Nothing until assigned; each item type has its own Sessao
    ''' String.
    ''' </summary>
    Public Property Leituras As List(Of Picagem)
    Public Property Caixas As List(Of SessaoPicagemCaixa)
    Public Property Erros As List(Of SessaoPicagemErro)
End Class
