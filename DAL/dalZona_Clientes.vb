''' <summary>Ficha and Eliminar take no key: they act on the last zone client recorded.</summary>
Public Class dalZona_Clientes
    Inherits dalTabelaChave(Of clsZona_Clientes)

    Public Sub New()
        MyBase.New("zona_clientes", "ID")
    End Sub

    Public Shared Function GetInstance() As dalZona_Clientes
        Return New dalZona_Clientes()
    End Function

    Public Overloads Sub Eliminar()
        Executar("DELETE FROM zona_clientes WHERE id = (SELECT max(id) FROM zona_clientes)")
    End Sub

    Public Overloads Function Ficha() As clsZona_Clientes
        Return LerFicha(Of clsZona_Clientes)("SELECT * FROM zona_clientes ORDER BY id DESC LIMIT 1")
    End Function
End Class
