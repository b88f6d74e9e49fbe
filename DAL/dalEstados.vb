''' <summary>
''' States keyed by Estado, with extra lists filtered by the pda flag, the interno flag or an
''' incidence type, each sorted by estado.
''' </summary>
Public Class dalEstados
    Inherits dalTabelaChave(Of clsEstados)

    Public Sub New()
        MyBase.New("estados", "Estado")
    End Sub

    Public Shared Function GetInstance() As dalEstados
        Return New dalEstados()
    End Function

    Public Function ListaPDAs() As List(Of clsEstados)
        Return LerLista(Of clsEstados)("SELECT * FROM estados WHERE pda ORDER BY estado")
    End Function

    Public Function ListaIncidencias(ByVal Tipo As TiposIncidencia) As List(Of Incidencia)
        ' Only estado and descricao are selected, for rows whose tipoincidencia equals Tipo.
        Return LerLista(Of Incidencia)("SELECT estado, descricao FROM estados WHERE tipoincidencia = @p0 ORDER BY estado", Tipo)
    End Function

    Public Function ListaEstadosInternos() As List(Of clsEstados)
        Return LerLista(Of clsEstados)("SELECT * FROM estados WHERE interno ORDER BY estado")
    End Function
End Class
