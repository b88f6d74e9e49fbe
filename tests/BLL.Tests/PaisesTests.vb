Imports Classes

Public Class PaisesTests

    <Fact>
    Public Sub Paises_CRUD_ListaUE()
        Dim p = Chave("P", 4)
        Ciclo(GetType(bllPaises), New clsPaises With {.Pais = p, .Nome = "País " & p, .UE = True},
            Sub(x)
                ' The object handed to Ciclo has UE = True, so ListaUE is expected to list p here;
                ' UE is then set to False on x before the lambda returns.
                Assert.Contains(bllPaises.ListaUE(), Function(y) y.Pais = p)
                x.UE = False
            End Sub, p)
    End Sub

    <Fact>
    Public Sub Estados_ComESemPais()
        Dim us = bllPaises.Estados("US")
        Assert.Contains(us, Function(e) e.Estado = "CA" AndAlso e.Nome = "California")
        Assert.All(us, Sub(e) Assert.Equal("US", e.Pais))
        Assert.Contains(bllPaises.Estados(), Function(e) e.Pais = "CA" AndAlso e.Estado = "ON")
    End Sub

    <Fact>
    Public Sub Servicos_DisponiveisServico()
        Dim s = Chave("S")
        Dim p = Chave("P", 4)
        ' The country is inserted without setting UE, so it is expected to be absent from ListaUE
        ' just below.
        bllPaises.Inserir(New clsPaises With {.Pais = p, .Nome = "País " & p})
        bllServicos.Inserir(New clsServicos With {.Servico = s, .Descricao = "Serviço " & s})
        Assert.DoesNotContain(bllPaises.ListaUE(), Function(x) x.Pais = p)
        ' No ServicoZona links p to s yet, so DisponiveisServico(s, "I") still offers p.
        Assert.Contains(bllPaises.DisponiveisServico(s, "I"), Function(x) x.Pais = p)
        Dim z As New ServicoZona With {.Servico = s, .Zona = "Z1", .Tipo = "I", .Paises = New List(Of clsPaises) From {New clsPaises With {.Pais = p}}}
        bllServicos.GravarServicoZona(z)
        ' Availability is checked per Tipo: p is no longer offered for type I, but is still
        ' offered for type N.
        Assert.DoesNotContain(bllPaises.DisponiveisServico(s, "I"), Function(x) x.Pais = p)
        Assert.Contains(bllPaises.DisponiveisServico(s, "N"), Function(x) x.Pais = p)
        ' Servicos(p) returns a table whose first row carries the description of s, the service
        ' the zone linked to p.
        Assert.Equal("Serviço " & s, bllPaises.Servicos(p).Rows(0)("descricao"))
        ' Cleanup runs in reverse order of creation: the zone first, then the service and the
        ' country it refers to.
        bllServicos.deleteServicoZona(z.ServicoZona)
        bllServicos.Eliminar(s)
        bllPaises.Eliminar(p)
    End Sub

End Class
