Imports Classes

Friend Module ErrosComum
    ''' <summary>
    ''' Assert.Throws needs exactly Exception, not a subclass, unlike Comum.Erro, which accepts any
    ''' exception.
    ''' </summary>
    Function Falha(ByVal accao As Action) As String
        Return Assert.Throws(Of Exception)(accao).Message
    End Function
End Module

Public Class EntidadesTests

    ''' <summary>
    ''' This is the smallest entity that saves; Validar_Regras breaks one rule at a time starting
    ''' from it.
    ''' </summary>
    Private Shared Function Nova() As Entidade
        Return New Entidade With {.Codigo = Chave("E"), .Nome = Chave("Ent "), .Particular = False, .Tipo = TiposEntidade.Potencial,
            .ContasExternas = New clsCliente, .Servicos = New List(Of clsClienteServico)}
    End Function

    ''' <summary>
    ''' Inside this class the name Erro means this overload, which takes an entity, rather than
    ''' Comum.Erro.
    ''' </summary>
    Private Shared Function Erro(ByVal e As Entidade) As String
        Return Falha(Sub() Entidades.Validar(e))
    End Function

    <Fact>
    Public Sub EntidadeContactosEAnexos_GravaLeListaEElimina()
        Dim e = Nova()
        ' The lookup lists come from seeded rows and must not be empty.
        Assert.True(Entidades.AreasNegocio().Any() AndAlso Entidades.getListaSituacoes().Any() AndAlso Entidades.getMetodosEntrada().Any())
        ' A service with company ENVIA needs an Enviália agency and client code, which the next
        ' line supplies.
        e.Servicos.Add(New clsClienteServico With {.Servico = "NAC", .Empresa = "ENVIA"})
        e.ContasExternas = New clsCliente With {.EnvialiaAgencia = "2800", .EnvialiaCodigoCliente = "123"}
        e.DiasRecolha = New List(Of UtilizadorDiaRecolha) From {New UtilizadorDiaRecolha With {.DataInicial2 = Today.AddHours(14), .DataFinal2 = Today.AddHours(18)}}
        e.Morada = New EntidadeMorada With {.Morada = New clsMorada With {.Cidade = "Porto"}}
        ' Gravar sets e.ID, which the reads below rely on.
        Entidades.Gravar(e)
        Dim f = Entidades.Ficha(e.ID.Value)
        Assert.True(f.ContasExternas.EnvialiaCodigoCliente = "123" AndAlso f.Servicos.Single().Empresa = "ENVIA" AndAlso f.Morada.Morada.Cidade = "Porto")
        Assert.Equal(14, f.DiasRecolha.Single().DataInicial2.Value.Hour)
        f.Nome = "Alterada"
        ' Saving with an ID already set updates the row, and Ficha can also look the entity up by
        ' code.
        Entidades.Gravar(f)
        Assert.Equal("Alterada", Entidades.Ficha(e.Codigo).Nome)
        Assert.Contains(Entidades.Lista(TiposEntidade.Potencial), Function(x) x.ID = e.ID)
        Dim m = New EntidadeMorada With {.Entidade = e.ID, .Tipo = "Faturação", .Descricao = "A", .Morada = New clsMorada With {.Email = "c@x.pt"}}
        Entidades.GravarMorada(m)
        m.Descricao = "B"
        ' The second GravarMorada for the same entity and type updates that address, so getMorada
        ' finds description B.
        Entidades.GravarMorada(m)
        Dim lida = Entidades.getMorada(New EntidadeMorada With {.Entidade = e.ID, .Tipo = "Faturação"})
        Assert.True(lida.Descricao = "B" AndAlso lida.Morada.Email = "c@x.pt")
        Entidades.EliminarMorada(m)
        Assert.Null(Entidades.getMorada(m))
        ' The checks run in order: a Nothing attachment, then a missing entity, then a source file
        ' that does not exist.
        Assert.Equal("Anexo inválido", Falha(Sub() Entidades.InserirAnexo(Nothing)))
        Assert.Equal("Entidade inválida", Falha(Sub() Entidades.InserirAnexo(New EntidadeAnexo)))
        Assert.Contains("não foi encontrado", Falha(Sub() Entidades.InserirAnexo(New EntidadeAnexo With {.Entidade = e.ID, .Caminho = "/nao/ha.pdf"})))
        ' Attachments need the PastaTabelas folder. When it is unset, a temporary folder is
        ' configured, and the old row is deleted first so the insert does not clash with it.
        If String.IsNullOrEmpty(bllConfiguracao.Parametros.PastaTabelas) Then
            bllConfiguracao.Eliminar("PastaTabelas")
            bllConfiguracao.Inserir(New clsConfiguracao With {.Propriedade = "PastaTabelas", .Valor = "/tmp/transportes-tabelas"})
        End If
        IO.Directory.CreateDirectory(bllConfiguracao.Parametros.PastaTabelas)
        Dim origem = IO.Path.GetTempFileName()
        IO.File.WriteAllText(origem, "conteudo")
        Dim a = New EntidadeAnexo With {.Entidade = e.ID, .Caminho = origem}
        ' InserirAnexo names the attachment after the source file, and a.Caminho then holds the
        ' same text.
        Entidades.InserirAnexo(a)
        Assert.Equal(IO.Path.GetFileName(origem), a.Nome)
        Assert.Equal("conteudo", IO.File.ReadAllText(a.Caminho))
        Entidades.EliminarAnexo(a)
        Assert.False(IO.File.Exists(a.Caminho))
        Entidades.Eliminar(e.ID.Value, "teste")
        Assert.Null(Entidades.Ficha(e.ID.Value))
    End Sub

    <Fact>
    Public Sub Registo_ValidaPorOrdemEConverteEmCliente()
        ' A private registration starts with an empty address, so every required field is missing.
        Dim r = New Entidade With {.Particular = True, .Morada = New EntidadeMorada With {.Morada = New clsMorada}}
        Dim m = r.Morada.Morada
        ' Each step pairs the message ending expected while that field is missing with the action
        ' that fills it. The list order is the order in which InserirRegisto reports missing
        ' fields, one at a time.
        For Each passo In New(String, Action)() {("nome.", Sub() r.Nome = Chave("Reg ")), ("contacto.", Sub() m.Contacto = "Ana"),
                ("telefone.", Sub() m.Telefone = "21"), ("o morada.", Sub() m.Morada1 = "Rua B"), ("país.", Sub() m.Pais = "PT"),
                ("código postal.", Sub() m.CodigoPostal = "1000-001"), ("localidade.", Sub() m.Cidade = "Lisboa"), ("email.", Sub() m.Email = "a@b.pt"), ("NIF.", Sub() r.NIF = "500")}
            Assert.EndsWith(passo.Item1, Falha(Sub() Entidades.InserirRegisto(r)))
            passo.Item2()
        Next
        Assert.True(Entidades.InserirRegisto(r))
        Dim codigo = Chave("E")
        ' Converting the registration under a new code and filial "sede" makes it a potential
        ' entity.
        Entidades.ConverterRegisto(r.ID.Value, codigo, "sede")
        Assert.Equal(TiposEntidade.Potencial, Entidades.Ficha(codigo).Tipo)
        Entidades.PedidoConversaoCliente(r.ID.Value, "teste")
        Assert.True(Entidades.ExistePedidoConversaoCliente())
        ' ListaPedidoConversaoCliente returns a DataTable, filtered here on this test's code.
        Dim pedidos = Function() Entidades.ListaPedidoConversaoCliente().Select("codigo = '" & codigo & "'")
        Assert.Single(pedidos())
        Dim cliente = Chave("C")
        ' ConverterCliente creates client cliente with the registration's locality, and the line
        ' after the next shows that the pending request is then cleared.
        Entidades.ConverterCliente(r.ID.Value, cliente, "teste")
        Assert.Equal("Lisboa", bllUtilizadores.FichaCompleta(cliente).Localidade)
        Assert.Contains(Entidades.ListaEntidadesApoioCliente(), Function(x) x.Codigo = codigo)
        Assert.Empty(pedidos())
    End Sub

    <Fact>
    Public Sub Validar_Regras()
        ' An empty entity reports both the missing code and the missing choice between business
        ' and private.
        Dim ex = Erro(New Entidade)
        Assert.True(ex.Contains("código") AndAlso ex.Contains("empresarial ou particular"))
        Dim e = Nova()
        ' Emails are separated by semicolons, and the invalid one is named in the message.
        e.EnvioFaturaAutomaticaEmails = "a@b.pt;mau"
        Assert.Contains("mau", Erro(e))
        e.EnvioFaturaAutomaticaEmails = "a@b.pt;c@d.pt"
        ' The lowercase "envia" still triggers the Enviália checks, first for the agency and then
        ' for the account.
        e.Servicos.Add(New clsClienteServico With {.Empresa = "envia"})
        Assert.Contains("agência Enviália", Erro(e))
        e.ContasExternas.EnvialiaAgencia = "2800"
        Assert.Contains("conta Enviália", Erro(e))
        e.ContasExternas.EnvialiaCodigoCliente = "1"
        e.Servicos.Add(New clsClienteServico With {.Empresa = "ups"})
        Assert.Contains("conta UPS", Erro(e))
        ' UPS data without a customs payment account fails on the customs charges.
        e.ContasExternas = New clsCliente With {.EnvialiaAgencia = "1", .EnvialiaCodigoCliente = "1", .UPSConta = "A", .UPSPagamentoPortesConta = "B", .UPSUser = "u", .UPSPass = "p"}
        Assert.Contains("taxas alfandegárias", Erro(e))
        e.ContasExternas.UPSPagamentoDespesasAlfandegariasConta = "C"
        ' With CobradoNoDestino, validation passes and clears the customs account to Nothing.
        e.ContasExternas.UPSPagamentoDespesasAlfandegarias = clsCliente.eUPSPagamentoDespesasAlfandegarias.CobradoNoDestino
        Entidades.Validar(e)
        Assert.Null(e.ContasExternas.UPSPagamentoDespesasAlfandegariasConta)
        ' The window ends before it starts (12:00 to 00:00), and the message is prefixed with the
        ' day name.
        Dim d = New UtilizadorDiaRecolha With {.Dia = eDiasRecolha.Segunda, .DataInicial = Today.AddHours(12), .DataFinal = Today}
        e.DiasRecolha = New List(Of UtilizadorDiaRecolha) From {d}
        Assert.Equal("Segunda: Horário inválido", Erro(e))
        ' The main window is now 12:00 to 15:00, but the alternative starts at 11:00 with no end,
        ' which fails.
        d.DataFinal = d.DataInicial.AddHours(3) : d.DataInicial2 = d.DataInicial.AddHours(-1)
        Assert.Equal("Segunda: Horário alternativo inválido", Erro(e))
        ' An alternative window from 15:00 to 15:00, starting where the main one ends, is
        ' accepted.
        d.DataFinal2 = d.DataFinal : d.DataInicial2 = d.DataFinal
        Entidades.Validar(e)
    End Sub

End Class
