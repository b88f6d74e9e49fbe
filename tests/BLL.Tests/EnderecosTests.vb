Imports Classes
Imports En = BLL.bllEnderecos

Public Class EnderecosTests

    ''' <summary>
    ''' This builds a complete US address, where a state is required.
    ''' </summary>
    Private Shared Function Novo(cliente As String, codigo As String) As clsEnderecos
        Return New clsEnderecos With {.Cliente = cliente, .Codigo = codigo, .Nome = "Ana", .Morada1 = "Rua C", .CodigoPostal = "10001", .Cidade = "NY", .Pais = "US", .USA_Estado = "NY", .Telefone = "1"}
    End Function

    <Fact>
    Public Sub Enderecos_InserirLerAlterarListaEliminar()
        Dim u = Chave("U")
        En.Inserir(Novo(u, "A"))
        Dim lista = New List(Of clsEnderecos) From {Novo(Nothing, "B"), Novo(Nothing, "C")}
        En.Inserir_Lista(lista, u)
        ' VerEnderecoID returns the ID as text, hence the ToString comparison.
        Dim id = En.VerEnderecoID("A", u)
        Dim e = En.Ficha(u, "A")
        Assert.Equal(id, e.ID_Endereco.ToString())
        e.Cidade = "Boston"
        En.Alterar(e)
        Assert.Equal("Boston", En.Ficha(u, e.ID_Endereco.Value).Cidade)
        ' Reading by ID under another client returns Nothing.
        Assert.Null(En.Ficha("outro", e.ID_Endereco.Value))
        Assert.Equal({"A", "B", "C"}, En.Lista(u).Select(Function(x) x.Codigo))
        ' With the wrong client, Eliminar leaves the row in place.
        En.Eliminar(id, "outro")
        Assert.NotNull(En.Ficha(id))
        En.Eliminar(id, u)
        ' The one-argument Eliminar deletes by ID alone, whatever the client.
        En.Eliminar(lista(0).ID_Endereco.ToString())
        Assert.Equal({"C"}, En.Lista(u).Select(Function(x) x.Codigo))
        En.Eliminar_Todos(u)
        Assert.Empty(En.Lista(u))
    End Sub

    <Fact>
    Public Sub Validar_JuntaAsMensagens_EEliminarRecusaChavesVazias()
        ' Validar gathers every missing field into one exception; the lowercase "ca" still
        ' requires a state.
        Dim ex = Falha(Sub() En.Inserir(New clsEnderecos With {.Pais = "ca"}))
        ' The trailing NewLine separates the plain "o nome" message from the longer "o nome do"
        ' one.
        For Each m In {"o nome do", "o nome" & Environment.NewLine, "a primeira", "o código", "a localidade", "o telefone", "o estado"}
            Assert.Contains("Tem de especificar " & m, ex)
        Next
        Dim e = Novo(Chave("U"), "X")
        e.USA_Estado = ""
        ' With only the state missing, the message is that single line.
        Assert.Equal("Tem de especificar o estado" & Environment.NewLine, Falha(Sub() En.Inserir(e)))
        ' Empty or Nothing keys are rejected; the shared "Tem de especificar o " prefix is removed
        ' before comparing.
        Assert.Equal({"ID do endereço.", "ID do endereço.", "cliente.", "utilizador."}, {Falha(Sub() En.Eliminar("")), Falha(Sub() En.Eliminar(Nothing, "u")),
                     Falha(Sub() En.Eliminar("x", "")), Falha(Sub() En.Eliminar_Todos(Nothing))}.Select(Function(m) m.Replace("Tem de especificar o ", "")))
    End Sub

End Class
