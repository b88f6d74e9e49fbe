''' <summary>
''' Forwards insert, update, delete, list and lookup calls for clsZonas_Paises records to the
''' dalZonas_Paises singleton, storing it in the shared adp_aux field on each call.
''' </summary>
Public Class bllZonas_Paises
    Inherits bllBase

    Shared adp_aux As DAL.dalZonas_Paises

    Shared Sub Inserir(ByVal umZona_Pais As Classes.clsZonas_Paises)
        adp_aux = DAL.dalZonas_Paises.GetInstance
        adp_aux.Inserir(umZona_Pais)
    End Sub

    ''' <summary>
    ''' A record is identified by three values, Servico, Pais and Cliente, passed in the same order
    ''' here and in Ficha.
    ''' </summary>
    Shared Sub Eliminar(ByVal Servico As String, ByVal Pais As String, ByVal Cliente As String)
        adp_aux = DAL.dalZonas_Paises.GetInstance
        adp_aux.Eliminar(Servico, Pais, Cliente)
    End Sub

    Shared Sub Alterar(ByVal umZona_Pais As Classes.clsZonas_Paises)
        adp_aux = DAL.dalZonas_Paises.GetInstance
        adp_aux.Alterar(umZona_Pais)
    End Sub

    Shared Function Lista() As List(Of Classes.clsZonas_Paises)
        adp_aux = DAL.dalZonas_Paises.GetInstance
        Return adp_aux.Lista()
    End Function

    Shared Function Ficha(ByVal Servico As String, ByVal Pais As String, ByVal Cliente As String) As Classes.clsZonas_Paises
        adp_aux = DAL.dalZonas_Paises.GetInstance
        Return adp_aux.Ficha(Servico, Pais, Cliente)
    End Function

End Class
