Partial Public Class RespostaInquerito
    Public Property Cliente As String
    ''' <summary>
    ''' Resposta is free String text stored with the Cliente and a Date.
    ''' </summary>
    Public Property Resposta As String
    Public Property Data As Date
End Class
