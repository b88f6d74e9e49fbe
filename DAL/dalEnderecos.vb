''' <summary>
''' Addresses belonging to a client, held in the cliente column and identified by a uuid
''' id_endereco. Inserir writes the new id back onto the object. Inserir_Lista stamps each address
''' with the given user and runs Inserir for the whole list in one EmTransacao. Lookups and deletes
''' work either by id alone or scoped to the owning client.
''' </summary>
Public Class dalEnderecos
    Inherits dalBase

    Public Shared Function GetInstance() As dalEnderecos
        Return New dalEnderecos()
    End Function

    Public Sub Inserir(ByVal umEndereco As clsEnderecos)
        ' The id is taken from the "id_endereco" entry of what InserirEntidade returns, so callers
        ' see it on the object after the call.
        umEndereco.ID_Endereco = InserirEntidade("enderecos", umEndereco)("id_endereco")
    End Sub

    Public Sub Inserir_Lista(ByRef lista As List(Of clsEnderecos), ByVal Username As String)
        Dim enderecos = lista
        EmTransacao(Sub()
                        For Each e In enderecos
                            ' Cliente is overwritten on each address, so whatever the list carried
                            ' is replaced by Username.
                            e.Cliente = Username
                            Inserir(e)
                        Next
                    End Sub)
    End Sub

    Public Sub Alterar(ByVal umEndereco As clsEnderecos)
        AlterarEntidade("enderecos", umEndereco, "id_endereco")
    End Sub

    Public Sub Eliminar(ByVal ID_Endereco As String)
        ' The id arrives as text and is cast to uuid in SQL, so text that is not a uuid fails in
        ' the database rather than here.
        Executar("DELETE FROM enderecos WHERE id_endereco = @p0::uuid", ID_Endereco)
    End Sub

    Public Sub Eliminar(ByVal ID_Endereco As String, ByVal Cliente As String)
        ' Matches only when the address also belongs to Cliente; otherwise nothing is deleted.
        Executar("DELETE FROM enderecos WHERE id_endereco = @p0::uuid AND cliente = @p1", ID_Endereco, Cliente)
    End Sub

    Public Sub Eliminar_Todos(ByVal Username As String)
        Executar("DELETE FROM enderecos WHERE cliente = @p0", Username)
    End Sub

    Public Function Lista(ByVal Cliente As String) As List(Of clsEnderecos)
        Return LerLista(Of clsEnderecos)("SELECT * FROM enderecos WHERE cliente = @p0 ORDER BY nome, codigo", Cliente)
    End Function

    Public Function Ficha(ByVal ID_Endereco As String) As clsEnderecos
        Return LerFicha(Of clsEnderecos)("SELECT * FROM enderecos WHERE id_endereco = @p0::uuid", ID_Endereco)
    End Function

    Public Function Ficha(ByVal Cliente As String, ByVal Codigo As String) As clsEnderecos
        Return LerFicha(Of clsEnderecos)("SELECT * FROM enderecos WHERE cliente = @p0 AND codigo = @p1", Cliente, Codigo)
    End Function

    Public Function Ficha(ByVal Cliente As String, ByVal IDEndereco As Guid) As clsEnderecos
        Return LerFicha(Of clsEnderecos)("SELECT * FROM enderecos WHERE cliente = @p0 AND id_endereco = @p1", Cliente, IDEndereco)
    End Function

    Public Function VerEnderecoID(ByVal Codigo As String, ByVal Utilizador As String) As String
        Return Valor("SELECT id_endereco::text FROM enderecos WHERE codigo = @p0 AND cliente = @p1", Codigo, Utilizador)
    End Function
End Class
