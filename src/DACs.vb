''' <summary>
''' Gives read and bulk-delete access to TalnoNixDAC records, passing each call straight to the
''' DAL.DACs instance held in a shared field.
''' </summary>
Public Class DACs
    Inherits bllBase

#Region " Declaração "

    Private Shared adp_aux As DAL.DACs

#End Region

#Region " Construtor "

    Public Sub New()
    End Sub
#End Region

#Region "Fichas"

    Public Overloads Shared Function getDACs() As Generic.List(Of Classes.TalnoNixDAC)
        adp_aux = DAL.DACs.GetInstance
        Return adp_aux.getDACs()
    End Function

    ''' <summary>
    ''' The whole ID list goes to the data layer in one call, and nothing here checks it for Nothing
    ''' or emptiness.
    ''' </summary>
    Public Overloads Shared Sub deleteDACs(IDs As List(Of Guid))
        adp_aux = DAL.DACs.GetInstance
        adp_aux.deleteDACs(IDs)
    End Sub

#End Region

End Class
