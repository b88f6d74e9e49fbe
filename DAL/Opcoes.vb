''' <summary>
''' Lists every row of the opcoes table as Opcao objects, ordered by the opcao column.
''' </summary>
Public Class Opcoes
    Inherits dalBase

    Public Shared Function GetInstance() As Opcoes
        Return New Opcoes()
    End Function

    Public Function Lista() As List(Of Opcao)
        Return LerLista(Of Opcao)("SELECT * FROM opcoes ORDER BY opcao")
    End Function
End Class
