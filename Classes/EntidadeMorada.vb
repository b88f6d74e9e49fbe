Partial Public Class EntidadeMorada
    Public Property Entidade As Guid?
    Public Property Tipo As String
    Public Property Descricao As String
    ''' <summary>
    ''' Wraps a clsMorada with Tipo and Descricao; Tipo is a String, whereas TipoMorada.Tipo is an
    ''' Integer.
    ''' </summary>
    Public Property Morada As clsMorada
End Class
