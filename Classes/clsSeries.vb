Partial Public Class clsSeries
    Public Property Serie As String
    Public Property Descricao As String
    ''' <summary>
    ''' Numero is an Integer, so it tops out at Integer.MaxValue.
    ''' </summary>
    Public Property Numero As Integer
End Class
