' Static pass-through to dalRegisto_Clientes: each member gets the instance from GetInstance() and
' forwards its arguments unchanged, adding no validation of its own.
Imports System.Collections.Generic
Imports Classes
Imports DAL

Public Class bllRegisto_Clientes
    Inherits bllBase
    Private Shared adp_aux As dalRegisto_Clientes

    Public Shared Sub Inserir(ByVal umRegisto_Cliente As clsRegisto_Clientes)
        adp_aux = dalRegisto_Clientes.GetInstance()
        adp_aux.Inserir(umRegisto_Cliente)
    End Sub
    ''' <summary>
    ''' The ID is passed on as a String, the same key type that Ficha takes.
    ''' </summary>
    Public Shared Sub Eliminar(ByVal ID As String)
        adp_aux = dalRegisto_Clientes.GetInstance()
        adp_aux.Eliminar(ID)
    End Sub
    Public Shared Sub Alterar(ByVal umRegisto_Cliente As clsRegisto_Clientes)
        adp_aux = dalRegisto_Clientes.GetInstance()
        adp_aux.Alterar(umRegisto_Cliente)
    End Sub
    Public Shared Function Lista() As List(Of clsRegisto_Clientes)
        adp_aux = dalRegisto_Clientes.GetInstance()
        Return adp_aux.Lista()
    End Function

    Public Shared Function Ficha(ByVal ID As String) As clsRegisto_Clientes
        adp_aux = dalRegisto_Clientes.GetInstance()
        Return adp_aux.Ficha(ID)
    End Function

    ''' <summary>
    ''' Calls the data layer directly without touching the shared field and returns its Boolean
    ''' unchanged.
    ''' </summary>
    Public Shared Function Existe_Registos() As Boolean
        Return dalRegisto_Clientes.GetInstance().Existe_Registos()
    End Function

End Class
