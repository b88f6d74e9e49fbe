Imports Classes

Public Class ReunioesTests

    <Fact>
    Public Sub Reuniao_GravaLeListaEElimina()
        ' The message for an empty meeting names both the entity and the commercial.
        Dim ex = Falha(Sub() Reunioes.Gravar(New Reuniao))
        Assert.True(ex.Contains("a entidade") AndAlso ex.Contains("o comercial"))
        Dim e = New Entidade With {.Codigo = Chave("E"), .Nome = "Reunida", .Particular = False}
        Entidades.Gravar(e)
        Dim comercial = Guid.NewGuid()
        Dim r = New Reuniao With {.Entidade = e.ID, .Comercial = comercial, .Data = Today.AddHours(10), .Tipo = Reunioes.TiposReuniao().First(), .Metodo = Reunioes.MetodosReuniao().First()}
        Reunioes.Gravar(r)
        r.Notas = "Proposta"
        ' The second Gravar is called with the ID filled by the first, and the new notes are read
        ' back.
        Reunioes.Gravar(r)
        Assert.Equal("Proposta", Reunioes.Ficha(r.ID.Value).Notas)
        ' Ficha also accepts an entity code and returns that entity's name.
        Assert.Equal("Reunida", Reunioes.Ficha(e.Codigo).Nome)
        Assert.Contains(Reunioes.Lista(Nothing), Function(x) x.ID = e.ID)
        ' The commercial has one meeting on today's date.
        Assert.Equal(1, Reunioes.getComercialDiasReuniao(comercial).Single(Function(d) d.Dia = Today).Reunioes)
        Assert.Equal(r.ID, Reunioes.getComercialDiaReunioes(comercial, Today).Single().ID)
        ' ListaExtra counts one meeting for the entity.
        Assert.Equal(1, Entidades.ListaExtra(Nothing).Single(Function(x) x.ID = e.ID.Value).Reunioes)
        Reunioes.Eliminar(r.ID.Value)
        ' Once the meeting is deleted, Ficha returns Nothing.
        Assert.Null(Reunioes.Ficha(r.ID.Value))
    End Sub

End Class
