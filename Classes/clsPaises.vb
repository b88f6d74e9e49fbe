Partial Public Class clsPaises
    Public Property Pais As String
    Public Property Nome As String
    ''' <summary>
    ''' UE is a plain flag for each country code.
    ''' </summary>
    Public Property UE As Boolean
End Class
