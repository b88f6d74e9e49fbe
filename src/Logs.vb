''' <summary>
''' Returns an operator's Log entries between two dates, passing the operator and both dates
''' unchanged to DAL.Logs.
''' </summary>
Public Class Logs
    Inherits bllBase

#Region "Public Shared Functions"
    Public Shared Function getOperadorLogs(Operador As String, DataInicio As Date, DataFim As Date) As Generic.List(Of Classes.Log)
        Return DAL.Logs.GetInstance.getOperadorLogs(Operador, DataInicio, DataFim)
    End Function
#End Region

End Class
