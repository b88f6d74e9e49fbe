Partial Public Class clsTipo_Servico
    ''' <summary>
    ''' Tipo is a single Char code.
    ''' </summary>
    Public Property Tipo As Char
    Public Property Descricao As String
End Class
