' Forwards clsMencad records, keyed by Pais and Codigo_Postal, to DAL.dalMencad without
' validation.
Imports Classes

Public Class bllMencad : Inherits bllBase

    Private Shared adp_aux As DAL.dalMencad

    Shared Sub Inserir(ByVal umMencad As clsMencad)
        adp_aux = DAL.dalMencad.GetInstance()
        adp_aux.Inserir(umMencad)
    End Sub

    ''' <summary>
    ''' The same two values identify a record for both Eliminar and Ficha.
    ''' </summary>
    Shared Sub Eliminar(ByVal Pais As String, ByVal Codigo_Postal As String)
        adp_aux = DAL.dalMencad.GetInstance()
        adp_aux.Eliminar(Pais, Codigo_Postal)
    End Sub

    Shared Sub Alterar(ByVal umMencad As clsMencad)
        adp_aux = DAL.dalMencad.GetInstance()
        adp_aux.Alterar(umMencad)
    End Sub

    Shared Function Lista() As List(Of clsMencad)
        adp_aux = DAL.dalMencad.GetInstance()
        Return adp_aux.Lista()
    End Function

    Shared Function Ficha(ByVal Pais As String, ByVal Codigo_Postal As String) As clsMencad
        adp_aux = DAL.dalMencad.GetInstance()
        Return adp_aux.Ficha(Pais, Codigo_Postal)
    End Function


End Class
