Imports Classes

Public Class ReclamacoesTests

    Private Shared Function Abertas() As List(Of DataRow)
        Return Reclamacoes.ListaAbertas().Rows.Cast(Of DataRow).ToList()
    End Function

    <Fact>
    Public Sub Reclamacoes_InserirAlterarFecharReabrir()
        Assert.Equal("Extravio", Reclamacoes.getTipoReclamacao(3).Descricao)
        Assert.Equal(3, Reclamacoes.getTiposReclamacao().Count)
        Dim r As New Reclamacao With {.CartaPorte = Chave("CP"), .TipoId = "1", .Descricao = "Chegou tarde", .Operador = "op"}
        Reclamacoes.Inserir(r)
        Assert.Contains(Abertas(), Function(x) x("numero").ToString() = r.Numero)
        r.Descricao = "Chegou danificada"
        Reclamacoes.Alterar(r)
        Assert.Equal("Chegou danificada", Abertas().Single(Function(x) x("numero").ToString() = r.Numero)("descricao"))
        Assert.Equal("Reclamação inválida", Assert.Throws(Of Exception)(Sub() Reclamacoes.Fechar(Nothing)).Message)
        Assert.Equal("Tem de especificar a descrição do fecho", Assert.Throws(Of Exception)(Sub() Reclamacoes.Fechar(r)).Message)
        Assert.Contains(Abertas(), Function(x) x("numero").ToString() = r.Numero)
        r.ObservacoesFecho = "Resolvida"
        Reclamacoes.Fechar(r)
        Assert.DoesNotContain(Abertas(), Function(x) x("numero").ToString() = r.Numero)
        Assert.Equal("Resolvida", Reclamacoes.ListaHistorico(Today, Today).Rows.Cast(Of DataRow).Single(Function(x) x("numero").ToString() = r.Numero)("observacoesfecho"))
        Reclamacoes.Reabrir(r)
        Assert.Contains(Abertas(), Function(x) x("numero").ToString() = r.Numero)
        Dim g As New Reclamacao With {.CartaPorte = r.CartaPorte, .Descricao = "Nova"}
        Reclamacoes.Gravar(g)
        g.Descricao = "Gravada"
        Reclamacoes.Gravar(g)
        Assert.Equal("Gravada", Abertas().Single(Function(x) x("numero").ToString() = g.Numero)("descricao"))
    End Sub

    <Fact>
    Public Sub Anexos_CopiaParaAPastaEGuardas()
        Assert.Equal("Anexo inválido", Assert.Throws(Of Exception)(Sub() Reclamacoes.InserirAnexo(Nothing)).Message)
        Assert.Equal("Reclamação inválida", Assert.Throws(Of Exception)(Sub() Reclamacoes.InserirAnexo(New ReclamacaoAnexo)).Message)
        Assert.Equal("Anexo inválido", Assert.Throws(Of Exception)(Sub() Reclamacoes.EliminarAnexo(Nothing)).Message)
        Assert.Equal("ID do anexo inválido", Assert.Throws(Of Exception)(Sub() Reclamacoes.EliminarAnexo(New ReclamacaoAnexo)).Message)
        Assert.Equal("Operador inválido", Assert.Throws(Of Exception)(Sub() Reclamacoes.EliminarAnexo(New ReclamacaoAnexo With {.Anexo = Guid.NewGuid()})).Message)
        Dim r As New Reclamacao With {.CartaPorte = Chave("CP")}
        Reclamacoes.Inserir(r)
        Dim par = bllConfiguracao.Parametros
        If String.IsNullOrEmpty(par.PastaAnexos) Then
            par.PastaAnexos = "/tmp/transportes-anexos"
            bllConfiguracao.Inserir(par)
        End If
        IO.Directory.CreateDirectory(bllConfiguracao.Parametros.PastaAnexos)
        Dim origem = IO.Path.Combine(IO.Path.GetTempPath(), Chave("foto") & ".jpg")
        IO.File.WriteAllText(origem, "imagem")
        Dim a As New ReclamacaoAnexo With {.Reclamacao = r.ID, .Numero = r.Numero, .Caminho = origem, .Operador = "op"}
        Reclamacoes.InserirAnexo(a)
        Assert.Equal(IO.Path.GetFileName(origem), a.Nome)
        Assert.Equal(r.Numero, IO.Path.GetFileName(IO.Path.GetDirectoryName(a.Caminho)))
        Assert.Equal("imagem", IO.File.ReadAllText(a.Caminho))
        Assert.True(a.Anexo.HasValue)
        Reclamacoes.EliminarAnexo(a)
        Assert.False(IO.File.Exists(a.Caminho))
        Assert.True(IO.File.Exists(origem))
    End Sub

End Class
