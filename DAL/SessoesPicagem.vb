''' <summary>
''' Manages scanning sessions together with their readings, boxes and errors. Inserir takes the
''' session key and date from the new row. Ficha loads a session and Completa attaches its three
''' child lists. Readings go through Picagens.Registar, so barcode resolution and error logging are
''' the same as for scans without a session.
''' </summary>
Public Class SessoesPicagem
    Inherits dalBase

    Public Shared Function GetInstance() As SessoesPicagem
        Return New SessoesPicagem()
    End Function

    ''' <summary>
    ''' A Nothing session is returned unchanged without any queries.
    ''' </summary>
    Private Shared Function Completa(ByVal umaSessao As SessaoPicagem) As SessaoPicagem
        If umaSessao IsNot Nothing Then
            umaSessao.Leituras = LerLista(Of Picagem)("SELECT * FROM picagens WHERE sessao = @p0 ORDER BY picagem", umaSessao.Sessao)
            umaSessao.Caixas = LerLista(Of SessaoPicagemCaixa)("SELECT * FROM sessoes_picagem_caixas WHERE sessao = @p0 ORDER BY id", umaSessao.Sessao)
            umaSessao.Erros = LerLista(Of SessaoPicagemErro)("SELECT * FROM sessoes_picagem_erros WHERE sessao = @p0 ORDER BY id", umaSessao.Sessao)
        End If
        Return umaSessao
    End Function

    Public Sub Inserir(ByVal umaSessao As SessaoPicagem)
        Dim linha = InserirEntidade("sessoes_picagem", umaSessao)
        umaSessao.Sessao = linha("sessao").ToString()
        umaSessao.Data = CDate(linha("data"))
    End Sub

    Public Sub InserirLeitura(ByVal umaLeitura As Picagem)
        ' The error list is not returned here. A reading with a session still has its error stored
        ' by Registar.
        InserirLeituras(New List(Of Picagem) From {umaLeitura})
    End Sub

    Public Function InserirLeituras(ByVal leituras As List(Of Picagem)) As List(Of ErroPicagem)
        Return Picagens.Registar(leituras)
    End Function

    Public Sub InserirCaixa(ByVal umaCaixa As SessaoPicagemCaixa)
        InserirEntidade("sessoes_picagem_caixas", umaCaixa)
    End Sub

    Public Sub InserirErro(ByVal umErro As SessaoPicagemErro)
        InserirEntidade("sessoes_picagem_erros", umErro)
    End Sub

    Public Function Ficha(ByVal Sessao As String) As SessaoPicagem
        Return Completa(LerFicha(Of SessaoPicagem)("SELECT * FROM sessoes_picagem WHERE sessao = @p0", Sessao))
    End Function

    Public Function Lista(ByVal Empresa As String, ByVal Filial As String) As List(Of SessaoPicagem)
        ' Lists only sessions that are still open.
        Return LerLista(Of SessaoPicagem)("SELECT * FROM sessoes_picagem WHERE empresa = @p0 AND filial = @p1 AND NOT fechada ORDER BY data", Empresa, Filial)
    End Function

    Public Function Lista(ByVal Empresa As String, ByVal Dia As Date?, ByVal Filial As String) As List(Of SessaoPicagem)
        ' A Nothing Dia disables the day filter, so all sessions of that company and branch are
        ' listed.
        Return LerLista(Of SessaoPicagem)("SELECT * FROM sessoes_picagem WHERE empresa = @p0 AND filial = @p2 AND (@p1::date IS NULL OR data::date = @p1::date) ORDER BY data", Empresa, Dia, Filial)
    End Function

    Public Sub Fechar(ByVal Sessao As String)
        Executar("UPDATE sessoes_picagem SET fechada = true, datafecho = now() WHERE sessao = @p0", Sessao)
    End Sub

    Public Sub EliminarCartaPorte(ByVal SessaoPicagem As String, ByVal CartaPorte As String, ByVal Operador As String)
        ' Removes every reading of that waybill in the session, not just one.
        Executar("DELETE FROM picagens WHERE sessao = @p0 AND cartaporte = @p1", SessaoPicagem, CartaPorte)
    End Sub

End Class
