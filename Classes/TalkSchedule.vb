Partial Public Class TalkSchedule
    Public Property ID As Guid
    Public Property Tipo As String
    Public Property Descricao As String
    ''' <summary>
    ''' Parametros is a single String, as on Task.
    ''' </summary>
    Public Property Parametros As String
    ''' <summary>
    ''' Intervalo is a plain Integer; ProximaExecucao is nullable and can be Nothing.
    ''' </summary>
    Public Property Intervalo As Integer
    Public Property ProximaExecucao As Date?
    Public Property Ativo As Boolean
    Public Property Operador As String
End Class
