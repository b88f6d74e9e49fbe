''' <summary>
''' Lists the rows of the comerciais table ordered by nome; GetInstance builds a new object on every
''' call.
''' </summary>
Public Class Comerciais
    Inherits dalBase

    Public Shared Function GetInstance() As Comerciais
        Return New Comerciais()
    End Function

    Public Function Lista() As List(Of Comercial)
        Return LerLista(Of Comercial)("SELECT * FROM comerciais ORDER BY nome")
    End Function
End Class
