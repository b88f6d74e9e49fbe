Imports Classes

Public Class ReclamacoesTests

    ''' <summary>
    ''' Finds the row whose numero text equals r.Numero, in t or in ListaAbertas when t is omitted.
    ''' Nothing means the complaint is not in that table, which is how open and closed are told
    ''' apart.
    ''' </summary>
    Private Shared Function Linha(ByVal r As Reclamacao, Optional ByVal t As DataTable = Nothing) As DataRow
        Return If(t, Reclamacoes.ListaAbertas()).Rows.Cast(Of DataRow).SingleOrDefault(Function(x) x("numero").ToString() = r.Numero)
    End Function

    <Fact>
    Public Sub Reclamacoes_InserirAlterarFecharReabrir()
        ' The third entry of the type list, at index 2, must match type 3.
        Assert.Equal(Reclamacoes.getTiposReclamacao()(2).Descricao, Reclamacoes.getTipoReclamacao(3).Descricao)
        Dim r As New Reclamacao With {.CartaPorte = Chave("CP"), .TipoId = "1"}
        Reclamacoes.Gravar(r)
        r.Descricao = "Danificada"
        Reclamacoes.Alterar(r)
        Assert.Equal("Danificada", Linha(r)("descricao"))
        Assert.Equal("Reclamação inválida", Erro(Sub() Reclamacoes.Fechar(Nothing)))
        ' Closing without ObservacoesFecho fails, and the complaint stays open, as the next line
        ' checks.
        Assert.Equal("Tem de especificar a descrição do fecho", Erro(Sub() Reclamacoes.Fechar(r)))
        Assert.NotNull(Linha(r))
        r.ObservacoesFecho = "Resolvida"
        Reclamacoes.Fechar(r)
        Assert.Null(Linha(r))
        ' A closed complaint leaves ListaAbertas and shows in today's ListaHistorico with its
        ' closing notes.
        Assert.Equal("Resolvida", Linha(r, Reclamacoes.ListaHistorico(Today, Today))("observacoesfecho"))
        r.Descricao = "Gravada"
        Reclamacoes.Gravar(r)
        ' Reabrir puts it back in the open list with the description saved by Gravar.
        Reclamacoes.Reabrir(r)
        Assert.Equal("Gravada", Linha(r)("descricao"))
    End Sub

    <Fact>
    Public Sub Anexos_CopiaParaAPastaEGuardas()
        ' EliminarAnexo checks its guards in order: the attachment, then the empty Anexo Guid,
        ' then the missing Operador.
        For Each c In {(CType(Nothing, ReclamacaoAnexo), "Anexo inválido"), (New ReclamacaoAnexo, "ID do anexo inválido"), (New ReclamacaoAnexo With {.Anexo = Guid.NewGuid()}, "Operador inválido")}
            Assert.Equal(c.Item2, Erro(Sub() Reclamacoes.EliminarAnexo(c.Item1)))
        Next
        Assert.Equal("Reclamação inválida", Erro(Sub() Reclamacoes.InserirAnexo(New ReclamacaoAnexo)))
        Dim r As New Reclamacao
        Reclamacoes.Inserir(r)
        Dim par = bllConfiguracao.Parametros
        ' A folder is set only when none is configured.
        If String.IsNullOrEmpty(par.PastaAnexos) Then
            par.PastaAnexos = "/tmp/transportes-anexos"
            bllConfiguracao.Inserir(par)
        End If
        ' The folder must exist before InserirAnexo copies into it.
        IO.Directory.CreateDirectory(par.PastaAnexos)
        Dim origem = IO.Path.GetTempFileName()
        IO.File.WriteAllText(origem, "imagem")
        Dim a As New ReclamacaoAnexo With {.Reclamacao = r.ID, .Numero = r.Numero, .Caminho = origem, .Operador = "op"}
        Reclamacoes.InserirAnexo(a)
        ' The copy keeps the source file name, lands in a subfolder named after the complaint
        ' number, and has the same content.
        Assert.Equal((IO.Path.GetFileName(origem), r.Numero, "imagem"), (a.Nome, IO.Path.GetFileName(IO.Path.GetDirectoryName(a.Caminho)), IO.File.ReadAllText(a.Caminho)))
        Reclamacoes.EliminarAnexo(a)
        ' Deleting the attachment removes the copy but leaves the source file.
        Assert.Equal((False, True), (IO.File.Exists(a.Caminho), IO.File.Exists(origem)))
    End Sub

End Class
