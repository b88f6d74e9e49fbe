' Static pass-through to dalSeries: each member stores the GetInstance() result in the shared
' field, then forwards its arguments unchanged and returns the result as is.
Imports System.Collections.Generic
Imports Classes
Imports DAL

Public Class bllSeries
    Inherits bllBase
    Private Shared adp_aux As dalSeries

    Public Shared Sub Inserir(ByVal umSerie As clsSeries)
        adp_aux = dalSeries.GetInstance()
        adp_aux.Inserir(umSerie)
    End Sub
    ''' <summary>
    ''' Serie is the String key, also taken by Ficha below.
    ''' </summary>
    Public Shared Sub Eliminar(ByVal Serie As String)
        adp_aux = dalSeries.GetInstance()
        adp_aux.Eliminar(Serie)
    End Sub
    Public Shared Sub Alterar(ByVal umSerie As clsSeries)
        adp_aux = dalSeries.GetInstance()
        adp_aux.Alterar(umSerie)
    End Sub
    Public Shared Function Lista() As List(Of clsSeries)
        adp_aux = dalSeries.GetInstance()
        Return adp_aux.Lista()
    End Function


    Public Shared Function Ficha(ByVal Serie As String) As clsSeries
        adp_aux = dalSeries.GetInstance()
        Return adp_aux.Ficha(Serie)
    End Function

End Class
