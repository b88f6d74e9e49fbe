Partial Public Class Rota
    Public Property Rota As String
    Public Property Descricao As String
    ''' <summary>
    ''' Non-nullable RotaTipos whose members start at 1, so an unset Tipo reads 0 and matches none.
    ''' </summary>
    Public Property Tipo As RotaTipos
    Public Property Filial As String
End Class
