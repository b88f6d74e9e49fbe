''' <summary>
''' Forwards create, update, delete, list and lookup calls for clsZonas records, keyed by a Zona
''' string, to the dalZonas singleton. The first five methods store that instance in the shared
''' adp_aux field, while Pesquisa and getTiposZona call it directly.
''' </summary>
Public Class bllZonas
    Inherits bllBase

    Shared adp_aux As DAL.dalZonas

    Public Shared Sub Inserir(ByVal umZona As Classes.clsZonas)
        adp_aux = DAL.dalZonas.GetInstance
        adp_aux.Inserir(umZona)
    End Sub

    Public Shared Sub Eliminar(ByVal Zona As String)
        adp_aux = DAL.dalZonas.GetInstance
        adp_aux.Eliminar(Zona)
    End Sub

    Public Shared Sub Alterar(ByVal umZona As Classes.clsZonas)
        adp_aux = DAL.dalZonas.GetInstance
        adp_aux.Alterar(umZona)
    End Sub

    Public Shared Function Lista() As List(Of Classes.clsZonas)
        adp_aux = DAL.dalZonas.GetInstance
        Return adp_aux.Lista()
    End Function

    Public Shared Function Ficha(ByVal Zona As String) As Classes.clsZonas
        adp_aux = DAL.dalZonas.GetInstance
        Return adp_aux.Ficha(Zona)
    End Function

    ''' <summary>
    ''' For the same Zona key, this returns a clsSimples rather than the full clsZonas that Ficha
    ''' gives.
    ''' </summary>
    Public Shared Function Pesquisa(ByVal Zona As String) As Classes.clsSimples
        Return DAL.dalZonas.GetInstance.Pesquisa(Zona)
    End Function

    Public Shared Function getTiposZona() As List(Of Classes.TipoZona)
        Return DAL.dalZonas.GetInstance.getTiposZona
    End Function

End Class
