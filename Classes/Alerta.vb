Partial Public Class Alerta
    Public Property ID As Integer
    Public Property Versao As String
    Public Property Texto As String
    ''' <summary>
    ''' Non-nullable Date, so an unset Data reads as Date.MinValue.
    ''' </summary>
    Public Property Data As Date
End Class
