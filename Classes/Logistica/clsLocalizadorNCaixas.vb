Namespace Logistica
Partial Public Class clsLocalizadorNCaixas
    Public Property Localizador As String
    Public Property NCaixas As Integer
    ''' <summary>
    ''' Picadas is a Short while NCaixas is an Integer, so Picadas tops out at 32767.
    ''' </summary>
    Public Property Picadas As Short
End Class
End Namespace
