Imports Classes

''' <summary>
''' Services are built by ComPrecos with zone Z plus the service code, one country and CX brackets
''' of 5 and 10 kg, and prices are written through Tabela.
''' </summary>
Public Class ServicosTests

    ' Zone type I for the country, brackets 5 and 10 kg for CX, general table 10/15, 2 a kilo more.
    Friend Shared Function ComPrecos(Pais As String, Optional Conversao As Decimal = 0) As String
        ' The returned code s keys everything created here. The company is "E" & s, so Lista("E" &
        ' s) returns exactly this service.
        Dim s = Chave("S")
        ' Conversao is the service's volumetric factor. The default 0 is used everywhere except
        ' the route test, which passes 0.0002.
        bllServicos.Inserir(New clsServicos With {.Servico = s, .Descricao = "Serviço " & s, .Ativo = True, .Empresa = "E" & s, .Conversao = Conversao})
        bllServicos.GravarServicoZona(New ServicoZona With {.Servico = s, .Zona = "Z" & s, .Tipo = "I", .Paises = {New clsPaises With {.Pais = Pais}}.ToList()})
        bllServicos.GravarServicoPacotePesos(New ServicoPacotesPesos With {.Servico = s, .Pacote = "CX", .Pesos = {5D, 10D}.ToList()})
        ' An empty client string writes the general table that applies when a client has no table
        ' of its own.
        Tabela(s, "", 10, 15)
        Return s
    End Function

    ''' <summary>
    ''' Writes prices for both brackets of zone "Z" &amp; s: p5 for 5 kg and p10 for 10 kg, plus a
    ''' per-kg rate of 2 and a COD additional cost. The call is tagged "teste".
    ''' </summary>
    Friend Shared Sub Tabela(s As String, c As String, p5 As Decimal, p10 As Decimal, Optional Desconto As Decimal = 0, Optional COD As Decimal = 0)
        bllServicos.gravarServicoClientePesosECustosAdicionaisPrecos(New ClienteServicoPrecos With {.Servico = s, .Cliente = c, .Desconto = Desconto,
            .Precos = {5D, 10D}.Select(Function(w) New clsZonas_Precos With {.Zona = "Z" & s, .Pacote = "CX", .Peso = w, .Preco = If(w = 5, p5, p10)}).ToList(),
            .PrecosKG = {New clsZona_Preco_KG With {.Zona = "Z" & s, .Pacote = "CX", .Preco = 2}}.ToList(),
            .CustosAdicionais = {New ServicoCustoAdicional With {.CustoAdicional = "COD", .Valor = COD}}.ToList()}, "teste")
    End Sub

    <Fact>
    Public Sub Servicos_CRUDEListas()
        Dim s = ComPrecos(Chave("P"))
        Assert.Contains(bllServicos.getServicosTaxas(), Function(x) x.Codigo = s)
        Dim f = bllServicos.Ficha(s)
        ' Deactivating the service lets the test show that ListaAtivos drops it while Lista and
        ' Lista_2 still return it.
        f.Ativo = False : f.Peso_Max = 30
        bllServicos.Alterar(f)
        Assert.Equal(30D, bllServicos.Ficha(s).Peso_Max)
        Assert.Equal(s, bllServicos.Lista("E" & s).Single().Servico)
        Assert.Contains(bllServicos.Lista(), Function(x) x.Servico = s)
        Assert.Contains(bllServicos.Lista_2(), Function(x) x.Servico = s)
        Assert.DoesNotContain(bllServicos.ListaAtivos(), Function(x) x.Servico = s)
        Assert.Equal(f.Descricao, bllServicos.Pesquisa_Nome(s).Descricao)
        ' The paged query filtered with servico eq s must report exactly one record in Registos.
        Assert.Equal(1, bllServicos.Lista(1, 10, "descricao", True, "servico", s, "eq").Registos)
        Assert.Contains(bllServicos.getModosFaturacao(), Function(m) m.Codigo = "V")
        ' COD is expected to be flagged as a percentage cost.
        Assert.Contains(bllServicos.getCustosAdicionais(), Function(c) c.CustoAdicional = "COD" AndAlso c.Percentagem)
        bllServicos.Eliminar(s)
        Assert.Null(bllServicos.Ficha(s))
    End Sub

    <Fact>
    Public Sub ZonasPesosETiposDeVolume_FiltramEGravam()
        Dim s = ComPrecos(Chave("P"))
        ' Blank and Nothing countries are mixed in. The read-back expects only A1 and B2, so empty
        ' entries are dropped on save.
        Dim z As New ServicoZona With {.Servico = s, .Zona = "Z" & s, .Tipo = "I", .Paises = {"A1", "", Nothing, "B2"}.Select(Function(p) New clsPaises With {.Pais = p}).ToList()}
        ' Weights of 0 and -1 are mixed in. Only 2.5 and 5 are read back, so non-positive weights
        ' are discarded.
        Dim pp As New ServicoPacotesPesos With {.Servico = s, .Pacote = "CX", .Pesos = {0, 2.5D, -1, 5}.ToList()}
        bllServicos.GravarServicoZona(z)
        bllServicos.GravarServicoPacotePesos(pp)
        bllServicos.GravarServicoTipoVolumeExtra(New ServicoTipoVolumeExtra With {.Servico = s, .Pacote = "PAL", .Valor = 7})
        bllZona_Clientes.Inserir(New clsZona_Clientes With {.Servico = s, .Zona = "Z" & s, .Cliente = "C1"})
        Dim lido = bllServicos.getServicoPesosECustosAdicionais(s, Nothing)
        Assert.Equal({"A1", "B2"}, lido.Zonas.Single().Paises.Select(Function(p) p.Pais))
        Assert.Equal({2.5D, 5D}, lido.PacotesPesos.Single().Pesos)
        Assert.Equal("PAL", bllServicos.ListaAtivosETiposDeVolumes().Single(Function(x) x.Servico = s).TiposVolumesExtras.Single().Pacote)
        Assert.Equal("C1", bllServicos.getServicoClientesZonas(s).Single().Cliente)
        ' When every weight is non-positive, or every country is blank, the save throws instead of
        ' storing an empty list.
        pp.Pesos = {0D, -2D}.ToList() : z.Paises = {New clsPaises With {.Pais = ""}}.ToList()
        Assert.Throws(Of Exception)(Sub() bllServicos.GravarServicoPacotePesos(pp))
        Assert.Throws(Of Exception)(Sub() bllServicos.GravarServicoZona(z))
        bllServicos.EliminarServicoTipoVolumeExtra(New ServicoTipoVolumeExtra With {.Servico = s, .Pacote = "PAL"})
        ' ServicoZona and ServicoPacote are read from objects that were passed to the save calls,
        ' so those calls fill in the identifiers.
        bllServicos.deleteServicoZona(z.ServicoZona)
        bllServicos.deleteServicoPacote(pp.ServicoPacote)
        lido = bllServicos.getServicoPesosECustosAdicionais(s, Nothing)
        Assert.Empty(lido.Zonas) : Assert.Empty(lido.PacotesPesos) : Assert.Empty(lido.TiposVolumesExtras)
    End Sub

    <Fact>
    Public Sub ServicosDaRota_VerPrecosComPesoVolumetrico()
        ' A factor of 0.0002 makes a 50x40x30 parcel weigh 50·40·30·0.0002 = 12 kg.
        Dim pais = Chave("P"), s = ComPrecos(pais, 0.0002D)
        Assert.Equal("Z" & s, bllServicos.Servico_Pais(pais, "C1").Rows(0)("zona"))
        Assert.Equal(s, bllServicos.ServicosPaisCodigoPostal("PT", pais, "C1", "1000-001", "X", Nothing).Single().Servico)
        Assert.Equal(0.0002D, bllServicos.VolumetriaServicos("C1", s).Single().Conversao)
        ' 3 kg real: first bracket; 50x40x30 gives 12 kg: 15 and 2 kilos at 2.
        Assert.Equal(10D, bllServicos.ver_Precos("", pais, "CX", 3, 0, 0, 0, 1).Rows(0)("Valor"))
        ' With dimensions given, the 12 kg volumetric weight outweighs the 3 kg real weight and
        ' moves the price past the last bracket.
        Dim r = bllServicos.ver_Precos("", pais, "CX", 3, 50, 40, 30, 1).Rows(0)
        Assert.Equal(19D, r("Valor"))
        ' The asterisk shows that the price came from the general table, because client "" has no
        ' table of its own.
        Assert.Equal("*", r("TabelaGeral"))
    End Sub

    <Fact>
    Public Sub Volumetria_DaCartaGravada()
        ' n:=2 yields a consignment with two packages, which the per-package check below relies
        ' on.
        Dim cp = CartaGravada(n:=2)
        ' A client table that sets only Conversao is enough for VolumetriaServicos to return the
        ' client's own factor.
        bllServicos.gravarServicoClientePesosECustosAdicionaisPrecos(New ClienteServicoPrecos With {.Servico = cp.Servico, .Cliente = cp.Cliente, .Conversao = 0.0003D}, "teste")
        Assert.Equal(0.0003D, bllServicos.VolumetriaServicos(cp.Cliente, cp.Servico).Single().Conversao)
        bllServicos.UpdateValorVolumetria(12.5D, cp.CartaPorte, 9)
        ' A total of 9 kg over two packages is split evenly, at 4.5 kg each.
        bllServicos.UpdateValorPesoCPPacotes(cp.Serie, cp.Carta_Porte, 9)
        Dim f = bllCartas_Porte.Ficha(cp.Carta_Porte, cp.Serie)
        Assert.Equal(9D, f.Total_Kgs)
        Assert.Equal({4.5D, 4.5D}, f.Pacotes.Select(Function(p) p.Peso))
        ' The volumetric value is stored in cartas_porte.volumetria, so it is checked directly in
        ' SQL.
        Assert.Equal(12.5D, Sql("SELECT volumetria FROM cartas_porte WHERE cartaporte = @p0", cp.CartaPorte))
    End Sub

    <Fact>
    Public Sub TabelasDoCliente_GravarAlterarImprimirEliminar()
        Dim s = ComPrecos(Chave("P")), c = Chave("C")
        ' The client table uses 8 and 12 with a discount of 10, in place of the general 10 and 15.
        Tabela(s, c, 8, 12, 10)
        Assert.Equal({8D, 12D}, bllServicos.getServicoPesosECustosAdicionais(s, c).Precos.Select(Function(p) p.Preco))
        ' The COD value is changed across every client table of the service, including c's.
        bllServicos.AlterarCustoAdicionalValorTodosClientes(s, "COD", 3.5D, "teste")
        Assert.Equal(3.5D, bllServicos.getServicoPesosECustosAdicionais(s, c).CustosAdicionais.Single(Function(x) x.CustoAdicional = "COD").Valor)
        Assert.Equal(s, bllUtilizadores.getTabelas(c).Single().Servico)
        ' The printed table's text must contain the 10 kg price of 12.
        Assert.Contains("Preco: 12", TextoPDF(bllServicos.ImprimirTabela(c, {s}.ToList(), "I", False)))
        bllUtilizadores.EliminarTabelas(c, s, "teste")
        Assert.Empty(bllUtilizadores.getTabelas(c))
        ' Once the client's tables are deleted, reading the service for c falls back to the
        ' general table, and TabelaGeral is set.
        Assert.True(bllServicos.getServicoPesosECustosAdicionais(s, c).TabelaGeral)
    End Sub

    <Fact>
    Public Sub CopiarTabelas_AplicaPercentagemPorTipoDeZona()
        Dim s = ComPrecos(Chave("P")), o = Chave("C"), d = Chave("C")
        Tabela(s, o, 8, 12, 10)
        ' The copied prices are raised by 10%: 8 × 1.1 = 8.8 and 12 × 1.1 = 13.2. With these
        ' flags, the per-kg prices and the discount are not carried over.
        bllServicos.CopiarTabelas(o, d, {s}.ToList(), True, 10, 50, False, True, True, False, False)
        Dim t = bllServicos.getServicoPesosECustosAdicionais(s, d)
        Assert.Equal({8.8D, 13.2D}, t.Precos.Select(Function(p) p.Preco))
        Assert.Empty(t.PrecosKG)
        Assert.Equal(0D, t.Desconto)
    End Sub

End Class
