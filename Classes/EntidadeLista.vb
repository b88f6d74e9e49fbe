Partial Public Class EntidadeLista
    Public Property ID As Guid
    Public Property Codigo As String
    Public Property Nome As String
    ''' <summary>
    ''' Nullable TiposEntidade, as on Entidade.
    ''' </summary>
    Public Property Tipo As TiposEntidade?
    Public Property AreaNegocio As String
    Public Property Situacao As String
    ''' <summary>
    ''' Reunioes reads 0 when unset, while UltimaReuniao is nullable and can be Nothing.
    ''' </summary>
    Public Property Reunioes As Integer
    Public Property UltimaReuniao As Date?
End Class
