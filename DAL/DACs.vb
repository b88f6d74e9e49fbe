''' <summary>
''' Reads every talnonix_dacs row ordered by data, and deletes a chosen set of them by id in one
''' statement.
''' </summary>
Public Class DACs
    Inherits dalBase

    Public Shared Function GetInstance() As DACs
        Return New DACs()
    End Function

    Public Function getDACs() As List(Of TalnoNixDAC)
        Return LerLista(Of TalnoNixDAC)("SELECT * FROM talnonix_dacs ORDER BY data")
    End Function

    Public Sub deleteDACs(ByVal IDs As List(Of Guid))
        ' The whole id list goes as one array parameter that = ANY tests each row against, so an
        ' empty list deletes nothing.
        Executar("DELETE FROM talnonix_dacs WHERE id = ANY(@p0)", IDs.ToArray())
    End Sub

End Class
