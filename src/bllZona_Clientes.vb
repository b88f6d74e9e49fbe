''' <summary>
''' Forwards insert, update, delete, list and single-record calls for clsZona_Clientes records to
''' the dalZona_Clientes singleton, each first storing that instance in the shared adp_aux field.
''' </summary>
Public Class bllZona_Clientes
    Inherits bllBase

    Shared adp_aux As DAL.dalZona_Clientes

    Shared Sub Inserir(ByVal umZona_Cliente As Classes.clsZona_Clientes)
        adp_aux = DAL.dalZona_Clientes.GetInstance
        adp_aux.Inserir(umZona_Cliente)
    End Sub

    ''' <summary>
    ''' Takes no key, so which rows are removed is decided entirely inside the DAL.
    ''' </summary>
    Shared Sub Eliminar()
        adp_aux = DAL.dalZona_Clientes.GetInstance
        adp_aux.Eliminar()
    End Sub

    Shared Sub Alterar(ByVal umZona_Cliente As Classes.clsZona_Clientes)
        adp_aux = DAL.dalZona_Clientes.GetInstance
        adp_aux.Alterar(umZona_Cliente)
    End Sub

    Shared Function Lista() As List(Of Classes.clsZona_Clientes)
        adp_aux = DAL.dalZona_Clientes.GetInstance
        Return adp_aux.Lista()
    End Function

    ''' <summary>
    ''' Also takes no key, and returns whichever record the DAL yields.
    ''' </summary>
    Shared Function Ficha() As Classes.clsZona_Clientes
        adp_aux = DAL.dalZona_Clientes.GetInstance
        Return adp_aux.Ficha()
    End Function

End Class
