Imports Classes
Imports CP = BLL.bllCodigos_Postais

Public Class CodigosPostaisTests

    <Fact>
    Public Sub CodigosPostais_Crud_VerELocalidades()
        ' A unique code keeps these rows apart from other tests that share the database.
        Dim k = Chave("CP")
        ' Every row shares país PT and code k, so the locality tells the rows apart and is the
        ' third key part that Ficha and Eliminar take.
        Dim c = Function(l As String, d As String) New clsCodigos_Postais With {.Pais = "PT", .Codigo_Postal = k, .Localidade = l, .Distrito = d}
        CP.Inserir(c("Braga", Nothing))
        CP.Inserir(c("Amares", Nothing))
        ' Alterar finds the "Amares" row by país, code and locality and sets its Distrito to
        ' "Braga".
        CP.Alterar(c("Amares", "Braga"))
        Assert.Equal("Braga", CP.Ficha("PT", k, "Amares").Distrito)
        ' Localities come back in alphabetical order, so Amares is listed before Braga even though
        ' Braga was inserted first.
        Assert.Equal({"Amares", "Braga"}, CP.ListaLocalidade("PT", k).Select(Function(l) l.Localidade))
        Assert.Equal(2, CP.Ver_Codigos_Postais("PT", k).Rows.Count)
        CP.Eliminar("PT", k, "Braga")
        Assert.Equal({"Amares"}, CP.Lista().Where(Function(x) x.Codigo_Postal = k).Select(Function(x) x.Localidade))
    End Sub

    <Fact>
    Public Sub Internos_ListasPorRotaSedeEAtivo_ECacheRecarregaDepoisDeGravar()
        Dim k = Chave("I")
        ' This filters to this test's code k, so rows seeded or left by other tests are ignored.
        Dim locais = Function(l As List(Of CodigoPostalInterno)) l.Where(Function(c) c.CodigoPostal = k).Select(Function(c) c.Localidade)
        Dim novo = Function(l As String, f As String, r As String, a As Boolean?) New CodigoPostalInterno With {.CodigoPostal = k, .Localidade = l, .Filial = f, .Rota = r, .Ativo = a}
        CP.ListaInternosCach()
        Dim rotaES = CP.ListaInternosCachRotaES()
        ' Porto has no route, Vigo is on the ES route with filial "sede", and Faro has Ativo
        ' False.
        CP.GravarInternos({novo("Porto", "PRT", Nothing, Nothing), novo("Vigo", "sede", "ES", Nothing), novo("Faro", "FAR", Nothing, False)}.ToList())
        Assert.Equal({"Porto", "Vigo"}, locais(CP.ListaInternosCach()))
        ' The ES-route cache is the same instance and does not yet hold Vigo, so GravarInternos
        ' does not reload it.
        Assert.Same(rotaES, CP.ListaInternosCachRotaES())
        Assert.Empty(locais(rotaES))
        Assert.Equal({"Porto"}, locais(CP.ListaInternosSemRotaES()))
        Assert.Equal({"Porto", "Vigo"}, locais(CP.ListaInternosCach()))
        Assert.Equal({"Vigo"}, locais(CP.ListaInternosGeralSede()))
        ' ListaInternosTodos also returns the inactive Faro row.
        Assert.Equal({"Faro", "Porto", "Vigo"}, locais(CP.ListaInternosTodos()))
        ' Saving Porto again with the same code and locality updates its row to inactive instead
        ' of adding a second row.
        CP.GravarInternos({novo("Porto", "PRT", Nothing, False)}.ToList())
        Assert.Empty(locais(CP.ListaInternosSemRotaESCach()))
        Assert.Equal({"Vigo"}, locais(CP.ListaInternosCach()))
        Dim ativos = CP.ListaInternos()
        Assert.Equal({"Vigo"}, locais(ativos))
        ' ListaInternos refills the cache, so ListaInternosCach returns that same list.
        Assert.Same(ativos, CP.ListaInternosCach())
        Assert.Same(CP.ListaInternosGeralSede(), CP.ListaInternosCachGeralSede())
    End Sub

End Class
