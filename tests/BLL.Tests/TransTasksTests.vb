Imports Classes

Public Class TransTasksTests

    Private Shared Function Pendentes(ByVal Tipo As String) As List(Of Classes.Task)
        Return TransTasks.ListaPendentes(New PesquisaTransTalkPendentes With {.Tipo = Tipo, .DataInicio = Today, .DataFim = Today})
    End Function

    <Fact>
    Public Sub Tasks_ExecucaoResetArquivoESms()
        Dim tipo = Chave("T")
        Dim t As New Classes.Task With {.Tipo = tipo, .Descricao = "Exportar", .Operador = "op"}
        TransTasks.Gravar(t)
        Assert.Contains(TransTasks.Lista(), Function(x) x.ID = t.ID)
        TransTasks.RegistarInicioExecucao(t.ID)
        Assert.Equal(TaskEstados.EmExecucao, Pendentes(tipo).Single().Estado)
        t.Estado = TaskEstados.Erro
        t.Resultado = "Falhou"
        TransTasks.RegistarExecucao(t)
        Assert.Equal("Falhou", Pendentes(tipo).Single().Resultado)
        TransTasks.Reset(t.ID, "op2")
        Assert.Equal(TaskEstados.Pendente, Pendentes(tipo).Single().Estado)
        t.Estado = TaskEstados.Pendente
        TransTasks.RegistarExecucao(t)
        Dim pesquisa As New PesquisaTransTalkPendentes With {.Tipo = tipo}
        Assert.Empty(Pendentes(tipo))
        Assert.Equal(TaskEstados.Executada, TransTasks.Historico(pesquisa).Single().Estado)
        Dim t2 As New Classes.Task With {.Tipo = tipo}
        TransTasks.Gravar(t2)
        TransTasks.Arquivar(t2.ID, "op")
        Assert.Equal(2, TransTasks.Historico(pesquisa).Count)
        Dim tel = Chave("9", 8)
        TransTasks.EnviarSms(tel, "Olá")
        Assert.Contains(Pendentes("SMS"), Function(x) x.Parametros = tel AndAlso x.Descricao = "Olá")
        Dim op = Chave("OP")
        TransTasks.FinalizarFaturacao(op)
        Assert.Contains(Pendentes("FinalizarFaturacao"), Function(x) x.Operador = op)
        Assert.Contains(TransTasks.Tipos(), Function(x) x.Tipo = "SMS")
    End Sub

    <Fact>
    Public Sub Schedules_AgendarCriaAsExecucoesDevidas()
        Dim tipo = Chave("S")
        Dim s As New TalkSchedule With {.Tipo = tipo, .Descricao = "Cada hora", .Intervalo = 60, .ProximaExecucao = Now.AddMinutes(-130), .Ativo = True}
        TransTasks.GravarTransTalkSchedule(s)
        TransTasks.GravarTransTalkSchedule(New TalkSchedule With {.Tipo = tipo, .Descricao = "Futuro", .Intervalo = 60, .ProximaExecucao = Now.AddHours(1), .Ativo = True})
        TransTasks.AgendarTasks()
        Assert.Single(Pendentes(tipo))
        Dim lido = TransTasks.ListaTalksSchedule(tipo).Single(Function(x) x.ID = s.ID)
        Assert.InRange(lido.ProximaExecucao.Value, Now, Now.AddMinutes(60))
        TransTasks.AgendarTasks()
        Assert.Single(Pendentes(tipo))
        TransTasks.ExecutarTransTalkSchedule(s.ID, "op")
        Assert.Equal(2, Pendentes(tipo).Count)
        TransTasks.DuplicarTransTalkSchedule(s.ID, "op")
        Assert.Equal(3, TransTasks.ListaTalksSchedule(tipo).Count)
        TransTasks.EliminarTransTalkSchedule(s.ID, "op")
        Assert.Equal(2, TransTasks.ListaTalksSchedule(tipo).Count)
    End Sub

End Class
