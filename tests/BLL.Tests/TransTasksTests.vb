Imports Classes

Public Class TransTasksTests

    ''' <summary>
    ''' Pending tasks of one type whose dates fall within today.
    ''' </summary>
    Private Shared Function Pendentes(ByVal Tipo As String) As List(Of Classes.Task)
        Return TransTasks.ListaPendentes(New PesquisaTransTalkPendentes With {.Tipo = Tipo, .DataInicio = Today, .DataFim = Today})
    End Function

    <Fact>
    Public Sub Tasks_ExecutarResetArquivarSms()
        Dim tipo = Chave("T")
        Dim t As New Classes.Task With {.Tipo = tipo}
        TransTasks.Gravar(t)
        Assert.Contains(TransTasks.Lista(), Function(x) x.ID = t.ID)
        ' Starting an execution puts the task in EmExecucao, and it still counts as pending.
        TransTasks.RegistarInicioExecucao(t.ID)
        Assert.Equal(TaskEstados.EmExecucao, Pendentes(tipo).Single().Estado)
        t.Estado = TaskEstados.Erro
        ' A task recorded in Erro also stays in the pending list.
        TransTasks.RegistarExecucao(t)
        Assert.Equal(TaskEstados.Erro, Pendentes(tipo).Single().Estado)
        TransTasks.Reset(t.ID, "op")
        t.Estado = TaskEstados.Pendente
        TransTasks.RegistarExecucao(t)
        ' After Reset and recording the execution as Pendente, the task no longer appears as
        ' pending.
        Assert.Empty(Pendentes(tipo))
        TransTasks.Gravar(New Classes.Task With {.Tipo = tipo})
        TransTasks.Arquivar(Pendentes(tipo).Single().ID, "op")
        ' The history holds both tasks of the type: the first one and the archived one.
        Assert.Equal(2, TransTasks.Historico(New PesquisaTransTalkPendentes With {.Tipo = tipo}).Count)
        Dim tel = Chave("9")
        ' The SMS is queued as a task with the number in Parametros and the text in Descricao.
        TransTasks.EnviarSms(tel, "Olá")
        Assert.Contains(Pendentes("SMS"), Function(x) x.Parametros = tel AndAlso x.Descricao = "Olá")
        ' The argument ends up as the queued task's Operador.
        TransTasks.FinalizarFaturacao(tel)
        Assert.Contains(Pendentes("FinalizarFaturacao"), Function(x) x.Operador = tel)
        Assert.Contains(TransTasks.Tipos(), Function(x) x.Tipo = "SMS")
    End Sub

    <Fact>
    Public Sub Schedules_AgendarCriaAsExecucoesDevidas()
        Dim tipo = Chave("S")
        ' The next run was due 130 minutes ago with a 60-minute interval. The second schedule is
        ' an hour away and not due.
        Dim s As New TalkSchedule With {.Tipo = tipo, .Intervalo = 60, .ProximaExecucao = Now.AddMinutes(-130), .Ativo = True}
        TransTasks.GravarTransTalkSchedule(s)
        TransTasks.GravarTransTalkSchedule(New TalkSchedule With {.Tipo = tipo, .Intervalo = 60, .ProximaExecucao = Now.AddHours(1), .Ativo = True})
        TransTasks.AgendarTasks()
        ' Only one task is created even though two intervals were missed.
        Assert.Single(Pendentes(tipo))
        ' The next run advances in whole intervals: -130 + 3 × 60 = +50 minutes, inside the next
        ' hour.
        Assert.InRange(TransTasks.ListaTalksSchedule(tipo).Single(Function(x) x.ID = s.ID).ProximaExecucao.Value, Now, Now.AddMinutes(60))
        TransTasks.ExecutarTransTalkSchedule(s.ID, "op")
        ' A manual execution adds a task regardless of the next-run time.
        Assert.Equal(2, Pendentes(tipo).Count)
        TransTasks.DuplicarTransTalkSchedule(s.ID, "op")
        TransTasks.EliminarTransTalkSchedule(s.ID, "op")
        ' Duplicating then deleting s leaves the other schedule and the copy.
        Assert.Equal(2, TransTasks.ListaTalksSchedule(tipo).Count)
    End Sub

End Class
