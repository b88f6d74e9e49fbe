''' <summary>
''' Addresses in moradas are identified by a Guid held in Morada, which Inserir fills from the
''' inserted row. Gravar saves an address by updating it where possible and inserting it otherwise,
''' then returns the key.
''' </summary>
Public Class dalMoradas
    Inherits dalBase

    Public Shared Function GetInstance() As dalMoradas
        Return New dalMoradas()
    End Function

    Public Sub Inserir(ByVal umMorada As clsMorada)
        umMorada.Morada = InserirEntidade("moradas", umMorada)("morada")
    End Sub

    Public Sub Alterar(ByVal umMorada As clsMorada)
        AlterarEntidade("moradas", umMorada, "morada")
    End Sub

    Public Sub Eliminar(ByVal Morada As Guid)
        Executar("DELETE FROM moradas WHERE morada = @p0", Morada)
    End Sub

    Public Function Ficha(ByVal Morada As Guid) As clsMorada
        Return LerFicha(Of clsMorada)("SELECT * FROM moradas WHERE morada = @p0", Morada)
    End Function

    Public Function Lista() As List(Of clsMorada)
        Return LerLista(Of clsMorada)("SELECT * FROM moradas ORDER BY nome")
    End Function

    Public Function TiposMorada() As List(Of TipoMorada)
        Return LerLista(Of TipoMorada)("SELECT * FROM tipos_morada ORDER BY tipo")
    End Function

    Friend Function Gravar(ByVal umMorada As clsMorada) As Guid?
        If umMorada Is Nothing Then Return Nothing
        ' Inserts when the object has no key yet, or when AlterarEntidade reports 0 rows, as for a
        ' Guid not in the table. A Nothing input returns Nothing without touching the database.
        If Not umMorada.Morada.HasValue OrElse AlterarEntidade("moradas", umMorada, "morada") = 0 Then Inserir(umMorada)
        Return umMorada.Morada
    End Function
End Class
