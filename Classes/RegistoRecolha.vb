Partial Public Class RegistoRecolha
    Public Property Recolha As Guid
    Public Property Data As Date
    ''' <summary>
    ''' Integer count of boxes; Recolha is a plain Guid.
    ''' </summary>
    Public Property Caixas As Integer
    Public Property Operador As String
End Class
