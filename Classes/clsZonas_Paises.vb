Partial Public Class clsZonas_Paises
    Public Property Servico As String
    Public Property Pais As String
    Public Property Cliente As String
    ''' <summary>
    ''' Assigns a Zona to a Pais for each Servico and Cliente.
    ''' </summary>
    Public Property Zona As String
End Class
