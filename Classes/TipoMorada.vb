Partial Public Class TipoMorada
    ''' <summary>
    ''' Tipo is an Integer here, while EntidadeMorada.Tipo is a String.
    ''' </summary>
    Public Property Tipo As Integer
    Public Property Descricao As String
End Class
