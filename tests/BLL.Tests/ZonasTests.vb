Imports Classes

Public Class ZonasTests

    <Fact>
    Public Sub Zonas_CRUD_Pesquisa_Tipos()
        Dim z = Chave("Z")
        Assert.Contains(bllZonas.getTiposZona(), Function(t) t.Tipo = "N")
        ' The lambda checks the stored description and switches Tipo to I, and z is passed on as
        ' the key.
        Ciclo(GetType(bllZonas), New clsZonas With {.Zona = z, .Descricao = "Zona " & z, .Tipo = "N"},
            Sub(x)
                Assert.Equal("Zona " & z, bllZonas.Pesquisa(z).Descricao)
                x.Tipo = "I"
            End Sub, z)
    End Sub

    <Fact>
    Public Sub ZonasPaises_CRUD()
        Dim s = Chave("S")
        Ciclo(GetType(bllZonas_Paises), New clsZonas_Paises With {.Servico = s, .Pais = "PT", .Zona = "Z1"}, Sub(x) x.Zona = "Z2", s, "PT", "")
    End Sub

    <Fact>
    Public Sub ZonasPrecos_CRUD()
        Dim s = Chave("S")
        ' The price key includes package CX and weight 2.5.
        Ciclo(GetType(bllZonas_Precos), New clsZonas_Precos With {.Servico = s, .Zona = "Z1", .Pacote = "CX", .Peso = 2.5D, .Preco = 4.2D},
            Sub(x) x.Preco = 5.75D, s, "Z1", "", "CX", 2.5D)
    End Sub

    <Fact>
    Public Sub ZonaPrecoKG_CRUD()
        Dim s = Chave("S")
        Ciclo(GetType(bllZona_Preco_KG), New clsZona_Preco_KG With {.Servico = s, .Zona = "Z1", .Pacote = "CX", .Preco = 0.8D}, Sub(x) x.Preco = 0.95D, s, "Z1", "", "CX")
    End Sub

    <Fact>
    Public Sub ZonaClientes_FichaEEliminarAgemNoUltimo()
        Dim z As New clsZona_Clientes With {.Servico = "S", .Zona = "Z1", .Cliente = Chave("C")}
        bllZona_Clientes.Inserir(z)
        ' Ficha with no argument is expected to return the row just inserted.
        Dim f = bllZona_Clientes.Ficha()
        Assert.Equal(z.ID, f.ID)
        Assert.Equal(z.Cliente, f.Cliente)
        z.Zona = "Z2"
        bllZona_Clientes.Alterar(z)
        Assert.Contains(bllZona_Clientes.Lista(), Function(x) x.ID = z.ID AndAlso x.Zona = "Z2")
        ' Eliminar with no argument removes that same last row, z.
        bllZona_Clientes.Eliminar()
        Assert.DoesNotContain(bllZona_Clientes.Lista(), Function(x) x.ID = z.ID)
    End Sub

End Class
