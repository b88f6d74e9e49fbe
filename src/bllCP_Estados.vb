' Passes Carta_Porte state operations straight to the data-layer object from
' DAL.dalCP_Estados.GetInstance and adds no checks of its own. Each method fetches that object
' again before using it, so no call depends on an earlier one. Records are keyed by Carta_Porte,
' Serie, Estado and date, and reads and deletes take those values directly.
Imports Classes

Public Class bllCP_Estados : Inherits bllBase

    ''' <summary>
    ''' Overwritten by every method except Ver_Estados_ID before use, so its value between calls
    ''' means nothing.
    ''' </summary>
    Private Shared adp_aux As DAL.dalCP_Estados

    Shared Sub Inserir(ByVal umCP_Estado As clsCP_Estados)
        adp_aux = DAL.dalCP_Estados.GetInstance()
        adp_aux.Inserir(umCP_Estado)
    End Sub

    ''' <summary>
    ''' Operador is passed as part of the delete along with the four key values that Ficha uses.
    ''' </summary>
    Shared Sub Eliminar(ByVal Carta_Porte As Integer, Serie As String, ByVal Estado As String, ByVal data As Date, Operador As String)
        adp_aux = DAL.dalCP_Estados.GetInstance()
        adp_aux.Eliminar(Carta_Porte, Serie, Estado, data, Operador)
    End Sub

    Shared Sub Alterar(ByVal umCP_Estado As clsCP_Estados)
        adp_aux = DAL.dalCP_Estados.GetInstance()
        adp_aux.Alterar(umCP_Estado)
    End Sub

    Shared Function Lista(ByVal Carta_Porte As Integer, ByVal Serie As String) As List(Of clsCP_Estados)
        adp_aux = DAL.dalCP_Estados.GetInstance()
        Return adp_aux.Lista(Carta_Porte, Serie)
    End Function
    Shared Function Tracking(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Validacao As String) As List(Of clsCP_Estados)
        adp_aux = DAL.dalCP_Estados.GetInstance()
        Return adp_aux.Tracking(Carta_Porte, Serie, Validacao)
    End Function

    ''' <summary>
    ''' This overload takes Carta_Porte as a String and filters by Cliente rather than by Serie and
    ''' Validacao.
    ''' </summary>
    Shared Function Tracking(ByVal Carta_Porte As String, ByVal Cliente As String) As List(Of clsCP_Estados)
        adp_aux = DAL.dalCP_Estados.GetInstance()
        Return adp_aux.Tracking(Carta_Porte, Cliente)
    End Function

    Shared Function Ficha(ByVal Carta_Porte As Integer, Serie As String, ByVal Estado As String, ByVal data As Date) As clsCP_Estados
        adp_aux = DAL.dalCP_Estados.GetInstance()
        Return adp_aux.Ficha(Carta_Porte, Serie, Estado, data)
    End Function

    Shared Function ListaPorNotificar(Cliente As String) As List(Of NotificacaoEstado)
        adp_aux = DAL.dalCP_Estados.GetInstance()
        Return adp_aux.ListaPorNotificar(Cliente)
    End Function

    ''' <summary>
    ''' Passes the whole list of Long identifiers to the data layer in one call.
    ''' </summary>
    Shared Sub RegistarNotificacao(Estados As List(Of Long))
        adp_aux = DAL.dalCP_Estados.GetInstance()
        adp_aux.RegistarNotificacao(Estados)

    End Sub

    ''' <summary>
    ''' Calls GetInstance directly and leaves adp_aux untouched.
    ''' </summary>
    Shared Function Ver_Estados_ID(ByVal ID As String) As DataTable
        Return DAL.dalCP_Estados.GetInstance().Ver_Estados_ID(ID)
    End Function


End Class
