Partial Public Class clsCarta_Porte_DACs
    Public Property ID As Guid
    ''' <summary>
    ''' Assinado is a plain flag; the class keeps no signing date.
    ''' </summary>
    Public Property Assinado As Boolean
    Public Property URL As String
    Public Property Observacoes As String
End Class
