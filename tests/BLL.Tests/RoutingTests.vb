Imports Classes

''' <summary>
''' Each test writes rows whose keys come from Chave, so its assertions can find its own rows among
''' whatever else the shared tables hold.
''' </summary>
Public Class RoutingTests

    <Fact>
    Public Sub Routing_GuardaEListaAtualizacoes()
        ' The cutoff is five seconds in the past, so the rows inserted just below count as updated
        ' after it.
        Dim antes = Now.AddSeconds(-5), cp = Chave("CP")
        For Each rota In {"R1", "R2"}
            ' The same postal code is inserted twice. The assertion below expects a single row
            ' carrying R2, so a second insert for a code replaces its route rather than adding a
            ' row.
            Routing.Inserir(Ls(New TransportaRouting With {.CodigoPostal = cp, .Rota = rota}))
        Next
        Assert.Equal("R2", Routing.ListaAtualizacaoRouting(antes).Single(Function(r) r.CodigoPostal = cp).Rota)
        ' A cutoff five minutes ahead must leave out the row just written, because the update list
        ' only returns rows changed at or after the given moment.
        Assert.DoesNotContain(Routing.ListaAtualizacaoRouting(Now.AddMinutes(5)), Function(r) r.CodigoPostal = cp)
        Dim t As New TransportaObjectTracking With {.CartaPorte = cp, .Estado = "ENT"}
        Routing.Inserir(Ls(t))
        ' An Inserir overload also takes tracking objects, and the test expects the generated ID
        ' to be written back onto the passed object.
        Assert.True(t.ID > 0)
    End Sub

    <Fact>
    Public Sub ListasDeParceiros_LeemEEliminamAsLinhasDaBase()
        Dim k = Chave("K")
        ' Rows are seeded straight into the partner tables. The agency k is dated one day ahead,
        ' and k || 'V' is dated two days back, which places it before the agency cutoff used
        ' further down.
        Sql("INSERT INTO talnonix_pods (cartaporte, recetor) VALUES (@p0, 'Ana'); INSERT INTO talnonix_dacs (cartaporte) VALUES (@p0); " &
            "INSERT INTO envialia_agencias VALUES (@p0, 'Agência', now() + interval '1 day'), (@p0 || 'V', 'Velha', now() - interval '2 day'); " &
            "INSERT INTO envialia_codigos_postais_agencias VALUES (@p0, @p0, now() + interval '1 day')", k)
        Dim pod = Routing.getPODs().Single(Function(x) x.CartaPorte = k)
        Assert.Equal("Ana", pod.Recetor)
        Routing.deletePods(Ls(pod.ID))
        Assert.DoesNotContain(Routing.getPODs(), Function(x) x.CartaPorte = k)
        ' DACs are read and deleted by ID through a separate class, in the same way as PODs.
        DACs.deleteDACs(Ls(DACs.getDACs().Single(Function(x) x.CartaPorte = k).ID))
        Assert.DoesNotContain(DACs.getDACs(), Function(x) x.CartaPorte = k)
        ' With yesterday as cutoff, only the agency dated tomorrow is returned: the 'V' row, at
        ' now() minus 2 days, falls before the cutoff.
        Assert.Equal({k}, Routing.ListaAtualizacaoEnvialiaAgencias(Today.AddDays(-1)).Select(Function(x) x.Agencia).Where(Function(a) a.StartsWith(k)))
        ' The seeded row's date of now() plus 1 day is later than midnight tomorrow, so the cutoff
        ' Today.AddDays(1) still includes it.
        Assert.Equal(k, Routing.ListaAtualizacaoEnvialiaCodigosPostaisAgencias(Today.AddDays(1)).Single(Function(x) x.CodigoPostal = k).Agencia)
    End Sub

End Class
