Partial Public Class clsCarta_Porte_CODs
    Public Property ID As Guid
    ''' <summary>
    ''' Assinado is a plain Boolean, False when unset.
    ''' </summary>
    Public Property Assinado As Boolean
    Public Property Observacoes As String
End Class
