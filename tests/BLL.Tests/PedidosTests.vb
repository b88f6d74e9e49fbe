Imports Classes

Public Class PedidosTests

    ''' <summary>
    ''' The default carta porte is a fresh key. The request has 3 boxes, a total weight of 10 and a
    ''' height of 45, with DAC set. The sender address is empty and the recipient city is Porto.
    ''' </summary>
    Private Shared Function Pedido(Optional ByVal CartaPorte As String = Nothing) As PedidoCartaPorte
        Return New PedidoCartaPorte With {.CartaPorte = If(CartaPorte, Chave("P")), .NCaixas = 3, .PesoTotal = 10, .Altura = 45, .DAC = True,
            .MoradaRemetente = New clsMorada, .MoradaDestinatario = New clsMorada With {.Cidade = "Porto"}}
    End Function

    <Fact>
    Public Sub PedidosCartaPorte_ConverterInserirPendentesEErros()
        ' Nothing in gives Nothing out.
        Assert.Null(PedidosCartaPorte.ConverterPedidoCartaPorte(Nothing))
        Dim cp = PedidosCartaPorte.ConverterPedidoCartaPorte(Pedido("ABC00042"))
        ' "ABC00042" splits into Serie "ABC" and number 42, with the leading zeros lost as an
        ' integer. DAC = True appears as Pedido_Documento, and Contra_Reembolso stays False.
        Assert.Equal(("ABC", 42, "Porto", True, False), (cp.Serie, cp.Carta_Porte, cp.CidadeDestinatario, cp.Pedido_Documento, cp.Contra_Reembolso))
        ' One package per box, with Id_Pacote 1, 2 and 3 for NCaixas = 3.
        Assert.Equal({1, 2, 3}, cp.Pacotes.Select(Function(k) CInt(k.Id_Pacote)))
        ' The weight is spread evenly, 10 / 3 = 3.333 after rounding, and a height of 45 becomes
        ' 0.45.
        Assert.All(cp.Pacotes, Sub(k) Assert.Equal((3.333D, 0.45D), (Math.Round(k.Peso, 3), k.Altura)))
        Dim sem = Pedido(), um = Pedido(), dois = Pedido()
        sem.MoradaRemetente = Nothing
        ' A request without a sender address is rejected, so it never reaches the pending list.
        Assert.Equal("Morada do remetente inválida", Erro(Sub() PedidosCartaPorte.Inserir(sem)))
        PedidosCartaPorte.Inserir(um)
        ' Inserir also accepts a list, built here by Ls.
        PedidosCartaPorte.Inserir(Ls(dois))
        Dim pend = PedidosCartaPorte.ListaPendentes()
        Assert.DoesNotContain(pend, Function(x) x.CartaPorte = sem.CartaPorte)
        Assert.Equal("Porto", pend.Single(Function(x) x.Pedido = um.Pedido).MoradaDestinatario.Cidade)
        dois.Erro = "Serviço inexistente"
        ' Registering an error moves dois from ListaPendentes to ListaPendentesEmErro, keeping its
        ' Erro text.
        PedidosCartaPorte.RegistarErros(Ls(dois))
        Assert.DoesNotContain(PedidosCartaPorte.ListaPendentes(), Function(x) x.Pedido = dois.Pedido)
        Assert.Equal(dois.Erro, PedidosCartaPorte.ListaPendentesEmErro().Single(Function(x) x.Pedido = dois.Pedido).Erro)
        ' The last five characters, "0" plus four random digits, are read back below as the
        ' number, and the first three as the series.
        Dim zero = Pedido(Chave("P", 2) & "0" & New Random().Next(1000, 9999))
        ' Client, service, package type, description and height are filled so that InserirManual
        ' can create a real carta porte.
        zero.Cliente = NovoCliente().Username : zero.Servico = NovoServico().Servico : zero.TipoPacote = "PKG" : zero.DescricaoVolumes = "Caixa" : zero.Altura = 20
        zero.MoradaRemetente = New clsMorada With {.Nome = "R", .Morada1 = "Rua 1", .CodigoPostal = "1000-001", .Cidade = "Lisboa", .Pais = "PT"}
        zero.MoradaDestinatario = New clsMorada With {.Nome = "D", .Telefone = "910 000 000", .Morada1 = "Rua 2", .CodigoPostal = "4000-001", .Cidade = "Porto", .Pais = "PT"}
        PedidosCartaPorte.Inserir(zero)
        ' Once the converted request is inserted manually, it can be fetched by series and number,
        ' and it leaves the pending list.
        bllCartas_Porte.InserirManual(PedidosCartaPorte.ConverterPedidoCartaPorte(zero))
        Assert.Equal(zero.CartaPorte, bllCartas_Porte.Ficha(CInt(Right(zero.CartaPorte, 5)), Left(zero.CartaPorte, 3)).CartaPorte)
        Assert.DoesNotContain(PedidosCartaPorte.ListaPendentes(), Function(x) x.Pedido = zero.Pedido)
    End Sub

    <Fact>
    Public Sub PedidosExportacao_ValidaInsereSeparaEEnvia()
        ' An empty export order produces three non-empty error lines.
        Assert.Equal(3, Erro(Sub() PedidosExportacao.Valida(New PedidoExportacao)).Split({vbNewLine}, StringSplitOptions.RemoveEmptyEntries).Length)
        Dim a = Chave("A"), b = a & "B"
        Dim p As New PedidoExportacao With {.Modelo = 1, .Operador = "op", .CartasPorte = Ls(a, b)}
        ' porExportar keeps only this order; its argument picks the list of orders with an error
        ' (True) or without one (False).
        Dim porExportar = Function(e As Boolean) PedidosExportacao.getPedidosExportacaoPorExportar(e).Where(Function(x) x.Pedido = p.Pedido)
        PedidosExportacao.Inserir(p)
        Assert.Equal({a, b}, porExportar(False).Single().CartasPorte)
        ' Separar splits the order into one order per carta porte, so today's history holds one
        ' with {a} and one with {b}.
        PedidosExportacao.Separar(p.Pedido)
        Assert.Equal(2, PedidosExportacao.getPedidosExportacaoHistorico(Today).Where(Function(x) x.CartasPorte.SequenceEqual({a}) OrElse x.CartasPorte.SequenceEqual({b})).Count)
        p.Erro = "Sem ligação"
        ' After an error is recorded, the order appears under the True list only.
        PedidosExportacao.registarPedidosExportacaoErros(p)
        Assert.Single(porExportar(True))
        ' RegistarEnvio removes the order from both lists.
        PedidosExportacao.RegistarEnvio(p.Pedido)
        Assert.Empty(porExportar(True).Concat(porExportar(False)))
        Dim c = Chave("C"), d = c & "D"
        ' InserirPedidos creates one pending order per carta porte, two here.
        PedidosExportacao.InserirPedidos(New PedidoExportacao With {.Modelo = 1, .Operador = "op", .CartasPorte = Ls(c, d)})
        Assert.Equal(2, PedidosExportacao.getPedidosExportacaoPorExportar().Where(Function(x) x.CartasPorte.SequenceEqual({c}) OrElse x.CartasPorte.SequenceEqual({d})).Count)
    End Sub

    <Fact>
    Public Sub ExportacaoAutomatica_UmPedidoComAsCartasPorPedirDaEmpresa()
        Dim emp = Chave("E"), cp = CartaGravada(), an = CartaGravada()
        ' Both cartas are given company emp, and only an is set to 'Anulada' by the CASE.
        Sql("UPDATE cartas_porte SET empresa_externa = @p0, estado = CASE WHEN id::text = @p2 THEN 'Anulada' ELSE estado END WHERE id::text IN (@p1, @p2)", emp, cp.ID, an.ID)
        ' Running the export twice must still leave a single pending order for emp.
        For i = 1 To 2
            PedidosExportacao.ExportacaoAutomatica(emp)
        Next
        ' That order holds only cp, because the annulled carta is left out.
        Assert.Equal({cp.CartaPorte}, PedidosExportacao.getPedidosExportacaoPorExportar().Single(Function(x) x.Empresa = emp).CartasPorte)
    End Sub

End Class
