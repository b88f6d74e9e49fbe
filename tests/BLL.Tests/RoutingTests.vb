Imports Classes

Public Class RoutingTests

    <Fact>
    Public Sub Routing_GuardaEListaAtualizacoes()
        Dim antes = Now.AddSeconds(-5)
        Dim cp = Chave("CP")
        Routing.Inserir(New List(Of TransportaRouting) From {New TransportaRouting With {.CodigoPostal = cp, .Rota = "R1", .Agencia = "A1"}})
        Routing.Inserir(New List(Of TransportaRouting) From {New TransportaRouting With {.CodigoPostal = cp, .Rota = "R2", .Agencia = "A1"}})
        Assert.Equal("R2", Routing.ListaAtualizacaoRouting(antes).Single(Function(r) r.CodigoPostal = cp).Rota)
        Assert.DoesNotContain(Routing.ListaAtualizacaoRouting(Now.AddMinutes(5)), Function(r) r.CodigoPostal = cp)
        Dim t As New TransportaObjectTracking With {.CartaPorte = cp, .Estado = "ENT"}
        Routing.Inserir(New List(Of TransportaObjectTracking) From {t})
        Assert.True(t.ID > 0)
    End Sub

End Class
