''' <summary>
''' Passes a paged, sorted and filtered listing request for a named table and key straight to the
''' dalJQLista singleton, storing that instance in the shared adp_aux field first.
''' </summary>
Public Class bllJQLista
    Inherits bllBase

    Shared adp_aux As DAL.dalJQLista

    Shared Function Lista(ByVal Tabela As String, ByVal Chave As String, ByVal Pagina As Short, ByVal Tamanho As Short, ByVal Campo_Ordenacao As String, ByVal Ordem As Boolean, ByVal Pesquisa_Campo As String, ByVal Pesquisa_Texto As String, ByVal Pesquisa_Condicao As String) As Classes.clsJQLista
        adp_aux = DAL.dalJQLista.GetInstance
        Return adp_aux.Lista(Tabela, Chave, Pagina, Tamanho, Campo_Ordenacao, Ordem, Pesquisa_Campo, Pesquisa_Texto, Pesquisa_Condicao)
    End Function

End Class
