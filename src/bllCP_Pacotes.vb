' Forwards delete, update and read calls for Carta_Porte packages to DAL.dalCP_Pacotes. Each call
' fetches the instance first.
Imports Classes

Public Class bllCP_Pacotes : Inherits bllBase

    Private Shared adp_aux As DAL.dalCP_Pacotes

    ''' <summary>
    ''' Passes Nothing as the fourth argument to the data-layer delete. Packages are keyed by
    ''' Carta_Porte, Serie and Id_Pacote.
    ''' </summary>
    Shared Sub Eliminar(ByVal Carta_Porte As Integer, Serie As String, ByVal Id_Pacote As Short)
        adp_aux = DAL.dalCP_Pacotes.GetInstance()
        adp_aux.Eliminar(Carta_Porte, Serie, Id_Pacote, Nothing)
    End Sub

    Shared Sub Alterar(ByVal umCP_Pacote As clsCP_Pacotes)
        adp_aux = DAL.dalCP_Pacotes.GetInstance()
        adp_aux.Alterar(umCP_Pacote)
    End Sub

    Shared Function Lista(ByVal Carta_Porte As Integer, ByVal Serie As String) As List(Of clsCP_Pacotes)
        adp_aux = DAL.dalCP_Pacotes.GetInstance()
        Return adp_aux.Lista(Carta_Porte, Serie)
    End Function

    Shared Function Ficha(ByVal Carta_Porte As Integer, Serie As String, ByVal Id_Pacote As Short) As clsCP_Pacotes
        adp_aux = DAL.dalCP_Pacotes.GetInstance()
        Return adp_aux.Ficha(Carta_Porte, Serie, Id_Pacote)
    End Function


End Class
