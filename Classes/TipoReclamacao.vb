Partial Public Class TipoReclamacao
    ''' <summary>
    ''' Tipo is a Short; Reclamacao holds an instance of this type.
    ''' </summary>
    Public Property Tipo As Short
    Public Property Descricao As String
End Class
