Imports Classes

Public Class PedidosTests

    Private Shared Function Pedido(Optional ByVal CartaPorte As String = Nothing) As PedidoCartaPorte
        Return New PedidoCartaPorte With {.CartaPorte = If(CartaPorte, Chave("ABC", 3) & "00042"), .Cliente = "C1", .Servico = "S1", .NCaixas = 3, .PesoTotal = 10, .Altura = 45,
            .COD = 0, .DescricaoVolumes = "Livros", .TipoPacote = "PKG", .DAC = True,
            .MoradaRemetente = New clsMorada With {.Nome = "Rem", .Cidade = "Lisboa", .Pais = "PT"}, .MoradaDestinatario = New clsMorada With {.Nome = "Dest", .Cidade = "Porto", .Pais = "PT"}}
    End Function

    <Fact>
    Public Sub Converter_SerieNumeroPacotesEPeso()
        Assert.Null(PedidosCartaPorte.ConverterPedidoCartaPorte(Nothing))
        Dim p = Pedido("ABC00042")
        Dim cp = PedidosCartaPorte.ConverterPedidoCartaPorte(p)
        Assert.Equal(("ABC", 42, "Porto", True, False), (cp.Serie, cp.Carta_Porte, cp.CidadeDestinatario, cp.Pedido_Documento, cp.Contra_Reembolso))
        Assert.Equal({1, 2, 3}, cp.Pacotes.Select(Function(k) CInt(k.Id_Pacote)))
        Assert.All(cp.Pacotes, Sub(k) Assert.Equal((3.333D, 0.45D), (Math.Round(k.Peso, 3), k.Altura)))
        p.NCaixas = 0
        p.COD = 5
        cp = PedidosCartaPorte.ConverterPedidoCartaPorte(p)
        Assert.Empty(cp.Pacotes)
        Assert.True(cp.Contra_Reembolso)
    End Sub

    <Fact>
    Public Sub PedidosCartaPorte_InserirPendentesEErros()
        Dim semMorada = Pedido()
        semMorada.MoradaRemetente = Nothing
        semMorada.MoradaDestinatario = Nothing
        Assert.Equal("Morada do remetente inválida", Assert.Throws(Of Exception)(Sub() PedidosCartaPorte.Inserir(semMorada)).Message)
        Dim um = Pedido(), dois = Pedido(), tres = Pedido()
        PedidosCartaPorte.Inserir(um)
        PedidosCartaPorte.Inserir(New List(Of PedidoCartaPorte) From {dois, tres})
        Dim pend = PedidosCartaPorte.ListaPendentes()
        Assert.DoesNotContain(pend, Function(x) x.CartaPorte = semMorada.CartaPorte)
        Assert.Equal("Porto", pend.Single(Function(x) x.CartaPorte = um.CartaPorte).MoradaDestinatario.Cidade)
        Assert.Contains(pend, Function(x) x.CartaPorte = tres.CartaPorte)
        dois.Erro = "Serviço inexistente"
        PedidosCartaPorte.RegistarErros(New List(Of PedidoCartaPorte) From {dois})
        Assert.DoesNotContain(PedidosCartaPorte.ListaPendentes(), Function(x) x.CartaPorte = dois.CartaPorte)
        Assert.Equal(dois.Erro, PedidosCartaPorte.ListaPendentesEmErro().Single(Function(x) x.CartaPorte = dois.CartaPorte).Erro)
    End Sub

    <Fact>
    Public Sub PedidosExportacao_ValidaInsereSeparaEEnvia()
        Dim msg = Assert.Throws(Of Exception)(Function() PedidosExportacao.Valida(New PedidoExportacao)).Message
        Assert.Equal({"O modelo de exportação não foi definido.", "O operador não foi definido.", "Não existem cartas de porte para exportar."},
                     msg.Split({vbNewLine}, StringSplitOptions.RemoveEmptyEntries))
        Dim a = Chave("A"), b = Chave("B"), c = Chave("C")
        Dim p As New PedidoExportacao With {.Modelo = 1, .Operador = "op", .CartasPorte = New List(Of String) From {a, b, c}}
        PedidosExportacao.Inserir(p)
        Assert.Equal({a, b, c}, PedidosExportacao.getPedidosExportacaoPorExportar().Single(Function(x) x.Pedido = p.Pedido).CartasPorte)
        PedidosExportacao.Separar(p.Pedido)
        Dim doDia = PedidosExportacao.getPedidosExportacaoHistorico(Today).Where(Function(x) x.CartasPorte.Intersect({a, b, c}).Any()).ToList()
        Assert.Equal({1, 1, 1}, doDia.Select(Function(x) x.CartasPorte.Count))
        p.Erro = "Sem ligação"
        PedidosExportacao.registarPedidosExportacaoErros(p)
        Assert.Contains(PedidosExportacao.getPedidosExportacaoPorExportar(True), Function(x) x.Pedido = p.Pedido)
        PedidosExportacao.RegistarEnvio(p.Pedido)
        Assert.DoesNotContain(PedidosExportacao.getPedidosExportacaoPorExportar(True), Function(x) x.Pedido = p.Pedido)
        Assert.DoesNotContain(PedidosExportacao.getPedidosExportacaoPorExportar(False), Function(x) x.Pedido = p.Pedido)
        Dim d = Chave("D")
        PedidosExportacao.InserirPedidos(New PedidoExportacao With {.Modelo = 1, .Operador = "op", .CartasPorte = New List(Of String) From {d, d & "2"}})
        Assert.Equal(2, PedidosExportacao.getPedidosExportacaoPorExportar().Where(Function(x) x.CartasPorte.Any(Function(k) k.StartsWith(d))).Count())
    End Sub

End Class
