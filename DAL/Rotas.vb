''' <summary>
''' Reads and writes routes keyed by their route code. Gravar updates by the rota column and inserts
''' only when no row was changed, and the Lista overloads narrow the list by type and branch.
''' </summary>
Public Class Rotas
    Inherits dalBase

    Public Shared Function GetInstance() As Rotas
        Return New Rotas()
    End Function

    Public Sub Gravar(ByVal umaRota As Rota)
        ' A zero row count from the update means the route is new, so it is inserted.
        If AlterarEntidade("rotas", umaRota, "rota") = 0 Then InserirEntidade("rotas", umaRota)
    End Sub

    Public Sub Eliminar(ByVal Rota As String)
        Executar("DELETE FROM rotas WHERE rota = @p0", Rota)
    End Sub

    Public Function Ficha(ByVal Rota As String) As Rota
        Return LerFicha(Of Rota)("SELECT * FROM rotas WHERE rota = @p0", Rota)
    End Function

    Public Function Lista() As List(Of Rota)
        Return LerLista(Of Rota)("SELECT * FROM rotas ORDER BY rota")
    End Function

    Public Function Lista(ByVal Tipo As RotaTipos) As List(Of Rota)
        Return LerLista(Of Rota)("SELECT * FROM rotas WHERE tipo = @p0 ORDER BY rota", Tipo)
    End Function

    Public Function Lista(ByVal Tipo As RotaTipos, ByVal Filial As String) As List(Of Rota)
        Return LerLista(Of Rota)("SELECT * FROM rotas WHERE tipo = @p0 AND filial = @p1 ORDER BY rota", Tipo, Filial)
    End Function
End Class
