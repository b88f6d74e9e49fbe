Imports Classes

Friend Module TestesB
    Function Falha(ByVal accao As Action) As String
        Return Assert.Throws(Of Exception)(accao).Message
    End Function
End Module

Public Class EntidadesTests

    Private Shared Function Nova() As Entidade
        Return New Entidade With {.Codigo = Chave("E"), .Nome = Chave("Ent "), .Particular = False, .Tipo = TiposEntidade.Potencial,
            .ContasExternas = New clsCliente, .Servicos = New List(Of clsClienteServico)}
    End Function

    Private Shared Function Dia(ParamArray h() As Integer) As List(Of UtilizadorDiaRecolha)
        Dim x = h.Concat({0, 0}).Select(Function(i) If(i = 0, New Date?, Date.Today.AddHours(i))).ToList()
        Return New List(Of UtilizadorDiaRecolha) From {New UtilizadorDiaRecolha With {.Dia = eDiasRecolha.Segunda, .DataInicial = x(0), .DataFinal = x(1), .DataInicial2 = x(2), .DataFinal2 = x(3)}}
    End Function

    Private Shared Function Erro(ByVal e As Entidade) As String
        Return Falha(Sub() Entidades.Validar(e))
    End Function

    <Fact>
    Public Sub EntidadeEContactos_GravaLeListaEElimina()
        Dim e = Nova()
        e.AreaNegocio = Entidades.AreasNegocio().First()
        e.Situacao = Entidades.getListaSituacoes().First()
        e.MetodoEntrada = Entidades.getMetodosEntrada().First().Descricao
        e.Servicos.Add(New clsClienteServico With {.Servico = "NAC", .Empresa = "ENVIA"})
        e.ContasExternas = New clsCliente With {.EnvialiaAgencia = "2800", .EnvialiaCodigoCliente = "123"}
        e.DiasRecolha = Dia(9, 12, 14, 18)
        e.Morada = New EntidadeMorada With {.Morada = New clsMorada With {.Cidade = "Porto"}}
        Entidades.Gravar(e)
        Dim f = Entidades.Ficha(e.ID.Value)
        Assert.True(f.ContasExternas.EnvialiaCodigoCliente = "123" AndAlso f.Servicos.Single().Empresa = "ENVIA" AndAlso f.Morada.Morada.Cidade = "Porto")
        Assert.Equal(Date.Today.AddHours(14), f.DiasRecolha.Single().DataInicial2.Value)
        f.Nome = "Alterada"
        Entidades.Gravar(f)
        Assert.Equal("Alterada", Entidades.Ficha(e.Codigo).Nome)
        Assert.Contains(Entidades.Lista(TiposEntidade.Potencial), Function(x) x.ID = e.ID)
        Assert.Contains(Entidades.ListaExtra(Nothing), Function(x) x.ID = e.ID.Value)
        Dim ex = Falha(Sub() Entidades.GravarMorada(New EntidadeMorada))
        Assert.True(ex.Contains("tipo do contacto") AndAlso ex.Contains("descrição do contacto"))
        Dim m = New EntidadeMorada With {.Entidade = e.ID, .Tipo = "Faturação", .Descricao = "A", .Morada = New clsMorada With {.Email = "c@x.pt"}}
        Entidades.GravarMorada(m)
        m.Descricao = "B"
        Entidades.GravarMorada(m)
        Dim lida = Entidades.getMorada(New EntidadeMorada With {.Entidade = e.ID, .Tipo = "Faturação"})
        Assert.True(lida.Descricao = "B" AndAlso lida.Morada.Email = "c@x.pt")
        Entidades.EliminarMorada(m)
        Assert.Null(Entidades.getMorada(m))
        Entidades.Eliminar(e.ID.Value, "teste")
        Assert.Null(Entidades.Ficha(e.ID.Value))
    End Sub

    <Fact>
    Public Sub Anexos_CopiaParaAPastaERegista()
        Assert.Equal("Anexo inválido", Falha(Sub() Entidades.InserirAnexo(Nothing)))
        Assert.Equal("Entidade inválida", Falha(Sub() Entidades.InserirAnexo(New EntidadeAnexo)))
        Dim e = Nova()
        Entidades.Gravar(e)
        Assert.Contains("não foi encontrado", Falha(Sub() Entidades.InserirAnexo(New EntidadeAnexo With {.Entidade = e.ID, .Caminho = "/nao/ha.pdf"})))
        If String.IsNullOrEmpty(bllConfiguracao.Parametros.PastaTabelas) Then
            bllConfiguracao.Eliminar("PastaTabelas")
            bllConfiguracao.Inserir(New clsConfiguracao With {.Propriedade = "PastaTabelas", .Valor = "/tmp/transportes-tabelas"})
        End If
        IO.Directory.CreateDirectory(bllConfiguracao.Parametros.PastaTabelas)
        Dim origem = IO.Path.GetTempFileName()
        IO.File.WriteAllText(origem, "conteudo")
        Dim a = New EntidadeAnexo With {.Entidade = e.ID, .Caminho = origem}
        Entidades.InserirAnexo(a)
        Assert.Equal(IO.Path.GetFileName(origem), a.Nome)
        Assert.Equal("conteudo", IO.File.ReadAllText(a.Caminho))
        Assert.StartsWith(bllConfiguracao.Parametros.PastaTabelas, a.Caminho)
        Entidades.EliminarAnexo(a)
        Assert.False(IO.File.Exists(a.Caminho))
    End Sub

    <Fact>
    Public Sub Registo_ValidaPorOrdemEConverteEmCliente()
        Dim r = New Entidade With {.Particular = True, .Morada = New EntidadeMorada With {.Morada = New clsMorada}}
        Dim m = r.Morada.Morada
        For Each passo In New(String, Action)() {("nome.", Sub() r.Nome = Chave("Reg ")), ("contacto.", Sub() m.Contacto = "Ana"),
                ("telefone.", Sub() m.Telefone = "21"), ("o morada.", Sub() m.Morada1 = "Rua B"), ("país.", Sub() m.Pais = "PT"),
                ("código postal.", Sub() m.CodigoPostal = "1000-001"), ("localidade.", Sub() m.Cidade = "Lisboa"), ("email.", Sub() m.Email = "a@b.pt"), ("NIF.", Sub() r.NIF = "500")}
            Assert.EndsWith(passo.Item1, Falha(Sub() Entidades.InserirRegisto(r)))
            passo.Item2()
        Next
        Assert.True(Entidades.InserirRegisto(r))
        Dim codigo = Chave("E")
        Entidades.ConverterRegisto(r.ID.Value, codigo, "sede")
        Assert.Equal(TiposEntidade.Potencial, Entidades.Ficha(codigo).Tipo)
        Entidades.PedidoConversaoCliente(r.ID.Value, "teste")
        Assert.True(Entidades.ExistePedidoConversaoCliente())
        Dim pedidos = Function() Entidades.ListaPedidoConversaoCliente().Rows.Cast(Of DataRow).Where(Function(x) x("codigo").Equals(codigo))
        Assert.Single(pedidos())
        Dim cliente = Chave("C")
        Entidades.ConverterCliente(r.ID.Value, cliente, "teste")
        Assert.Equal("Lisboa", bllUtilizadores.FichaCompleta(cliente).Localidade)
        Assert.Contains(Entidades.ListaEntidadesApoioCliente(), Function(x) x.Codigo = codigo)
        Assert.Empty(pedidos())
    End Sub

    <Fact>
    Public Sub Validar_Regras()
        Dim ex = Erro(New Entidade)
        Assert.True(ex.Contains("código") AndAlso ex.Contains("empresarial ou particular"))
        Dim e = Nova()
        e.EnvioFaturaAutomaticaEmails = "a@b.pt;mau"
        Assert.Contains("mau", Erro(e))
        e.EnvioFaturaAutomaticaEmails = "a@b.pt;c@d.pt"
        e.Servicos.Add(New clsClienteServico With {.Empresa = "envia"})
        Assert.Contains("agência Enviália", Erro(e))
        e.ContasExternas.EnvialiaAgencia = "2800"
        Assert.Contains("conta Enviália", Erro(e))
        e.ContasExternas.EnvialiaCodigoCliente = "1"
        e.Servicos.Add(New clsClienteServico With {.Empresa = "ups"})
        Assert.Contains("conta UPS", Erro(e))
        e.ContasExternas = New clsCliente With {.EnvialiaAgencia = "1", .EnvialiaCodigoCliente = "1", .UPSConta = "A", .UPSPagamentoPortesConta = "B", .UPSUser = "u", .UPSPass = "p"}
        Assert.Contains("taxas alfandegárias", Erro(e))
        e.ContasExternas.UPSPagamentoDespesasAlfandegariasConta = "C"
        e.ContasExternas.UPSPagamentoDespesasAlfandegarias = clsCliente.eUPSPagamentoDespesasAlfandegarias.CobradoNoDestino
        Entidades.Validar(e)
        Assert.Null(e.ContasExternas.UPSPagamentoDespesasAlfandegariasConta)
        Dim p = Nova()
        p.ContasExternas = New clsCliente With {.UPSPagamentoPortes = clsCliente.eUPSPagamentoPortes.Particular, .UPSUser = ""}
        Assert.Contains("pagamento dos portes", Erro(p))
        p.ContasExternas.UPSPagamentoPortesConta = "X"
        Entidades.Validar(p)
        Assert.Null(p.ContasExternas.UPSUser)
        For Each h In {({12, 9}, "Segunda: Horário inválido"), ({9, 12, 14}, "alternativo"), ({9, 12, 8, 13}, "alternativo")}
            p.DiasRecolha = Dia(h.Item1)
            Assert.Contains(h.Item2, Erro(p))
        Next
        p.DiasRecolha = Dia(9, 12, 12, 18)
        Entidades.Validar(p)
    End Sub

End Class
