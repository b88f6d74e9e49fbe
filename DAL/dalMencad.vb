''' <summary>
''' Reads and writes the mencad table through dalTabelaChave, keyed by Pais and Codigo_Postal.
''' </summary>
Public Class dalMencad
    Inherits dalTabelaChave(Of clsMencad)

    Public Sub New()
        MyBase.New("mencad", "Pais", "Codigo_Postal")
    End Sub

    Public Shared Function GetInstance() As dalMencad
        Return New dalMencad()
    End Function
End Class
