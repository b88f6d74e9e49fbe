Imports Classes

Public Class CotacoesTests

    Private Shared Function Pedido(ByVal Cliente As String, ByVal Pais As String) As PedidoCotacao
        Return New PedidoCotacao With {.Cliente = Cliente, .PaisDestino = Pais, .TipoPacote = "CX", .Volumes = 1, .Peso = 7, .COD = True, .CODValor = 100}
    End Function

    <Fact>
    Public Sub Cotacao_TabelaDoClienteOuGeral()
        Dim pais = Chave("P", 3), s = ServicosTests.ServicoComPrecos(pais), c = Chave("C")
        ServicosTests.Tabela(s, c, 8, 12, 10, 2)
        TaxasCombustivel.Inserir(New Date(Date.Today.Year, Date.Today.Month, 1), New List(Of TaxaCombustivel) From {New TaxaCombustivel With {.Servico = s, .Taxa = 10}}, "teste", 1.5D)
        ' Own table: 12 less 10% = 10.8, fuel 1.08, COD 2% of 100.
        Dim proprio = bllUtilizadores.PedirCotacao(Pedido(c, pais)).Single()
        Assert.Equal({10.8D, 1.08D, 11.88D, 13.88D}, {proprio.Valor, proprio.TaxaCombustivel, proprio.ValorFinal, proprio.ValorTotal})
        Assert.Equal("", proprio.TabelaGeral)
        ' General table: 15, fuel 1.5, COD 0.
        Dim geral = bllUtilizadores.PedirCotacao(Pedido(Chave("C"), pais)).Single()
        Assert.Equal({15D, 1.5D, 16.5D, 16.5D}, {geral.Valor, geral.TaxaCombustivel, geral.ValorFinal, geral.ValorTotal})
        Assert.Equal("*", geral.TabelaGeral)
    End Sub

    <Fact>
    Public Sub EnviarPedirCotacao_EnviaOMail()
        Dim pais = Chave("P", 3), s = ServicosTests.ServicoComPrecos(pais), c = Chave("C")
        bllUtilizadores.UtilizadorAtual = New clsUtilizadores With {.Username = "op", .Email = "op@exemplo.pt"}
        Dim p = Pedido(c, pais)
        p.LocalidadeDestino = Chave("L")
        bllUtilizadores.EnviarPedirCotacao(p, bllUtilizadores.PedirCotacao(p), "cliente@exemplo.pt")
        Assert.Contains(s, Mails(p.LocalidadeDestino).Single())
        Assert.Throws(Of Exception)(Sub() bllUtilizadores.EnviarPedirCotacao(p, Nothing, "cliente@exemplo.pt"))
    End Sub

End Class
