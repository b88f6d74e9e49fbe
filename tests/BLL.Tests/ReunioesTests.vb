Imports Classes

Public Class ReunioesTests

    <Fact>
    Public Sub Reuniao_GravaLeListaEElimina()
        Dim ex = Falha(Sub() Reunioes.Gravar(New Reuniao))
        Assert.Contains("entidade", ex)
        Assert.Contains("comercial", ex)
        Dim e = New Entidade With {.Codigo = Chave("E"), .Nome = "Cliente reunião", .Particular = False}
        Entidades.Gravar(e)
        Dim comercial = Guid.NewGuid()
        Dim dia = Date.Today.AddHours(10)
        Dim r = New Reuniao With {.Entidade = e.ID, .Comercial = comercial, .Data = dia, .Tipo = Reunioes.TiposReuniao().First(), .Metodo = Reunioes.MetodosReuniao().First()}
        Reunioes.Gravar(r)
        r.Notas = "Proposta enviada"
        Reunioes.Gravar(r)
        Assert.Equal("Proposta enviada", Reunioes.Ficha(r.ID.Value).Notas)
        Assert.Equal(e.Nome, Reunioes.Ficha(e.Codigo).Nome)
        Assert.Equal(1, Reunioes.getComercialDiasReuniao(comercial).Single(Function(d) d.Dia = Date.Today).Reunioes)
        Assert.Equal(r.ID, Reunioes.getComercialDiaReunioes(comercial, Date.Today).Single().ID)
        Assert.Equal(1, Entidades.ListaExtra(Nothing).Single(Function(x) x.ID = e.ID.Value).Reunioes)
        Reunioes.Eliminar(r.ID.Value)
        Assert.Null(Reunioes.Ficha(r.ID.Value))
        Assert.Empty(Reunioes.getComercialDiaReunioes(comercial, Date.Today))
    End Sub

End Class
