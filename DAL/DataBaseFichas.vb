''' <summary>
''' Reads database_fichas rows, either all of them ordered by filial or the one for a given filial;
''' GetInstance builds a new object on every call.
''' </summary>
Public Class DataBaseFichas
    Inherits dalBase

    Public Shared Function GetInstance() As DataBaseFichas
        Return New DataBaseFichas()
    End Function

    Public Function Lista() As List(Of DataBaseFicha)
        Return LerLista(Of DataBaseFicha)("SELECT * FROM database_fichas ORDER BY filial")
    End Function

    Public Function Ficha(ByVal Filial As String) As DataBaseFicha
        ' Looks the record up by its filial key.
        Return LerFicha(Of DataBaseFicha)("SELECT * FROM database_fichas WHERE filial = @p0", Filial)
    End Function
End Class
