' Forwards logistics-position operations to the DAL.Logistica.dalPosicoes_Logisticas instance,
' using a position code string as the key for Eliminar and Ficha. Inserir and Alterar go through
' Valida before they touch the data layer, while Eliminar, Lista and Ficha call the DAL directly.
Namespace Logistica
Public Class bllPosicoes_Logisticas
    Inherits bllBase
    ''' <summary>
    ''' Shared by all callers. Every method reassigns it from GetInstance before using it, so no
    ''' method depends on another having run first.
    ''' </summary>
    Private Shared adp_aux As DAL.Logistica.dalPosicoes_Logisticas

    Public Sub New()
    End Sub
#Region "CRUD"
    Public Overloads Shared Function Valida(umPosicao_Logistica As Classes.Logistica.clsPosicao_Logistica) As Boolean
        Dim msg As String = ""
        If msg <> "" Then Throw New Exception(msg)
        Return True
    End Function
    ''' <summary>
    ''' The write happens only after Valida returns. Because Valida signals failure by throwing, the
    ''' If is passed whenever no exception occurs.
    ''' </summary>
    Public Overloads Shared Sub Inserir(umPosicao_Logistica As Classes.Logistica.clsPosicao_Logistica)
        If Valida(umPosicao_Logistica) Then
            adp_aux = DAL.Logistica.dalPosicoes_Logisticas.GetInstance()
            adp_aux.Inserir(umPosicao_Logistica)
        End If
    End Sub
    Public Overloads Shared Sub Eliminar(Posicao_Logistica As String)
        adp_aux = DAL.Logistica.dalPosicoes_Logisticas.GetInstance()
        adp_aux.Eliminar(Posicao_Logistica)
    End Sub
    Public Overloads Shared Sub Alterar(umPosicao_Logistica As Classes.Logistica.clsPosicao_Logistica)
        If Valida(umPosicao_Logistica) Then
            adp_aux = DAL.Logistica.dalPosicoes_Logisticas.GetInstance()
            adp_aux.Alterar(umPosicao_Logistica)
        End If
    End Sub
    Overloads Shared Function Lista() As Generic.List(Of Classes.Logistica.clsPosicao_Logistica)
        adp_aux = DAL.Logistica.dalPosicoes_Logisticas.GetInstance()
        Return adp_aux.Lista
    End Function
    Overloads Shared Function Ficha(Posicao_Logistica As String) As Classes.Logistica.clsPosicao_Logistica
        adp_aux = DAL.Logistica.dalPosicoes_Logisticas.GetInstance()
        Return adp_aux.Ficha(Posicao_Logistica)
    End Function
#End Region

End Class
End Namespace
