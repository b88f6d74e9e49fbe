''' <summary>
''' Lists the rows of the feriados table ordered by data; GetInstance builds a new object on every
''' call.
''' </summary>
Public Class Feriados
    Inherits dalBase

    Public Shared Function GetInstance() As Feriados
        Return New Feriados()
    End Function

    Public Function Lista() As List(Of Feriado)
        Return LerLista(Of Feriado)("SELECT * FROM feriados ORDER BY data")
    End Function
End Class
