''' <summary>
''' Exposes Task and TalkSchedule operations as shared methods, each forwarding its arguments
''' unchanged to the DAL.TransTasks instance, with no validation or state kept here. Tasks are
''' listed, saved, recorded as started or executed, reset or archived. ListaPendentes and Historico
''' take the same PesquisaTransTalkPendentes search object. Schedule entries are listed by a type
''' string, and are executed, saved, duplicated or deleted by ID together with the acting operator.
''' </summary>
Public Class TransTasks
    Inherits bllBase

    Overloads Shared Function Lista() As Generic.List(Of Classes.Task)
        Return DAL.TransTasks.GetInstance.Lista
    End Function

    Public Shared Sub RegistarExecucao(umaTask As Classes.Task)
        DAL.TransTasks.GetInstance.RegistarExecucao(umaTask)
    End Sub

    ''' <summary>
    ''' Takes only the task ID, unlike RegistarExecucao, which receives the whole Task object.
    ''' </summary>
    Public Shared Sub RegistarInicioExecucao(TaskID As Guid)
        DAL.TransTasks.GetInstance.RegistarInicioExecucao(TaskID)
    End Sub

    Public Shared Sub Gravar(umaTask As Classes.Task)
        DAL.TransTasks.GetInstance.Gravar(umaTask)
    End Sub


    Public Shared Sub FinalizarFaturacao(Operador As String)
        DAL.TransTasks.GetInstance.FinalizarFaturacao(Operador)
    End Sub

    Public Shared Function ListaPendentes(Parametros As Classes.PesquisaTransTalkPendentes) As Generic.List(Of Classes.Task)
        Return DAL.TransTasks.GetInstance.ListaPendentes(Parametros)
    End Function

    ''' <summary>
    ''' Reset and Arquivar both pass the operator name along with the ID, so the data layer receives
    ''' it with each change.
    ''' </summary>
    Public Shared Sub Reset(Id As Guid, Operador As String)
        DAL.TransTasks.GetInstance.Reset(Id, Operador)
    End Sub

    Public Shared Sub Arquivar(Id As Guid, Operador As String)
        DAL.TransTasks.GetInstance.Arquivar(Id, Operador)
    End Sub

    Public Shared Function Historico(Parametros As Classes.PesquisaTransTalkPendentes) As Generic.List(Of Classes.Task)
        Return DAL.TransTasks.GetInstance.Historico(Parametros)
    End Function

    Public Shared Sub AgendarTasks()
        DAL.TransTasks.GetInstance.AgendarTasks()
    End Sub

    Public Shared Function Tipos() As List(Of Classes.TransTalkTipo)
        Return DAL.TransTasks.GetInstance.Tipos
    End Function

    ''' <summary>
    ''' The phone number and message go to the data layer as given, with no format or length check
    ''' here.
    ''' </summary>
    Public Shared Sub EnviarSms(Telefone As String, Mensagem As String)
        DAL.TransTasks.GetInstance.EnviarSms(Telefone, Mensagem)
    End Sub

    Public Shared Function ListaTalksSchedule(tipo As String) As List(Of Classes.TalkSchedule)
        Return DAL.TransTasks.GetInstance.ListaTalksSchedule(tipo)
    End Function
    Public Shared Sub ExecutarTransTalkSchedule(ID As Guid, Operador As String)
        DAL.TransTasks.GetInstance.ExecutarTransTalkSchedule(ID, Operador)
    End Sub
    Public Shared Sub GravarTransTalkSchedule(umaTask As Classes.TalkSchedule)
        DAL.TransTasks.GetInstance.GravarTransTalkSchedule(umaTask)
    End Sub
    Public Shared Sub DuplicarTransTalkSchedule(ID As Guid, Operador As String)
        DAL.TransTasks.GetInstance.DuplicarTransTalkSchedule(ID, Operador)
    End Sub
    Public Shared Sub EliminarTransTalkSchedule(ID As Guid, Operador As String)
        DAL.TransTasks.GetInstance.EliminarTransTalkSchedule(ID, Operador)
    End Sub

End Class
