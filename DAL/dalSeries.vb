''' <summary>
''' Rows of series keyed by Serie, handled through dalTabelaChave with no extra queries.
''' </summary>
Public Class dalSeries
    Inherits dalTabelaChave(Of clsSeries)

    Public Sub New()
        MyBase.New("series", "Serie")
    End Sub

    Public Shared Function GetInstance() As dalSeries
        Return New dalSeries()
    End Function
End Class
