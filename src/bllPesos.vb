' Static pass-through to dalPesos: each member stores the GetInstance() result in the shared
' field, then forwards its arguments unchanged and returns the result as is.
Imports System.Collections.Generic
Imports Classes
Imports DAL

Public Class bllPesos
    Inherits bllBase
    Private Shared adp_aux As dalPesos

    Public Shared Sub Inserir(ByVal umPeso As clsPesos)
        adp_aux = dalPesos.GetInstance()
        adp_aux.Inserir(umPeso)
    End Sub
    ''' <summary>
    ''' A row is addressed by Servico, Pacote and a Decimal Peso together, the same three-part key
    ''' that Ficha takes below.
    ''' </summary>
    Public Shared Sub Eliminar(ByVal Servico As String, ByVal Pacote As String, ByVal Peso As Decimal)
        adp_aux = dalPesos.GetInstance()
        adp_aux.Eliminar(Servico, Pacote, Peso)
    End Sub
    Public Shared Sub Alterar(ByVal umPeso As clsPesos)
        adp_aux = dalPesos.GetInstance()
        adp_aux.Alterar(umPeso)
    End Sub
    Public Shared Function Lista() As List(Of clsPesos)
        adp_aux = dalPesos.GetInstance()
        Return adp_aux.Lista()
    End Function

    Public Shared Function Ficha(ByVal Servico As String, ByVal Pacote As String, ByVal Peso As Decimal) As clsPesos
        adp_aux = dalPesos.GetInstance()
        Return adp_aux.Ficha(Servico, Pacote, Peso)
    End Function

End Class
