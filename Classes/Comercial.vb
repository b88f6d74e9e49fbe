Partial Public Class Comercial
    ''' <summary>
    ''' Guid key of the same type as the Guid? Comercial fields on Entidade and Reuniao.
    ''' </summary>
    Public Property Comercial As Guid
    Public Property Nome As String
    Public Property Email As String
End Class
