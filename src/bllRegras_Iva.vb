' Static pass-through to dalRegras_Iva: each member stores the GetInstance() result in the shared
' field, then forwards its arguments unchanged.
Imports System.Collections.Generic
Imports Classes
Imports DAL

Public Class bllRegras_Iva
    Inherits bllBase
    Private Shared adp_aux As dalRegras_Iva

    Public Shared Sub Inserir(ByVal umRegra_Iva As clsRegras_Iva)
        adp_aux = dalRegras_Iva.GetInstance()
        adp_aux.Inserir(umRegra_Iva)
    End Sub
    ''' <summary>
    ''' Records are keyed by a single Char Codigo, used the same way by Ficha, so a longer code
    ''' cannot be passed through this layer.
    ''' </summary>
    Public Shared Sub Eliminar(ByVal Codigo As Char)
        adp_aux = dalRegras_Iva.GetInstance()
        adp_aux.Eliminar(Codigo)
    End Sub
    Public Shared Sub Alterar(ByVal umRegra_Iva As clsRegras_Iva)
        adp_aux = dalRegras_Iva.GetInstance()
        adp_aux.Alterar(umRegra_Iva)
    End Sub
    Public Shared Function Lista() As List(Of clsRegras_Iva)
        adp_aux = dalRegras_Iva.GetInstance()
        Return adp_aux.Lista()
    End Function

    Public Shared Function Ficha(ByVal Codigo As Char) As clsRegras_Iva
        adp_aux = dalRegras_Iva.GetInstance()
        Return adp_aux.Ficha(Codigo)
    End Function

End Class
