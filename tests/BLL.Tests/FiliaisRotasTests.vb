Imports Classes

Public Class FiliaisRotasTests

    <Fact>
    Public Sub Filial_ComMoradaECentro_GravaLeAlteraElimina()
        Dim k = Chave("F")
        ' A branch holds two nested addresses, Morada and Centro.
        Filiais.Inserir(New Filial With {.Filial = k, .Nome = "Porto", .Morada = New clsMorada With {.Morada1 = "Rua A"}, .Centro = New clsMorada With {.Email = "c@x.pt"}})
        Dim f = Filiais.Ficha(k)
        Assert.Equal("c@x.pt", f.Centro.Email)
        f.Nome = "Gaia"
        f.Morada.Cidade = "Gaia"
        ' Alterar saves the changed nested address too, and Morada1 keeps its value.
        Filiais.Alterar(f)
        f = Filiais.Lista().Single(Function(x) x.Filial = k)
        Assert.Equal({"Gaia", "Gaia", "Rua A"}, {f.Nome, f.Morada.Cidade, f.Morada.Morada1})
        Filiais.Eliminar(k)
        Assert.Null(Filiais.Ficha(k))
        ' Deleting the branch also deletes its address row, whose ID is f.Morada.Morada.
        Assert.Null(bllMoradas.Ficha(f.Morada.Morada.Value))
    End Sub

    <Fact>
    Public Sub Rotas_GravaEListaPorTipoEFilial()
        Dim k = Chave("R"), f = Chave("F")
        ' Gravar inserts or updates by the Rota key, so the third call replaces "Norte" with
        ' "Sul".
        Rotas.Gravar(New Rota With {.Rota = k, .Descricao = "Norte", .Tipo = RotaTipos.Recolha, .Filial = f})
        Rotas.Gravar(New Rota With {.Rota = k & "E", .Tipo = RotaTipos.Entrega, .Filial = f})
        Rotas.Gravar(New Rota With {.Rota = k, .Descricao = "Sul", .Tipo = RotaTipos.Recolha, .Filial = f})
        Assert.Equal("Sul", Rotas.Ficha(k).Descricao)
        ' Filtering by type and filial returns only the pickup route, not the delivery route of
        ' the same branch.
        Assert.Equal({k}, Rotas.Lista(RotaTipos.Recolha, f).Select(Function(r) r.Rota))
        Dim ent = Rotas.Lista(RotaTipos.Entrega).Select(Function(r) r.Rota)
        Assert.Contains(k & "E", ent)
        Assert.DoesNotContain(k, ent)
        Rotas.Eliminar(k)
        Assert.DoesNotContain(k, Rotas.Lista().Select(Function(r) r.Rota))
    End Sub

End Class
