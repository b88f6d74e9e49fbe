Namespace Logistica
Partial Public Class clsClienteLocalizadores
    Public Property Cliente As String
    Public Property Localizador As String
    ''' <summary>
    ''' Integer count, 0 when unset; clsLocalizadorNCaixas holds the same Localizador and NCaixas
    ''' without Cliente.
    ''' </summary>
    Public Property NCaixas As Integer
End Class
End Namespace
