''' <summary>
''' Returns the ContactoFuncao list by getting the DAL.ContactoFuncoes instance into a shared field
''' and returning its Lista unchanged.
''' </summary>
Public Class ContactoFuncoes

#Region "Declaração"

    Private Shared adp_aux As DAL.ContactoFuncoes
#End Region

#Region " Construtor "

    Public Sub New()
    End Sub
#End Region

    Public Overloads Shared Function Lista() As Generic.List(Of Classes.ContactoFuncao)
        adp_aux = DAL.ContactoFuncoes.GetInstance()
        Return adp_aux.Lista()
    End Function

End Class
