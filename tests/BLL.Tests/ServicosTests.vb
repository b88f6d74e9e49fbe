Imports Classes

Public Class ServicosTests

    ' A service zoned (type I) to the country, with brackets 5 and 10 kg for CX and a general table 10/15 (2 a kilo more).
    Friend Shared Function ServicoComPrecos(ByVal Pais As String, Optional ByVal Conversao As Decimal = 0) As String
        Dim s = Chave("S")
        bllServicos.Inserir(New clsServicos With {.Servico = s, .Descricao = "Serviço " & s, .Ativo = True, .Empresa = "E" & s, .Conversao = Conversao})
        bllServicos.GravarServicoZona(New ServicoZona With {.Servico = s, .Zona = "Z" & s, .Tipo = "I", .Paises = New List(Of clsPaises) From {New clsPaises With {.Pais = Pais}}})
        bllServicos.GravarServicoPacotePesos(New ServicoPacotesPesos With {.Servico = s, .Pacote = "CX", .Pesos = New List(Of Decimal) From {5, 10}})
        Tabela(s, "", 10, 15)
        Return s
    End Function

    Friend Shared Sub Tabela(ByVal s As String, ByVal Cliente As String, ByVal p5 As Decimal, ByVal p10 As Decimal, Optional ByVal Desconto As Decimal = 0, Optional ByVal COD As Decimal = 0)
        bllServicos.gravarServicoClientePesosECustosAdicionaisPrecos(New ClienteServicoPrecos With {.Servico = s, .Cliente = Cliente, .Desconto = Desconto,
            .Precos = New List(Of clsZonas_Precos) From {New clsZonas_Precos With {.Zona = "Z" & s, .Pacote = "CX", .Peso = 5, .Preco = p5}, New clsZonas_Precos With {.Zona = "Z" & s, .Pacote = "CX", .Peso = 10, .Preco = p10}},
            .PrecosKG = New List(Of clsZona_Preco_KG) From {New clsZona_Preco_KG With {.Zona = "Z" & s, .Pacote = "CX", .Preco = 2}},
            .CustosAdicionais = New List(Of ServicoCustoAdicional) From {New ServicoCustoAdicional With {.CustoAdicional = "COD", .Valor = COD}}}, "teste")
    End Sub

    <Fact>
    Public Sub Servicos_CRUDEListas()
        Dim s = ServicoComPrecos(Chave("P", 3))
        Dim f = bllServicos.Ficha(s)
        f.Descricao = "Alterado" : f.Ativo = False : f.Peso_Max = 30
        bllServicos.Alterar(f)
        Assert.Equal(30D, bllServicos.Ficha(s).Peso_Max)
        Assert.Equal(s, bllServicos.Lista("E" & s).Single().Servico)
        Assert.Contains(bllServicos.Lista_2(), Function(x) x.Servico = s)
        Assert.DoesNotContain(bllServicos.ListaAtivos(), Function(x) x.Servico = s)
        Assert.Equal("Alterado", bllServicos.Pesquisa_Nome(s).Descricao)
        Assert.Equal(1, bllServicos.Lista(1, 10, "descricao", True, "servico", s, "eq").Registos)
        Assert.Contains(bllServicos.getModosFaturacao(), Function(m) m.Codigo = "V")
        Assert.Contains(bllServicos.getCustosAdicionais(), Function(c) c.CustoAdicional = "COD" AndAlso c.Percentagem)
        bllServicos.Eliminar(s)
        Assert.Null(bllServicos.Ficha(s))
        Assert.DoesNotContain(bllServicos.getServicosTaxas(), Function(x) x.Codigo = s)
    End Sub

    <Fact>
    Public Sub ZonasPesosETiposDeVolume_FiltramEGravam()
        Dim s = ServicoComPrecos(Chave("P", 3))
        Dim z As New ServicoZona With {.Servico = s, .Zona = "Z" & s, .Tipo = "I", .Paises = {"A1", "", Nothing, "B2"}.Select(Function(p) New clsPaises With {.Pais = p}).ToList()}
        bllServicos.GravarServicoZona(z)
        Assert.Equal(2, z.Paises.Count)
        Dim pp As New ServicoPacotesPesos With {.Servico = s, .Pacote = "CX", .Pesos = New List(Of Decimal) From {0, 2.5D, -1, 5}}
        bllServicos.GravarServicoPacotePesos(pp)
        Assert.Equal({2.5D, 5D}, pp.Pesos)
        Assert.Equal("Tem de especificar os pesos!", Assert.Throws(Of Exception)(Sub() bllServicos.GravarServicoPacotePesos(New ServicoPacotesPesos With {.Pacote = "CX", .Pesos = New List(Of Decimal) From {0, -2}})).Message)
        Assert.Equal("Tem de especificar os paises!", Assert.Throws(Of Exception)(Sub() bllServicos.GravarServicoZona(New ServicoZona With {.Zona = "Z", .Tipo = "I", .Paises = New List(Of clsPaises) From {New clsPaises With {.Pais = ""}}})).Message)
        bllServicos.GravarServicoTipoVolumeExtra(New ServicoTipoVolumeExtra With {.Servico = s, .Pacote = "PAL", .Valor = 7})
        Dim lido = bllServicos.getServicoPesosECustosAdicionais(s, Nothing)
        Assert.Equal({"A1", "B2"}, lido.Zonas.Single().Paises.Select(Function(p) p.Pais))
        Assert.Equal({2.5D, 5D}, lido.PacotesPesos.Single().Pesos)
        Assert.Equal(7D, lido.TiposVolumesExtras.Single().Valor)
        bllServicos.EliminarServicoTipoVolumeExtra(New ServicoTipoVolumeExtra With {.Servico = s, .Pacote = "PAL"})
        bllServicos.deleteServicoZona(z.ServicoZona)
        bllServicos.deleteServicoPacote(pp.ServicoPacote)
        lido = bllServicos.getServicoPesosECustosAdicionais(s, Nothing)
        Assert.Empty(lido.Zonas) : Assert.Empty(lido.PacotesPesos) : Assert.Empty(lido.TiposVolumesExtras)
    End Sub

    <Fact>
    Public Sub ServicosParaUmaRota()
        Dim pais = Chave("P", 3), s = ServicoComPrecos(pais)
        bllZonas.Inserir(New clsZonas With {.Zona = "Z" & s, .Tipo = "I"})
        bllPaises.Inserir(New clsPaises With {.Pais = pais, .Nome = "Teste"})
        Assert.Equal("Z" & s, bllServicos.Servico_Pais(pais, "C1").Rows.Cast(Of DataRow).Single()("zona"))
        Assert.Equal(s, bllServicos.ServicosPaisCodigoPostal("PT", pais, "C1", "1000-001", "X", Nothing).Single().Servico)
        Assert.Single(bllPaises.Servicos(pais).Rows)
        Assert.DoesNotContain(bllPaises.DisponiveisServico(s, "I"), Function(p) p.Pais = pais)
    End Sub

    <Fact>
    Public Sub VerPrecos_PesoVolumetricoEQuiloAMais()
        Dim pais = Chave("P", 3), s = ServicoComPrecos(pais, 0.0002D)
        Assert.Equal(0.0002D, bllServicos.VolumetriaServicos("C1", s).Single().Conversao)
        ' Real weight 3 kg: first bracket; 50x40x30 gives 12 kg: 15 + 2 kilos at 2.
        Assert.Equal(10D, bllServicos.ver_Precos("", pais, "CX", 3, 0, 0, 0, 1).Rows(0)("Valor"))
        Dim r = bllServicos.ver_Precos("", pais, "CX", 3, 50, 40, 30, 1).Rows(0)
        Assert.Equal(19D, r("Valor"))
        Assert.Equal("*", r("TabelaGeral"))
    End Sub

    <Fact>
    Public Sub TabelasDoCliente_GravarAlterarImprimirEliminar()
        Dim s = ServicoComPrecos(Chave("P", 3)), c = Chave("C")
        Tabela(s, c, 8, 12, 10)
        Dim t = bllServicos.getServicoPesosECustosAdicionais(s, c)
        Assert.False(t.TabelaGeral)
        Assert.Equal({8D, 12D}, t.Precos.Select(Function(p) p.Preco))
        bllServicos.AlterarCustoAdicionalValorTodosClientes(s, "COD", 3.5D, "teste")
        Assert.Equal(3.5D, bllServicos.getServicoPesosECustosAdicionais(s, c).CustosAdicionais.Single(Function(x) x.CustoAdicional = "COD").Valor)
        Assert.Equal(s, bllUtilizadores.getTabelas(c).Single().Servico)
        Dim texto = TextoPDF(bllServicos.ImprimirTabela(c, New List(Of String) From {s}, "I", False))
        Assert.Contains("Preco: 12", texto)
        bllUtilizadores.EliminarTabelas(c, s, "teste")
        Assert.Empty(bllUtilizadores.getTabelas(c))
        Assert.True(bllServicos.getServicoPesosECustosAdicionais(s, c).TabelaGeral)
    End Sub

    <Fact>
    Public Sub CopiarTabelas_AplicaPercentagemPorTipoDeZona()
        Dim s = ServicoComPrecos(Chave("P", 3)), o = Chave("C"), d = Chave("C")
        Tabela(s, o, 8, 12, 10)
        bllServicos.CopiarTabelas(o, d, New List(Of String) From {s}, True, 10, 50, False, True, True, False, False)
        Dim t = bllServicos.getServicoPesosECustosAdicionais(s, d)
        Assert.Equal({8.8D, 13.2D}, t.Precos.Select(Function(p) p.Preco))
        Assert.Empty(t.PrecosKG)
        Assert.Equal(0D, t.Desconto)
    End Sub

End Class
