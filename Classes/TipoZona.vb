Partial Public Class TipoZona
    ''' <summary>
    ''' Tipo is a String, the same type as ServicoZona.Tipo.
    ''' </summary>
    Public Property Tipo As String
    Public Property Descricao As String
End Class
