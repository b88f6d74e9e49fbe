Partial Public Class ServicoZona
    Public Property ServicoZona As Long
    Public Property Servico As String
    Public Property Zona As String
    Public Property Tipo As String
    ''' <summary>
    ''' List of clsPaises, Nothing until assigned; the ServicoZona key itself is a Long.
    ''' </summary>
    Public Property Paises As List(Of clsPaises)
End Class
