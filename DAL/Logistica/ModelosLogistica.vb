Namespace Logistica
''' <summary>
''' Reads the file models stored for one logistics type.
''' </summary>
Public Class ModelosLogistica
    Inherits dalBase

    Public Shared Function GetInstance() As ModelosLogistica
        Return New ModelosLogistica()
    End Function

    Public Function getModelosEntradaCaixas(ByVal Tipo As Classes.Logistica.TiposModelosLogistica) As List(Of Classes.Logistica.LogisticaModeloFicheiro)
        ' Only rows whose tipo equals the given enum value, sorted by modelo.
        Return LerLista(Of Classes.Logistica.LogisticaModeloFicheiro)("SELECT * FROM modelos_logistica WHERE tipo = @p0 ORDER BY modelo", Tipo)
    End Function
End Class
End Namespace
