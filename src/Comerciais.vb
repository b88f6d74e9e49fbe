''' <summary>
''' Returns the list of Comercial records by getting the DAL.Comerciais instance into a shared field
''' and returning its Lista unchanged.
''' </summary>
Public Class Comerciais

#Region " Declaração "

    Private Shared adp_aux As DAL.Comerciais

#End Region

#Region " Construtor "

    Public Sub New()
    End Sub
#End Region

    Public Overloads Shared Function Lista() As Generic.List(Of Classes.Comercial)
        adp_aux = DAL.Comerciais.GetInstance()
        Return adp_aux.Lista()
    End Function

End Class
