Partial Public Class clsEstados
    Public Property Estado As String
    Public Property Descricao As String
    Public Property PDA As Boolean
    Public Property Interno As Boolean
    ''' <summary>
    ''' TipoIncidencia is nullable, so a state can have no incidence type.
    ''' </summary>
    Public Property TipoIncidencia As TiposIncidencia?
End Class
