''' <summary>
''' Per-kilo zone prices, identified by service, zone, client and package, the same key as zone
''' prices but without weight.
''' </summary>
Public Class bllZona_Preco_KG
    Inherits bllBase

    ''' <summary>
    ''' Shared by every method and every caller; each method reassigns it from GetInstance before
    ''' use, so none depends on an earlier call.
    ''' </summary>
    Shared adp_aux As DAL.dalZona_Preco_KG

    Shared Sub Inserir(ByVal umZona_Preco_KG As Classes.clsZona_Preco_KG)
        adp_aux = DAL.dalZona_Preco_KG.GetInstance
        adp_aux.Inserir(umZona_Preco_KG)
    End Sub

    ''' <summary>
    ''' Deletes by the four-part key of service, zone, client and package; the arguments pass
    ''' straight to the data layer without checks here.
    ''' </summary>
    Shared Sub Eliminar(ByVal Servico As String, ByVal Zona As String, ByVal Cliente As String, ByVal Pacote As String)
        adp_aux = DAL.dalZona_Preco_KG.GetInstance
        adp_aux.Eliminar(Servico, Zona, Cliente, Pacote)
    End Sub

    Shared Sub Alterar(ByVal umZona_Preco_KG As Classes.clsZona_Preco_KG)
        adp_aux = DAL.dalZona_Preco_KG.GetInstance
        adp_aux.Alterar(umZona_Preco_KG)
    End Sub

    Shared Function Lista() As List(Of Classes.clsZona_Preco_KG)
        adp_aux = DAL.dalZona_Preco_KG.GetInstance
        Return adp_aux.Lista()
    End Function

    ''' <summary>
    ''' Returns whatever the data layer gives for that key, with no handling here for a missing
    ''' record.
    ''' </summary>
    Shared Function Ficha(ByVal Servico As String, ByVal Zona As String, ByVal Cliente As String, ByVal Pacote As String) As Classes.clsZona_Preco_KG
        adp_aux = DAL.dalZona_Preco_KG.GetInstance
        Return adp_aux.Ficha(Servico, Zona, Cliente, Pacote)
    End Function

End Class
