Imports Classes
Imports Ut = BLL.bllUtilizadores

Public Class UtilizadoresTests

    ''' <summary>
    ''' Builds an unsaved client with one NAC service of company TRANS and permission 2, which the
    ''' validation and permission tests build on.
    ''' </summary>
    Private Shared Function Novo() As clsUtilizadores
        Return New clsUtilizadores With {.Username = Chave("U"), .Nome = Chave("Cli "), .Particular = False, .Filial = Chave("F"),
            .Servicos = New List(Of clsClienteServico) From {New clsClienteServico With {.Servico = "NAC", .Empresa = "TRANS"}},
            .Permissoes = New List(Of PermissaoSistema) From {New PermissaoSistema With {.Permissao = 2}}}
    End Function

    Private Shared Function Erro(ByVal u As clsUtilizadores) As String
        ' Returns the failure message that Inserir produces for the given user.
        Return Falha(Sub() Ut.Inserir(u))
    End Function

    <Fact>
    Public Sub Utilizador_InsereLeDuplicaAlteraEElimina()
        Dim u = Novo()
        u.ContasTerceiros = New List(Of clsContaTerceiros) From {New clsContaTerceiros With {.Conta = "T1", .Pais = "PT"}}
        u.DiasRecolha = New List(Of UtilizadorDiaRecolha) From {New UtilizadorDiaRecolha With {.Dia = eDiasRecolha.Sexta, .DataFinal = Today}}
        ' The national insurance date is kept, but Inserir clears SeguroInternacionalData to
        ' Nothing on the passed object.
        u.Desconto_Seguro_Nacional = 5 : u.SeguroNacionalData = Today : u.SeguroInternacionalData = Today
        Ut.Inserir(u)
        Assert.Null(u.SeguroInternacionalData)
        Dim f = Ut.FichaCompleta(u.Username)
        Assert.True(f.SeguroNacionalData = Today AndAlso f.Servicos.Single().Empresa = "TRANS" AndAlso f.ContasTerceiros.Single().Conta = "T1")
        Assert.True(f.DiasRecolha.Single().Dia = eDiasRecolha.Sexta AndAlso f.Permissoes.Single().Permissao = 2)
        bllEnderecos.Inserir(New clsEnderecos With {.Cliente = u.Username, .Nome = "Destino", .Morada1 = "Rua", .CodigoPostal = "1000", .Cidade = "Lisboa", .Pais = "PT", .Telefone = "21"})
        ' Duplicating with True copies the delivery addresses and with False does not. Both copies
        ' keep the third-party accounts.
        Dim com = Ut.DuplicarConta(u.Username, Chave("U"), True)
        Dim sem = Ut.DuplicarConta(u.Username, Chave("U"), False)
        Assert.Equal("T1", Ut.FichaCompleta(sem.Username).ContasTerceiros.Single().Conta)
        Assert.Equal("Destino", bllEnderecos.Lista(com.Username).Single().Nome)
        Assert.Empty(bllEnderecos.Lista(sem.Username))
        f.Nome = "Outro"
        ' Saving with an empty services list removes the client's stored services.
        f.Servicos.Clear()
        Ut.Alterar(f, "teste")
        Assert.Empty(Ut.FichaCompleta(u.Username).Servicos)
        Assert.Contains(Ut.Lista(), Function(x) x.Username = u.Username AndAlso x.Nome = "Outro")
        f.Contacto = "Ana" : f.Telefone = "21" : f.Morada = "Rua" : f.Pais = "PT" : f.Codigo_Postal = "1000" : f.Localidade = "Lisboa" : f.Email = "a@b.pt"
        ' Validation passes once contact, phone, address, country, postal code, locality and email
        ' are filled.
        Ut.ValidarFicha(f)
        Ut.GravarNotas(u.Username, "Nota", "teste")
        ' The pickup time limit is stored as a date-time, here today at 17:00.
        Ut.AlterarUtilizadorHoraLimiteRecolha(u.Username, Today.AddHours(17), "teste")
        f = Ut.Ficha(u.Username)
        Assert.True(f.Localidade = "Lisboa" AndAlso f.Notas = "Nota" AndAlso f.HoraLimiteRecolha = Today.AddHours(17))
        Ut.Eliminar(u.Username)
        Assert.Null(Ut.Ficha(u.Username))
    End Sub

    <Fact>
    Public Sub Validar_Regras()
        Dim u = Novo()
        ' Adding an Envia service requires an Enviália agency.
        u.Servicos.Add(New clsClienteServico With {.Empresa = "Envia"})
        Assert.Contains("agência Enviália", Erro(u))
        u.AgenciaEnvialia = "2800"
        ' A Ups service then also needs a UPS account.
        u.Servicos.Add(New clsClienteServico With {.Empresa = "Ups"})
        Assert.Contains("conta UPS", Erro(u))
        u.UPS_Conta = "A" : u.ContaTerceiros = "B" : u.UPS_User = "u" : u.UPS_Pass = "p"
        ' Once the UPS data is filled, the customs fee payment must be specified.
        Assert.Contains("taxas alfandegárias", Erro(u))
        ' Mode 2 with an account is accepted, but the account is later found cleared to Nothing,
        ' so mode 2 does not keep it.
        u.PagamentoDespesasAlfandegarias = 2 : u.PagamentoDespesasAlfandegariasConta = "X"
        ' An end time of 00:00 before a start of 12:00 gives an exact message prefixed with the
        ' weekday.
        Dim dia = New UtilizadorDiaRecolha With {.Dia = eDiasRecolha.Quarta, .DataInicial = Today.AddHours(12), .DataFinal = Today}
        u.DiasRecolha = New List(Of UtilizadorDiaRecolha) From {dia}
        Assert.Equal("Quarta: Horário inválido", Erro(u))
        ' A 12:00–15:00 window with an alternative start at 13:00 and no alternative end is
        ' rejected over the alternative schedule.
        dia.DataFinal = dia.DataInicial.AddHours(3) : dia.DataInicial2 = dia.DataInicial.AddHours(1)
        Assert.Contains("alternativo", Erro(u))
        Assert.Null(u.PagamentoDespesasAlfandegariasConta)
        u.DiasRecolha = Nothing
        ' A suspended account needs a suspension reason.
        u.ContaSuspensa = True
        Assert.Contains("motivo da suspensão", Erro(u))
        u.MotivoSuspensao = "Dívida"
        ' Packing-list validation emails and their template must be set together: each missing one
        ' gives its own error.
        u.EmailsValidacaoPackingList = "a@b.pt"
        Assert.Contains("o modelo", Erro(u))
        u.EmailsValidacaoPackingList = Nothing
        u.LogisticaModeloEmailValidacaoPackingList = "M1"
        Assert.Contains("os email", Erro(u))
        u.EmailsValidacaoPackingList = "a@b.pt"
        ' With every rule satisfied, the insert goes through.
        Ut.Inserir(u)
    End Sub

    <Fact>
    Public Sub Login_EPasswords()
        Dim u = Novo()
        u.UPS_Conta = "A" : u.UPS_User = "u" : u.UPS_Pass = "p" : u.AgenciaEnvialia = "2800" : u.Conta_Faturacao = "CF" : u.Desconto_Taxa_Combustivel = 3
        Ut.Inserir(u)
        Assert.True(Ut.Reset_Password(u.Username, "um"))
        ' A wrong password returns Nothing rather than throwing.
        Assert.Null(Ut.Login(u.Username, "dois"))
        Assert.Equal("A", Ut.Login(u.Username, "um").UPS_Conta)
        Dim ext = Ut.LoginExterno(u.Username, "um")
        ' The external login keeps the name but blanks the UPS credentials, the Enviália agency
        ' and the billing account, and zeroes the fuel discount.
        Assert.True(ext.Nome = u.Nome AndAlso ext.UPS_Conta & ext.UPS_User & ext.UPS_Pass & ext.AgenciaEnvialia & ext.Conta_Faturacao = "" AndAlso ext.Desconto_Taxa_Combustivel = 0)
        ' Empty old password, missing new password and empty username each throw their own
        ' message.
        Assert.Contains("antiga", Falha(Sub() Ut.Alterar_Password(u.Username, "", "x")))
        Assert.Contains("nova", Falha(Sub() Ut.Alterar_Password(u.Username, "um", Nothing)))
        Assert.Contains("código de utilizador", Falha(Sub() Ut.Alterar_Password("", "um", "x")))
        ' A wrong old password returns False instead of throwing.
        Assert.False(Ut.Alterar_Password(u.Username, "errada", "tres"))
        Assert.True(Ut.Alterar_Password(u.Username, "um", "tres"))
        Assert.NotNull(Ut.Login(u.Username, "tres"))
        Assert.False(Ut.verSeAcessoNegadoCE(u.Username))
        ' Pins the exact formatted output of PasswordHash for a fixed input, so any change in
        ' hashing or formatting fails here.
        Assert.Equal("52-62-78-31-56-68-0F-41-79-E0-0C-CF-55-3C-3A-7F-F0-69-DE-E0", Ut.PasswordHash("um"))
    End Sub

    <Fact>
    Public Sub RegistarPedidoCliente_CriaClienteEEnviaMail()
        Dim email = Chave("novo") & "@cliente.pt"
        Dim registo = New clsRegisto_Clientes With {.Nome = "Web", .Email = email}
        bllRegisto_Clientes.Inserir(registo)
        Dim codigo = Chave("R")
        Ut.RegistarPedidoCliente(registo.ID, codigo, email, "sede", "Web", "teste")
        ' Registering the request removes the pending registration.
        Assert.Null(bllRegisto_Clientes.Ficha(registo.ID))
        Dim mail = Mails("To: " & email).Single()
        ' The mail body is Base64 after the blank line that ends the headers.
        Dim texto = Text.Encoding.UTF8.GetString(Convert.FromBase64String(mail.Substring(mail.IndexOf(vbCrLf & vbCrLf))))
        Assert.Contains("Código: " & codigo, texto)
        ' The generated password is read from the mail, and it must log in with the new code.
        Assert.NotNull(Ut.Login(codigo, Text.RegularExpressions.Regex.Match(texto, "Password: (\w+)").Groups(1).Value))
    End Sub

    <Fact>
    Public Sub TermosAlertasEInqueritos()
        Dim c = Chave("U")
        ' A new client has two active items: terms T1 and alert A1.
        Assert.Equal(2, Ut.getTermosEAlertaAtivos(c).Count)
        Assert.Equal("T1", Ut.getTermosAtivos(c).Versao)
        Ut.AceitarTermos(c)
        Assert.Null(Ut.getTermosAtivos(c))
        Assert.Equal("A1", Ut.getAlertaAtivo(c).Versao)
        Ut.AceitarAlerta(c)
        Assert.Null(Ut.getAlertaAtivo(c))
        Dim d = Chave("U")
        ' Accepting version A1 clears only the alert, so T1 stays active.
        Ut.AceitarTermoEAlerta(d, "A1")
        Assert.Equal("T1", Ut.getTermosEAlertaAtivos(d).Single().Versao)
        Assert.Contains(d, TextoPDF(Ut.GerarAceitacaoTermosEAlertas(New UtilizadorTermoEAlerta With {.Cliente = d, .Versao = "A1"})))
        Ut.RegistarResposta(d, "Satisfeito")
        ' The survey answer is stored against the client and read back.
        Assert.Equal("Satisfeito", Ut.GetSeClienteResposta(d).Single().Resposta)
    End Sub

    <Fact>
    Public Sub HistoricosPesquisasEPermissoes()
        Dim u = Novo()
        u.Conta_Faturacao = Chave("CF") : u.FaturacaoConsolidada = True
        ' FaturacaoConsolidada puts u in the consolidated billing list.
        Ut.Inserir(u)
        Dim o = Novo()
        ' o shares u's branch but has the OPER role and CE access denied.
        o.Filial = u.Filial : o.Cargo = "OPER" : o.AcessoNegadoCE = True
        Ut.Inserir(o)
        Assert.True(Ut.verSeAcessoNegadoCE(o.Username))
        Dim d = Today, cp = CartaGravada(), c = cp.Cliente
        Dim r = New Recolha With {.Filial = "sede", .Cliente = c, .Empresa = "EMP", .DataRecolhaPedida = Now, .MoradaRecolha = New clsMorada With {.Nome = "A", .Morada1 = "R", .CodigoPostal = "1000", .Cidade = "Lisboa", .Pais = "PT"},
            .Volumes = Ls(New RecolhaVolume With {.Tipo = "CX", .Peso = 1, .Volumes = 1})}
        Recolhas.Inserir(r)
        Assert.Equal(cp.CartaPorte, Ut.getHistoricoCartasPorte(c, d, d).Rows.Cast(Of DataRow).Single()("cartaporte"))
        Assert.Equal((cp.Carta_Porte, cp.Serie), Ut.getHistoricoCartasPorte2(c, d, d).Select(Function(h) (h.Carta_Porte, h.Serie)).Single())
        Assert.Empty(Ut.getHistoricoCartasPorte2(c, d.AddDays(1), d.AddDays(1)))
        ' The pickup number is filled in on r by Recolhas.Inserir.
        Assert.Equal(r.Numero, Ut.getHistoricoRecolhas(c, d, d).Rows.Cast(Of DataRow).Single()("numero"))
        Assert.Equal(u.Nome, Ut.Pesquisa_Nome(u.Username).Descricao)
        Assert.Equal(u.Username, Ut.Pesquisa_Nome_Conta_Faturacao(u.Conta_Faturacao).Codigo)
        ' Only u is listed for the branch, so the OPER user o is excluded from the client list.
        Assert.Equal({u.Username}, Ut.ListaClientesFilia(u.Filial))
        Assert.Contains(Ut.listaClientesSimples(), Function(s) s.Codigo = u.Username)
        ' A partial name matches through a substring search.
        Assert.Equal(u.Username, Ut.PesquisaClientesNome(u.Nome.Substring(4)).Single().Codigo)
        Assert.Equal(o.Username, Ut.ListaSimplesCargo("OPER", o.Filial).Single().Codigo)
        Assert.Contains(u.Username, Ut.getFaturacaoConsolidadeUsers())
        Assert.NotEmpty(Ut.getCarregarAvisoExtendAreaUtilizador("9970-999", "PT", "Qualquer"))
        Assert.NotEmpty(Ut.getPermissoesSistema())
        Ut.Reset_Password(u.Username, "pw")
        ' TemPermisssao reads UtilizadorAtual, which is shared state, so it is reset to Nothing
        ' afterwards. With no current user, every check is False.
        Ut.UtilizadorAtual = Ut.Login(u.Username, "pw")
        Assert.True(Ut.TemPermisssao(2))
        Assert.False(Ut.TemPermisssao(3))
        Ut.UtilizadorAtual = Nothing
        Assert.False(Ut.TemPermisssao(2))
    End Sub

End Class
