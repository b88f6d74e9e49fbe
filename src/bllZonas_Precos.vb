''' <summary>
''' Forwards insert, update, delete, list and lookup calls for clsZonas_Precos records to the
''' dalZonas_Precos singleton, storing it in the shared adp_aux field on each call.
''' </summary>
Public Class bllZonas_Precos
    Inherits bllBase

    Shared adp_aux As DAL.dalZonas_Precos

    Shared Sub Inserir(ByVal umZona_Preco As Classes.clsZonas_Precos)
        adp_aux = DAL.dalZonas_Precos.GetInstance
        adp_aux.Inserir(umZona_Preco)
    End Sub

    ''' <summary>
    ''' A row is identified by five values, Servico, Zona, Cliente, Pacote and the Decimal Peso,
    ''' passed in the same order here and in Ficha.
    ''' </summary>
    Shared Sub Eliminar(ByVal Servico As String, ByVal Zona As String, ByVal Cliente As String, ByVal Pacote As String, ByVal Peso As Decimal)
        adp_aux = DAL.dalZonas_Precos.GetInstance
        adp_aux.Eliminar(Servico, Zona, Cliente, Pacote, Peso)
    End Sub

    Shared Sub Alterar(ByVal umZona_Preco As Classes.clsZonas_Precos)
        adp_aux = DAL.dalZonas_Precos.GetInstance
        adp_aux.Alterar(umZona_Preco)
    End Sub

    Shared Function Lista() As List(Of Classes.clsZonas_Precos)
        adp_aux = DAL.dalZonas_Precos.GetInstance
        Return adp_aux.Lista()
    End Function

    Shared Function Ficha(ByVal Servico As String, ByVal Zona As String, ByVal Cliente As String, ByVal Pacote As String, ByVal Peso As Decimal) As Classes.clsZonas_Precos
        adp_aux = DAL.dalZonas_Precos.GetInstance
        Return adp_aux.Ficha(Servico, Zona, Cliente, Pacote, Peso)
    End Function

End Class
