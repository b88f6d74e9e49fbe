' Forwards state-definition CRUD and several filtered listings to DAL.dalEstados with no checks.
' The last two methods call the instance directly, without the shared field.
Imports Classes

Public Class bllEstados : Inherits bllBase

    Private Shared adp_aux As DAL.dalEstados

    Shared Sub Inserir(ByVal umEstado As clsEstados)
        adp_aux = DAL.dalEstados.GetInstance()
        adp_aux.Inserir(umEstado)
    End Sub

    Shared Sub Eliminar(ByVal Estado As String)
        adp_aux = DAL.dalEstados.GetInstance()
        adp_aux.Eliminar(Estado)
    End Sub

    Shared Sub Alterar(ByVal umEstado As clsEstados)
        adp_aux = DAL.dalEstados.GetInstance()
        adp_aux.Alterar(umEstado)
    End Sub

    Shared Function Lista() As List(Of clsEstados)
        adp_aux = DAL.dalEstados.GetInstance()
        Return adp_aux.Lista()
    End Function

    ''' <summary>
    ''' ListaPDAs, ListaEstadosInternos and Lista each call their own data-layer query. The
    ''' filtering is done there.
    ''' </summary>
    Shared Function ListaPDAs() As List(Of clsEstados)
        adp_aux = DAL.dalEstados.GetInstance()
        Return adp_aux.ListaPDAs()
    End Function

    Shared Function Ficha(ByVal Estado As String) As clsEstados
        adp_aux = DAL.dalEstados.GetInstance()
        Return adp_aux.Ficha(Estado)
    End Function

    ''' <summary>
    ''' The TiposIncidencia value decides which incidents the data layer returns.
    ''' </summary>
    Shared Function ListaIncidencias(ByVal Tipo As TiposIncidencia) As List(Of Incidencia)
        Return DAL.dalEstados.GetInstance().ListaIncidencias(Tipo)
    End Function

    Shared Function ListaEstadosInternos() As List(Of clsEstados)
        Return DAL.dalEstados.GetInstance().ListaEstadosInternos()
    End Function
End Class
