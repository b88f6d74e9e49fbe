Partial Public Class clsTiposDestinatario
    ''' <summary>
    ''' TipoDestinatario is a single Char code.
    ''' </summary>
    Public Property TipoDestinatario As Char
    Public Property Descricao As String
End Class
