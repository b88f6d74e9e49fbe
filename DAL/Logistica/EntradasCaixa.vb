Imports Classes.Logistica

Namespace Logistica
''' <summary>
''' Reads packing lists and their boxes for box entry, and reopens a packing list.
''' </summary>
Public Class EntradasCaixa
    Inherits dalBase

    Public Shared Function GetInstance() As EntradasCaixa
        Return New EntradasCaixa()
    End Function

    Public Function getClientePackingListsEntradaCaixas(ByVal Cliente As String) As List(Of PackingListCaixa)
        ' The correlated subquery adds ncaixas, the number of caixas rows in each list, which is 0
        ' for a list without boxes; the newest lists come first.
        Return LerLista(Of PackingListCaixa)("SELECT p.*, (SELECT count(*) FROM caixas c WHERE c.packinglist = p.packinglist) AS ncaixas " &
                                             "FROM packinglists p WHERE p.cliente = @p0 ORDER BY p.data DESC", Cliente)
    End Function

    Public Function getClienteCaixasEntradaCaixas(ByVal PackingList As String) As List(Of EntradaCaixa)
        ' Boxes come in data order, with barcode breaking ties.
        Return LerLista(Of EntradaCaixa)("SELECT * FROM caixas WHERE packinglist = @p0 ORDER BY data, barcode", PackingList)
    End Function

    Public Sub AbrirPackingList(ByVal PackingList As String)
        ' Clearing datafinalizado puts the list back among the open ones that
        ' dalCaixas.getClientePackingListEntradaCaixas returns, and clearing dataenvio means that
        ' after it is finalised again it shows as unsent.
        Executar("UPDATE packinglists SET datafinalizado = NULL, dataenvio = NULL WHERE packinglist = @p0", PackingList)
    End Sub
End Class
End Namespace
