''' <summary>
''' Reads accounts from contas_talnonix, either one by its account key or all of them ordered by
''' that key.
''' </summary>
Public Class TalnoNix
    Inherits dalBase

    Public Shared Function GetInstance() As TalnoNix
        Return New TalnoNix()
    End Function

    Public Function Ficha(ByVal Conta As String) As ContaTalnoNix
        Return LerFicha(Of ContaTalnoNix)("SELECT * FROM contas_talnonix WHERE conta = @p0", Conta)
    End Function

    Public Function Lista() As List(Of ContaTalnoNix)
        Return LerLista(Of ContaTalnoNix)("SELECT * FROM contas_talnonix ORDER BY conta")
    End Function
End Class
