''' <summary>
''' Reads the rows of contas_cttexpresso sorted by conta and the rows of centros_cttexpresso sorted
''' by centro; GetInstance builds a new object on every call.
''' </summary>
Public Class CTTExpresso
    Inherits dalBase

    Public Shared Function GetInstance() As CTTExpresso
        Return New CTTExpresso()
    End Function

    Public Function Lista() As List(Of ContaCTTExpresso)
        Return LerLista(Of ContaCTTExpresso)("SELECT * FROM contas_cttexpresso ORDER BY conta")
    End Function

    Public Function ListaCentros() As List(Of CentroCTTExpresso)
        ' Each centre row is used twice: the centro column becomes the key, and the whole row is
        ' mapped into a clsMorada.
        Return Tabela("SELECT * FROM centros_cttexpresso ORDER BY centro").Rows.Cast(Of DataRow).Select(
            Function(r) New CentroCTTExpresso With {.Centro = CStr(r("centro")), .Morada = Mapear(Of clsMorada)(r)}).ToList()
    End Function
End Class
