Public Class dalSeries
    Inherits dalTabelaA1(Of clsSeries)

    Public Sub New()
        MyBase.New("series", "Serie")
    End Sub

    Public Shared Function GetInstance() As dalSeries
        Return New dalSeries()
    End Function
End Class
