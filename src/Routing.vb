''' <summary>
''' Forwards routing and object-tracking inserts, dated update listings, and proof-of-delivery
''' retrieval and deletion to the DAL.Routing singleton. The two Inserir overloads differ only in
''' list element type, TransportaObjectTracking or TransportaRouting. The compiler picks the
''' matching DAL call from the type of list passed in.
''' </summary>
Public Class Routing
    Inherits bllBase

    Shared adp_aux As DAL.Routing

    Shared Sub Inserir(ByVal Lista As List(Of Classes.TransportaObjectTracking))
        adp_aux = DAL.Routing.GetInstance
        adp_aux.Inserir(Lista)
    End Sub

    Shared Sub Inserir(ByVal Lista As List(Of Classes.TransportaRouting))
        adp_aux = DAL.Routing.GetInstance
        adp_aux.Inserir(Lista)
    End Sub

    ''' <summary>
    ''' The three listing methods each take one date and call the DAL directly without touching
    ''' adp_aux.
    ''' </summary>
    Shared Function ListaAtualizacaoRouting(ByVal Data As Date) As List(Of Classes.TransportaRouting)
        Return DAL.Routing.GetInstance.ListaAtualizacaoRouting(Data)
    End Function

    Shared Function ListaAtualizacaoEnvialiaAgencias(ByVal Data As Date) As List(Of Classes.EnvialiaAgencia)
        Return DAL.Routing.GetInstance.ListaAtualizacaoEnvialiaAgencias(Data)
    End Function

    Shared Function ListaAtualizacaoEnvialiaCodigosPostaisAgencias(ByVal Data As Date) As List(Of Classes.EnvialiaCodigoPostalAgencia)
        Return DAL.Routing.GetInstance.ListaAtualizacaoEnvialiaCodigosPostaisAgencias(Data)
    End Function

    Shared Function getPODs() As List(Of Classes.TalnoNixPOD)
        adp_aux = DAL.Routing.GetInstance
        Return adp_aux.getPODs
    End Function

    ''' <summary>
    ''' Takes the PODs to remove as a list of Guid identifiers.
    ''' </summary>
    Shared Sub deletePods(ByVal IDs As List(Of Guid))
        adp_aux = DAL.Routing.GetInstance
        adp_aux.deletePods(IDs)
    End Sub

End Class
