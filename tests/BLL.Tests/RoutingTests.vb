Imports Classes

Public Class RoutingTests

    <Fact>
    Public Sub Routing_GuardaEListaAtualizacoes()
        Dim antes = Now.AddSeconds(-5), cp = Chave("CP")
        For Each rota In {"R1", "R2"}
            Routing.Inserir(Ls(New TransportaRouting With {.CodigoPostal = cp, .Rota = rota}))
        Next
        Assert.Equal("R2", Routing.ListaAtualizacaoRouting(antes).Single(Function(r) r.CodigoPostal = cp).Rota)
        Assert.DoesNotContain(Routing.ListaAtualizacaoRouting(Now.AddMinutes(5)), Function(r) r.CodigoPostal = cp)
        Dim t As New TransportaObjectTracking With {.CartaPorte = cp, .Estado = "ENT"}
        Routing.Inserir(Ls(t))
        Assert.True(t.ID > 0)
    End Sub

End Class
