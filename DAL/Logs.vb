''' <summary>
''' Reads the log entries of one operator whose date falls, by calendar day and inclusively, between
''' the two given dates, ordered by time and then by id.
''' </summary>
Public Class Logs
    Inherits dalBase

    Public Shared Function GetInstance() As Logs
        Return New Logs()
    End Function

    Public Function getOperadorLogs(ByVal Operador As String, ByVal DataInicio As Date, ByVal DataFim As Date) As List(Of Log)
        Return LerLista(Of Log)("SELECT * FROM logs WHERE operador = @p0 AND data::date BETWEEN @p1::date AND @p2::date ORDER BY data, id", Operador, DataInicio, DataFim)
    End Function
End Class
