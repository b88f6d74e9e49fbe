Imports Classes
Imports Classes.Logistica
Imports BLL.Logistica
Imports Pedidos = BLL.Logistica.bllPedidos_Expedicao

Public Class PedidosExpedicaoTests

    ''' <summary>
    ''' Builds an order for username c with a fresh reference and a fixed Lisbon address. It adds
    ''' one LocalizadorNCaixas entry per string in l, each with NCaixas = 2. Passing empty strings
    ''' gives entries with an empty Localizador, which Valida reports.
    ''' </summary>
    Private Shared Function Pedido(ByVal c As String, ParamArray l() As String) As clsPedido_Expedicao
        Return New clsPedido_Expedicao With {.Cliente = New clsUtilizadores With {.Username = c}, .Referencia = Chave("R"),
            .Morada = New clsMorada With {.Nome = "Destino", .Morada1 = "Rua 1", .CodigoPostal = "1000-001", .Cidade = "Lisboa", .Pais = "PT"},
            .LocalizadorNCaixas = l.Select(Function(x) New clsLocalizadorNCaixas With {.Localizador = x, .NCaixas = 2}).ToList()}
    End Function

    <Fact>
    Public Sub Pedido_InsereRegistaCaixaFinalizaEReporta()
        Dim c = LogCliente(), p = LogPosicao()
        ' The box gets locator L1, the same locator the order below lists.
        Dim x = LogCaixa(c, "L1", "PL", p)
        bllCaixas.Inserir(x)
        Dim pe = Pedido(c, "L1")
        ' The rest of the test reads pe.Numero and pe.Pedido_Expedicao after this call.
        Pedidos.Inserir(pe)
        pe.Observacoes = "Frágil"
        Pedidos.Alterar(pe)
        ' Ficha is looked up by Numero here and by the Pedido_Expedicao Guid further on.
        Dim f = Pedidos.Ficha(pe.Numero)
        Assert.Equal({"Frágil", "Destino", c}, {f.Observacoes, f.Morada.Nome, f.Cliente.Username})
        Assert.Equal(pe.Numero, Pedidos.getPedidoExpedicaoReferencia(c, pe.Referencia))
        Assert.Contains(Pedidos.Lista(enumPedidoExpedicaoEstado.Pendente, Date.Today, c), Function(y) y.Pedido_Expedicao = pe.Pedido_Expedicao)
        ' The order was created today, so a range from two days ago to yesterday must return
        ' nothing.
        Assert.Empty(Pedidos.Lista(enumPedidoExpedicaoEstado.Pendente, Date.Today.AddDays(-2), Date.Today.AddDays(-1), c))
        Assert.Contains(Pedidos.Lista(), Function(y) y.Referencia = pe.Referencia)
        ' RegistarCaixa takes the order, the box barcode and the carta porte "CP" & c, and returns
        ' the order the box was registered on.
        Assert.Equal(pe.Pedido_Expedicao, Pedidos.RegistarCaixa(pe.Pedido_Expedicao, x.Barcode, "CP" & c).Pedido_Expedicao)
        ' The single locator line now counts one picked box.
        Assert.Equal(1S, Pedidos.Ficha(pe.Pedido_Expedicao).LocalizadorNCaixas.Single().Picadas)
        Pedidos.Finalizar(pe.Pedido_Expedicao, "op")
        Dim e = Pedidos.getEstadosNotSend(c)
        ' Finalizar leaves three unsent states, numbered 1, 2 and 3 in that order.
        Assert.Equal({1, 2, 3}, e.Select(Function(y) CInt(y.Estado)))
        ' Marking the states as sent empties the next getEstadosNotSend call.
        Pedidos.setEstadosSendData(e)
        Assert.Empty(Pedidos.getEstadosNotSend(c))
        Dim s = Pedidos.getPedidosExpedicaoNotSend(c).Single()
        ' The unsent summary carries the carta porte given to RegistarCaixa and the one registered
        ' barcode.
        Assert.Equal({"CP" & c, x.Barcode}, {s.Carta_Porte, s.Caixas.Single()})
        Pedidos.setPedidosExpedicaoSendData(c, New List(Of Guid) From {pe.Pedido_Expedicao})
        Assert.Empty(Pedidos.getPedidosExpedicaoNotSend(c))
        ' Historico reports 1 box, the count picked, even though the locator line declared NCaixas
        ' = 2.
        Assert.Equal(1, Pedidos.Historico(c, Date.Today, Date.Today, "", New List(Of String)).Single().NCaixas)
        Dim t = TextoPDF(Pedidos.ReportPDF(pe.Pedido_Expedicao))
        Assert.Contains(pe.Referencia, t)
        Assert.Contains(x.Barcode, t)
        Pedidos.Eliminar(pe.Pedido_Expedicao)
        ' After Eliminar, Ficha returns Nothing rather than throwing.
        Assert.Null(Pedidos.Ficha(pe.Pedido_Expedicao))
    End Sub

    <Fact>
    Public Sub Valida_ClienteMoradaELocalizadores()
        ' Valida gathers every problem into a single exception message, so an empty order yields
        ' all three texts at once.
        Dim m = Assert.Throws(Of Exception)(Function() Pedidos.Valida(New clsPedido_Expedicao)).Message
        For Each t In {"Tem de especificar o cliente.", "Tem de especificar a morada.", "Tem de especificar pelo menos 1 caixa"}
            Assert.Contains(t, m)
        Next
        ' Empty client, one valid locator and two empty ones.
        Dim pe = Pedido("", "L1", "", "")
        m = Assert.Throws(Of Exception)(Function() Pedidos.Valida(pe)).Message
        ' Splitting on the locator message gives three pieces when it appears twice, so Length - 1
        ' = 2.
        Assert.Equal(2, m.Split({"Tem de especificar o localizador."}, StringSplitOptions.None).Length - 1)
        Assert.Contains("Tem de especificar o cliente.", m)
        pe = Pedido("C", "L1")
        pe.Morada.Cidade = ""
        Assert.Contains("Tem de preencher a cidade.", Assert.Throws(Of Exception)(Function() Pedidos.Valida(pe)).Message)
        ' A complete order passes and Valida returns True instead of throwing.
        Assert.True(Pedidos.Valida(Pedido("C", "L1")))
    End Sub

    <Fact>
    Public Sub NextCode_CresceEAutomaticoNumeraOPedido()
        Dim n = Pedidos.NextCode()
        ' NextCode advances on every call, so the second value is larger than the first.
        Assert.True(Pedidos.NextCode() > n)
        Dim a = New PedidoExpedicaoAutomatico With {.Cliente = Chave("X"), .Referencia = Chave("R"), .LocalizadorNCaixas = Pedido("", "L1").LocalizadorNCaixas}
        ' An unknown client is reported through Erro on the result instead of an exception.
        Assert.Equal("O cliente não foi encontrado", Pedidos.InserirPedidoExpedicaoAutomatico(a).Erro)
        a.Cliente = LogCliente()
        Dim r = Pedidos.InserirPedidoExpedicaoAutomatico(a)
        ' The test expects the automatic order to be numbered after both earlier NextCode values.
        Assert.True(r.Numero > n + 1)
        Assert.Equal(a.Referencia, Pedidos.Ficha(r.Numero).Referencia)
        Assert.True(Pedidos.NumeroPedidosSemExpedicao() > 0)
        Dim pe = Pedido(a.Cliente, "L2")
        ' The list overload of Inserir also numbers each order, continuing after the automatic
        ' one.
        Pedidos.Inserir(New List(Of clsPedido_Expedicao) From {pe})
        Assert.True(pe.Numero > r.Numero)
    End Sub

End Class
