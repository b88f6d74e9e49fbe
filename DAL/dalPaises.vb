''' <summary>
''' Countries keyed by Pais, plus queries that link them to services through zonas_paises, where
''' each row ties a service's zone to a country. The Estados overloads read paises_estados for one
''' country or for all of them.
''' </summary>
Public Class dalPaises
    Inherits dalTabelaChave(Of clsPaises)

    Public Sub New()
        MyBase.New("paises", "Pais")
    End Sub

    Public Shared Function GetInstance() As dalPaises
        Return New dalPaises()
    End Function

    Public Function ListaUE() As List(Of clsPaises)
        Return LerLista(Of clsPaises)("SELECT * FROM paises WHERE ue ORDER BY pais")
    End Function

    Public Function Servicos(ByVal Pais As String) As DataTable
        ' A service is listed once when it has at least one zonas_paises row for the country,
        ' whatever the zone or client.
        Return Tabela("SELECT s.servico, s.descricao FROM servicos s WHERE EXISTS (SELECT 1 FROM zonas_paises z WHERE z.servico = s.servico AND z.pais = @p0) ORDER BY s.servico", Pais)
    End Function

    Public Function DisponiveisServico(ByVal Servico As String, ByVal Tipo As String) As List(Of clsPaises)
        ' Lists the countries that have no zone yet of the given tipo for the service, joining
        ' zonas_paises to servico_zonas to read each zone's type.
        Return LerLista(Of clsPaises)("SELECT * FROM paises p WHERE NOT EXISTS (SELECT 1 FROM zonas_paises zp JOIN servico_zonas sz ON sz.servico = zp.servico AND sz.zona = zp.zona WHERE zp.servico = @p0 AND sz.tipo = @p1 AND zp.pais = p.pais) ORDER BY p.pais", Servico, Tipo)
    End Function

    Public Function Estados(ByVal Pais As String) As List(Of PaisEstado)
        Return LerLista(Of PaisEstado)("SELECT * FROM paises_estados WHERE pais = @p0 ORDER BY estado", Pais)
    End Function

    Public Function Estados() As List(Of PaisEstado)
        Return LerLista(Of PaisEstado)("SELECT * FROM paises_estados ORDER BY pais, estado")
    End Function
End Class
