' Static pass-through to dalTipo_Servico: each member refreshes the shared field from
' GetInstance(), then forwards its arguments unchanged and returns the result as is.
Imports System.Collections.Generic
Imports Classes
Imports DAL

Public Class bllTipo_Servico
    Inherits bllBase
    Private Shared adp_aux As dalTipo_Servico

    Public Shared Sub Inserir(ByVal umTipo_Servico As clsTipo_Servico)
        adp_aux = dalTipo_Servico.GetInstance()
        adp_aux.Inserir(umTipo_Servico)
    End Sub
    ''' <summary>
    ''' Keyed by a single Char Tipo, the same key that Ficha takes below.
    ''' </summary>
    Public Shared Sub Eliminar(ByVal Tipo As Char)
        adp_aux = dalTipo_Servico.GetInstance()
        adp_aux.Eliminar(Tipo)
    End Sub
    Public Shared Sub Alterar(ByVal umTipo_Servico As clsTipo_Servico)
        adp_aux = dalTipo_Servico.GetInstance()
        adp_aux.Alterar(umTipo_Servico)
    End Sub
    Public Shared Function Lista() As List(Of clsTipo_Servico)
        adp_aux = dalTipo_Servico.GetInstance()
        Return adp_aux.Lista()
    End Function

    ''' <summary>
    ''' Returns an untyped DataTable, unlike Lista's typed list, so callers must read its columns by
    ''' name or index.
    ''' </summary>
    Public Shared Function Lista_2() As DataTable
        adp_aux = dalTipo_Servico.GetInstance()
        Return adp_aux.Lista_2()
    End Function

    Public Shared Function Ficha(ByVal Tipo As Char) As clsTipo_Servico
        adp_aux = dalTipo_Servico.GetInstance()
        Return adp_aux.Ficha(Tipo)
    End Function

End Class
