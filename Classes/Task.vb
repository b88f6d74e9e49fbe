Partial Public Class Task
    Public Property ID As Guid
    Public Property Tipo As String
    Public Property Descricao As String
    Public Property Parametros As String
    ''' <summary>
    ''' Non-nullable TaskEstados with implicit values, so an unset Estado reads Pendente (0).
    ''' </summary>
    Public Property Estado As TaskEstados
    ''' <summary>
    ''' Schedule is nullable, as are DataAgendada, DataInicio and DataFim, so each can be Nothing.
    ''' </summary>
    Public Property Schedule As Guid?
    Public Property DataAgendada As Date?
    Public Property DataInicio As Date?
    Public Property DataFim As Date?
    Public Property Resultado As String
    Public Property Arquivada As Boolean
    Public Property Operador As String
End Class
