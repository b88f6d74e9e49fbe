Partial Public Class clsTipos_Pacote
    ''' <summary>
    ''' Pacote is a text code paired with its Descricao.
    ''' </summary>
    Public Property Pacote As String
    Public Property Descricao As String
End Class
