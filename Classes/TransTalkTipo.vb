Partial Public Class TransTalkTipo
    ''' <summary>
    ''' Tipo and Descricao are strings; TalkSchedule.Tipo and Task.Tipo are strings too.
    ''' </summary>
    Public Property Tipo As String
    Public Property Descricao As String
End Class
