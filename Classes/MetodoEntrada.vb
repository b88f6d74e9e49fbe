Partial Public Class MetodoEntrada
    ''' <summary>
    ''' A single Descricao String; Entidade.MetodoEntrada is also a String.
    ''' </summary>
    Public Property Descricao As String
End Class
