' Static pass-through to dalTipos_Pacote: each member refreshes the shared field from
' GetInstance(), then forwards its arguments unchanged and returns the result as is.
Imports System.Collections.Generic
Imports Classes
Imports DAL

Public Class bllTipos_Pacote
    Inherits bllBase
    Private Shared adp_aux As dalTipos_Pacote

    Public Shared Sub Inserir(ByVal umTipo_Pacote As clsTipos_Pacote)
        adp_aux = dalTipos_Pacote.GetInstance()
        adp_aux.Inserir(umTipo_Pacote)
    End Sub
    ''' <summary>
    ''' Pacote is the String key, also taken by Ficha below.
    ''' </summary>
    Public Shared Sub Eliminar(ByVal Pacote As String)
        adp_aux = dalTipos_Pacote.GetInstance()
        adp_aux.Eliminar(Pacote)
    End Sub
    Public Shared Sub Alterar(ByVal umTipo_Pacote As clsTipos_Pacote)
        adp_aux = dalTipos_Pacote.GetInstance()
        adp_aux.Alterar(umTipo_Pacote)
    End Sub
    Public Shared Function Lista() As List(Of clsTipos_Pacote)
        adp_aux = dalTipos_Pacote.GetInstance()
        Return adp_aux.Lista()
    End Function

    ''' <summary>
    ''' Returns an untyped DataTable, unlike Lista's typed list, so callers must read its columns by
    ''' name or index.
    ''' </summary>
    Public Shared Function Lista_2() As DataTable
        adp_aux = dalTipos_Pacote.GetInstance()
        Return adp_aux.Lista_2()
    End Function

    Public Shared Function Ficha(ByVal Pacote As String) As clsTipos_Pacote
        adp_aux = dalTipos_Pacote.GetInstance()
        Return adp_aux.Ficha(Pacote)
    End Function

End Class
