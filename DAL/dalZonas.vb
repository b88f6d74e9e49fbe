''' <summary>
''' Binds the keyed-table base to zonas, keyed on Zona. Pesquisa reads one zone by its key as a code
''' and description pair, and getTiposZona lists tipos_zona ordered by tipo.
''' </summary>
Public Class dalZonas
    Inherits dalTabelaChave(Of clsZonas)

    Public Sub New()
        MyBase.New("zonas", "Zona")
    End Sub

    Public Shared Function GetInstance() As dalZonas
        Return New dalZonas()
    End Function

    Public Function Pesquisa(ByVal Zona As String) As clsSimples
        Return LerFicha(Of clsSimples)("SELECT zona AS codigo, descricao FROM zonas WHERE zona = @p0", Zona)
    End Function

    Public Function getTiposZona() As List(Of TipoZona)
        Return LerLista(Of TipoZona)("SELECT * FROM tipos_zona ORDER BY tipo")
    End Function
End Class
