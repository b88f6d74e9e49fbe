''' <summary>
''' Task queue plus recurring schedules. Tasks enter through Agendar (for SMS and invoice
''' finalisation), through Gravar, or are copied from talk_schedules. A runner takes the due pending
''' tasks from Lista, marks each with RegistarInicioExecucao, then closes it with RegistarExecucao.
''' Reset puts a task back in the queue and Arquivar moves it to the history. AgendarTasks turns due
''' schedules into tasks and advances them.
''' </summary>
Public Class TransTasks
    Inherits dalBase

    Public Shared Function GetInstance() As TransTasks
        Return New TransTasks()
    End Function

    Private Const Filtro As String = " AND (@p0::text IS NULL OR tipo = @p0) AND (@p1::timestamp IS NULL OR dataagendada >= @p1::date) AND (@p2::timestamp IS NULL OR dataagendada < @p2::date + 1) ORDER BY dataagendada"

    Private Shared Sub Agendar(ByVal Tipo As String, ByVal Descricao As String, ByVal Parametros As String, ByVal Operador As String)
        Executar("INSERT INTO tasks (tipo, descricao, parametros, operador) VALUES (@p0, @p1, @p2, @p3)", Tipo, Descricao, Parametros, Operador)
    End Sub

    Public Function Lista() As List(Of Classes.Task)
        ' Only pending, unarchived tasks whose scheduled time has arrived are returned.
        Return LerLista(Of Classes.Task)("SELECT * FROM tasks WHERE estado = @p0 AND NOT arquivada AND dataagendada <= now() ORDER BY dataagendada", TaskEstados.Pendente)
    End Function

    Public Sub RegistarExecucao(ByVal umaTask As Classes.Task)
        ' Any state other than Erro is stored as Executada.
        Executar("UPDATE tasks SET estado = @p1, datafim = now(), resultado = @p2 WHERE id = @p0",
                 umaTask.ID, If(umaTask.Estado = TaskEstados.Erro, TaskEstados.Erro, TaskEstados.Executada), umaTask.Resultado)
    End Sub

    Public Sub RegistarInicioExecucao(ByVal TaskID As Guid)
        Executar("UPDATE tasks SET estado = @p1, datainicio = now() WHERE id = @p0", TaskID, TaskEstados.EmExecucao)
    End Sub

    Public Sub Gravar(ByVal umaTask As Classes.Task)
        If umaTask.ID = Guid.Empty Then umaTask.ID = Guid.NewGuid()
        ' The ID is assigned first so that the update-or-insert is keyed by a real id.
        If AlterarEntidade("tasks", umaTask, "id") = 0 Then InserirEntidade("tasks", umaTask)
    End Sub

    Public Sub FinalizarFaturacao(ByVal Operador As String)
        Agendar("FinalizarFaturacao", "Finalizar faturação", Nothing, Operador)
    End Sub

    Public Function ListaPendentes(ByVal Parametros As PesquisaTransTalkPendentes) As List(Of Classes.Task)
        ' @p3 comes after the filter's three parameters. Any state other than Executada is
        ' included, such as Erro or EmExecucao.
        Return LerLista(Of Classes.Task)("SELECT * FROM tasks WHERE estado <> @p3 AND NOT arquivada" & Filtro,
                                 Parametros.Tipo, Parametros.DataInicio, Parametros.DataFim, TaskEstados.Executada)
    End Function

    Public Function Historico(ByVal Parametros As PesquisaTransTalkPendentes) As List(Of Classes.Task)
        ' Archived tasks appear here whatever their state.
        Return LerLista(Of Classes.Task)("SELECT * FROM tasks WHERE (estado = @p3 OR arquivada)" & Filtro,
                                 Parametros.Tipo, Parametros.DataInicio, Parametros.DataFim, TaskEstados.Executada)
    End Function

    Public Sub Reset(ByVal Id As Guid, ByVal Operador As String)
        ' Clears timing and result, unarchives the task and schedules it for now, so the next
        ' Lista call returns it.
        Executar("UPDATE tasks SET estado = @p2, datainicio = NULL, datafim = NULL, resultado = NULL, arquivada = false, dataagendada = now(), operador = @p1 WHERE id = @p0",
                 Id, Operador, TaskEstados.Pendente)
    End Sub

    Public Sub Arquivar(ByVal Id As Guid, ByVal Operador As String)
        Executar("UPDATE tasks SET arquivada = true, operador = @p1 WHERE id = @p0", Id, Operador)
    End Sub

    ''' <summary>
    ''' One task for every active schedule that is due; each schedule then moves to its next run
    ''' after now (a schedule with no interval runs once).
    ''' </summary>
    Public Sub AgendarTasks()
        EmTransacao(Sub()
                        ' The insert must run before the update; both use the same WHERE, and
                        ' advancing first would push proximaexecucao past now and create no tasks.
                        Executar("INSERT INTO tasks (tipo, descricao, parametros, schedule, operador) SELECT tipo, descricao, parametros, id, operador FROM talk_schedules WHERE ativo AND proximaexecucao <= now()")
                        ' The next run is the first slot after now. For example, with intervalo
                        ' 60, proximaexecucao 10:00 and now 12:30: 9000 s / 3600 = 2.5, floor 2,
                        ' plus 1 gives 3, and 10:00 + 180 min = 13:00. Missed slots yield a single
                        ' task. An intervalo of zero or less deactivates the schedule and keeps
                        ' its time.
                        Executar("UPDATE talk_schedules SET ativo = intervalo > 0, proximaexecucao = CASE WHEN intervalo > 0 THEN proximaexecucao + " &
                                 "(floor(extract(epoch FROM now() - proximaexecucao) / (intervalo * 60)) + 1) * intervalo * interval '1 minute' ELSE proximaexecucao END " &
                                 "WHERE ativo AND proximaexecucao <= now()")
                    End Sub)
    End Sub

    Public Function Tipos() As List(Of TransTalkTipo)
        Return LerLista(Of TransTalkTipo)("SELECT * FROM transtalk_tipos ORDER BY tipo")
    End Function

    Public Sub EnviarSms(ByVal Telefone As String, ByVal Mensagem As String)
        ' The message goes in descricao and the phone number in parametros, with no operator.
        Agendar("SMS", Mensagem, Telefone, Nothing)
    End Sub

    Public Function ListaTalksSchedule(ByVal tipo As String) As List(Of TalkSchedule)
        ' An empty or Nothing tipo lists every schedule.
        Return LerLista(Of TalkSchedule)("SELECT * FROM talk_schedules WHERE coalesce(@p0, '') IN ('', tipo) ORDER BY proximaexecucao", tipo)
    End Function

    Public Sub ExecutarTransTalkSchedule(ByVal ID As Guid, ByVal Operador As String)
        ' Creates a task at once without checking or advancing proximaexecucao, and the caller is
        ' recorded as the operator.
        Executar("INSERT INTO tasks (tipo, descricao, parametros, schedule, operador) SELECT tipo, descricao, parametros, id, @p1 FROM talk_schedules WHERE id = @p0", ID, Operador)
    End Sub

    Public Sub GravarTransTalkSchedule(ByVal umaTask As TalkSchedule)
        If umaTask.ID = Guid.Empty Then umaTask.ID = Guid.NewGuid()
        If AlterarEntidade("talk_schedules", umaTask, "id") = 0 Then InserirEntidade("talk_schedules", umaTask)
    End Sub

    Public Sub DuplicarTransTalkSchedule(ByVal ID As Guid, ByVal Operador As String)
        ' The copy keeps the interval, next run and active flag, and only the operator changes.
        Executar("INSERT INTO talk_schedules (tipo, descricao, parametros, intervalo, proximaexecucao, ativo, operador) " &
                 "SELECT tipo, descricao, parametros, intervalo, proximaexecucao, ativo, @p1 FROM talk_schedules WHERE id = @p0", ID, Operador)
    End Sub

    Public Sub EliminarTransTalkSchedule(ByVal ID As Guid, ByVal Operador As String)
        Executar("DELETE FROM talk_schedules WHERE id = @p0", ID)
    End Sub

End Class
