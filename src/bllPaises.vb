' Static pass-through to dalPaises: every member gets an instance from dalPaises.GetInstance() and
' passes its arguments unchanged to the same-named method, returning the result as is. It adds no
' checks or conversions of its own. Results come back as typed lists, a single clsPaises, or, for
' Servicos, an untyped DataTable.
Imports System.Collections.Generic
Imports Classes
Imports DAL

Public Class bllPaises
    Inherits bllBase
    ''' <summary>
    ''' Each method that uses this field overwrites it with a fresh GetInstance() result before use,
    ''' so no method depends on an earlier call having set it.
    ''' </summary>
    Private Shared adp_aux As dalPaises

    Public Shared Sub Inserir(ByVal umPais As clsPaises)
        adp_aux = dalPaises.GetInstance()
        adp_aux.Inserir(umPais)
    End Sub
    Public Shared Sub Eliminar(ByVal Pais As String)
        adp_aux = dalPaises.GetInstance()
        adp_aux.Eliminar(Pais)
    End Sub
    Public Shared Sub Alterar(ByVal umPais As clsPaises)
        adp_aux = dalPaises.GetInstance()
        adp_aux.Alterar(umPais)
    End Sub
    Public Shared Function Lista() As List(Of clsPaises)
        adp_aux = dalPaises.GetInstance()
        Return adp_aux.Lista()
    End Function

    Public Shared Function ListaUE() As List(Of Classes.clsPaises)
        adp_aux = DAL.dalPaises.GetInstance()
        Return adp_aux.ListaUE()
    End Function

    Public Shared Function Ficha(ByVal Pais As String) As clsPaises
        adp_aux = dalPaises.GetInstance()
        Return adp_aux.Ficha(Pais)
    End Function


    Public Shared Function Servicos(ByVal Pais As String) As DataTable
        adp_aux = dalPaises.GetInstance()
        Return adp_aux.Servicos(Pais)
    End Function

    Public Shared Function DisponiveisServico(ByVal Servico As String, ByVal Tipo As String) As List(Of clsPaises)
        Return dalPaises.GetInstance().DisponiveisServico(Servico, Tipo)
    End Function

    ''' <summary>
    ''' Two overloads: this one passes a country key on, and the parameterless one below calls
    ''' Estados with no filter argument.
    ''' </summary>
    Public Shared Function Estados(ByVal Pais As String) As List(Of PaisEstado)
        Return DAL.dalPaises.GetInstance().Estados(Pais)
    End Function

    Public Shared Function Estados() As List(Of PaisEstado)
        Return DAL.dalPaises.GetInstance().Estados()
    End Function


End Class
