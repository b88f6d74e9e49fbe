Partial Public Class clsZona_Clientes
    ''' <summary>
    ''' ID is a nullable Integer, so a row can exist without one.
    ''' </summary>
    Public Property ID As Integer?
    Public Property Servico As String
    Public Property Zona As String
    Public Property Cliente As String
End Class
