Partial Public Class clsServico_Pacotes
    Public Property Servico As String
    ''' <summary>
    ''' Pacotes is a single string, not a list.
    ''' </summary>
    Public Property Pacotes As String
    Public Property Predefinido As Boolean
End Class
