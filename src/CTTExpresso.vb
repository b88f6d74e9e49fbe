Imports Classes

''' <summary>
''' The CTT Expresso accounts and pickup centres, read through the data layer and kept for one hour,
''' like the TalnoNix accounts.
''' </summary>
Public Class CTTExpresso
    Inherits bllBase

    Private Shared Contas As List(Of ContaCTTExpresso) = Nothing
    Private Shared Centros As List(Of CentroCTTExpresso) = Nothing
    Private Shared UltimaAtualizacao As Date

    Private Shared Sub Carregar()
        If Contas Is Nothing OrElse Now > UltimaAtualizacao.AddHours(1) Then
            Contas = DAL.CTTExpresso.GetInstance.Lista
            Centros = DAL.CTTExpresso.GetInstance.ListaCentros
            UltimaAtualizacao = Now()
        End If
    End Sub

    Public Shared Function FichaCach(ByVal Conta As String) As ContaCTTExpresso
        Carregar()
        Return Contas.FirstOrDefault(Function(c) c.Conta = Conta)
    End Function

    Public Shared Function FichaCentroCach(ByVal Centro As String) As CentroCTTExpresso
        Carregar()
        Return Centros.FirstOrDefault(Function(c) c.Centro = Centro)
    End Function

End Class
