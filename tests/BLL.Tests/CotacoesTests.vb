Imports Classes

Public Class CotacoesTests

    ''' <summary>
    ''' The request is one box of 7 kg with a COD of 100 to the given country, and Cliente picks the
    ''' price table.
    ''' </summary>
    Private Shared Function Pedido(Cliente As String, Pais As String) As PedidoCotacao
        Return New PedidoCotacao With {.Cliente = Cliente, .PaisDestino = Pais, .TipoPacote = "CX", .Volumes = 1, .Peso = 7, .COD = True, .CODValor = 100}
    End Function

    <Fact>
    Public Sub Cotacao_TabelaDoClienteOuGeral()
        Dim pais = Chave("P"), s = ServicosTests.ComPrecos(pais), c = Chave("C")
        ServicosTests.Tabela(s, c, 8, 12, 10, 2)
        ' Fuel rates are dated, so the first day of the current month is used.
        Dim mes = New Date(Date.Today.Year, Date.Today.Month, 1)
        TaxasCombustivel.Inserir(mes, TaxasCombustivelTests.Taxa(s, 10), "teste", 1.5D)
        TaxasCombustivel.Inserir(mes.AddDays(1), TaxasCombustivelTests.Taxa(s, 50), "teste", 1.5D)
        ' Own table: 12 less 10%, fuel 10% (the month's, not the 2nd's), COD 2% of 100; general: 15, fuel 10%, COD 0.
        Dim proprio = bllUtilizadores.PedirCotacao(Pedido(c, pais)).Single()
        ' Worked through: 12 less 10% is 10.8, 10% fuel on that is 1.08, 10.8 + 1.08 = 11.88, and
        ' a COD of 2% of 100 adds 2, giving 13.88.
        Assert.Equal({10.8D, 1.08D, 11.88D, 13.88D}, {proprio.Valor, proprio.TaxaCombustivel, proprio.ValorFinal, proprio.ValorTotal})
        ' A fresh client key has no table of its own, so the general price of 15 applies;
        ' TabelaGeral "*" marks that fallback.
        Dim geral = bllUtilizadores.PedirCotacao(Pedido(Chave("C"), pais)).Single()
        Assert.Equal({15D, 1.5D, 16.5D, 16.5D}, {geral.Valor, geral.TaxaCombustivel, geral.ValorFinal, geral.ValorTotal})
        Assert.Equal("*", geral.TabelaGeral)
    End Sub

    <Fact>
    Public Sub EnviarPedirCotacao_EnviaOMail()
        ' A unique lowercase address lets Mails find just this test's message in the shared pickup
        ' folder.
        Dim pais = Chave("P"), s = ServicosTests.ComPrecos(pais), para = Chave("c").ToLower() & "@exemplo.pt"
        bllUtilizadores.UtilizadorAtual = New clsUtilizadores With {.Username = "op", .Email = "op@exemplo.pt"}
        ' An empty client quotes from the general table.
        Dim p = Pedido("", pais)
        p.Volumes = 3 : p.Comprimento = 40 : p.Largura = 25 : p.Altura = 15
        bllUtilizadores.EnviarPedirCotacao(p, bllUtilizadores.PedirCotacao(p), para)
        ' Carriage returns are stripped so that the blank line ending the headers is found as two
        ' line feeds.
        Dim eml = Mails(para).Single().Replace(vbCr, "")
        ' The body after the headers is base64 of UTF-8 HTML, and Convert.FromBase64String skips
        ' the leading line feeds.
        Dim texto = Text.Encoding.UTF8.GetString(Convert.FromBase64String(eml.Substring(eml.IndexOf(vbLf & vbLf))))
        Assert.Contains(s, texto)
        ' The expected row cells are 3 volumes, 7 kg each, 21 kg in all (3 × 7), and 40, 25 and 15
        ' for the dimensions. Weights use the current culture's "0.00" format, and spaces and line
        ' feeds are removed before matching.
        Assert.Contains(String.Join("", {"3", 7D.ToString("0.00"), 21D.ToString("0.00"), "40", "25", "15"}.Select(Function(v) "<td>" & v & "</td>")),
                        texto.Replace(vbLf, "").Replace(" ", ""))
    End Sub

End Class
