Imports Classes
Imports B = BLL.bllCartas_Porte

Public Class CartasPorteTests

    ''' <summary>
    ''' Saves one two-package note and checks that every lookup, list, history and count path finds
    ''' the same note.
    ''' </summary>
    <Fact>
    Sub InserirEmCasa_LeiturasEHistoricos()
        Dim cliente = NovoCliente()
        Dim cp = NovaCarta(cliente, NovoServico(), 2)
        B.Inserir(cp)
        ' CartaPorte is the series followed by the number, both of which Inserir assigns.
        Assert.Equal(cp.Serie & cp.Carta_Porte, cp.CartaPorte)
        Dim lida = B.Ficha(cp.ID)
        ' Two 2 kg packages give 4 kg, and the destination branch is the "sede" that NovoCliente
        ' gives the client.
        Assert.Equal(cp.CartaPorte, lida.CartaPorte) : Assert.Equal(2, lida.Pacotes.Count) : Assert.Equal(4D, lida.Total_Kgs) : Assert.Equal("sede", lida.FilialDestino)
        Assert.Equal(cp.ID, B.FichaNumero(cp.CartaPorte).ID)
        Dim f2 = B.Ficha2(cp.CartaPorte)
        ' A new note carries exactly one state, "Aberta".
        Assert.Equal("Aberta", f2.Estados.Single().Estado)
        ' An unknown number makes Ficha2 return Nothing instead of throwing.
        Assert.Null(B.Ficha2(Chave("NAO")))
        Assert.Equal(cp.ID, B.getCartaPorteID(cliente.Username, cp.CartaPorte))
        Assert.Equal("sede", B.Ver_Filial_AWB(cp.CartaPorte))
        ' The count of 1 holds because the client was created for this test alone.
        Assert.Equal(1, B.Numero_CP_Abertas(cliente.Username))
        Assert.Equal(cp.CartaPorte, B.Abertas(cliente.Username).Rows(0)("cartaporte"))
        Assert.Contains(B.Lista(), Function(x) x.ID = cp.ID)
        Assert.Contains(cp.CartaPorte, B.Historico(Today, Today).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("cartaporte"))))
        ' With the extra arguments 2 and 1, Historico returns no rows for a client that has one
        ' note.
        Assert.Equal(1, B.Historico(cliente.Username, Today, Today).Rows.Count) : Assert.Empty(B.Historico(cliente.Username, Today, Today, 2, 1).Rows)
        Assert.Equal(cp.ID, B.Lista(New List(Of String) From {cp.CartaPorte}).Single().ID)
        Assert.Equal(cp.ID, B.Pesquisa(New PesquisaCartasPorte With {.Cliente = cliente.Username, .Referencia = cp.ReferenciaCliente}).Single().ID)
        ' The text from ProximoNumero, from its third character on, is a number above the one just
        ' used.
        Assert.True(CInt(B.ProximoNumero().Substring(2)) > cp.Carta_Porte)
        Dim outra = CartaGravada(cliente)
        Assert.NotEqual(cp.Carta_Porte, outra.Carta_Porte)
        ' Eliminar removes the note by number and series, after which Ficha finds nothing.
        B.Eliminar(outra.Carta_Porte, outra.Serie)
        Assert.Null(B.Ficha(outra.Carta_Porte, outra.Serie))
    End Sub

    ''' <summary>
    ''' A client named "a0076" sending on "B2C" has the note stored under "CTT19B2C". That service
    ''' is created first so that it exists.
    ''' </summary>
    <Fact>
    Sub A0076B2C_PassaACTT19B2C()
        NovoServico(, "CTT19B2C")
        Dim cp = NovaCarta(NovoCliente(Sub(u) u.Username = "a0076"), New clsServicos With {.Servico = "B2C"})
        B.Inserir(cp)
        Assert.Equal("CTT19B2C", B.Ficha(cp.Carta_Porte, cp.Serie).Servico)
    End Sub

    <Fact>
    Sub ConverterServico_CodigoPostalInternoPassaAoServicoInterno()
        ' The entity is saved so that both clients can point to it through Entidade, together with
        ' ConverterInterno.
        Dim e As New Entidade With {.Codigo = Chave("E"), .Nome = "E", .Particular = False, .Tipo = TiposEntidade.Potencial, .ContasExternas = New clsCliente, .Servicos = New List(Of clsClienteServico)}
        Entidades.Gravar(e)
        Dim k = Chave("1")
        Dim c = NovoCliente(Sub(u)
                                u.ConverterInterno = True : u.Entidade = e.ID
                            End Sub)
        Dim cES = NovoCliente(Sub(u)
                                  u.ConverterInterno = True : u.Entidade = e.ID : u.Codigo_Postal = k
                              End Sub)
        ' The internal service that s switches to is another fresh service.
        Dim s = NovoServico(), interno = NovoServico().Servico
        s.ServicoInterno = interno : bllServicos.Alterar(s)
        ' One entry for the recipient's code, two for an ambiguous code, and the sender's code on route ES.
        Dim cps = {NovaCarta(c, s), NovaCarta(c, s), NovaCarta(cES, s)}
        ' The two destination codes are distinct per note, and the third note's sender code
        ' matches the ES-route client's postal code.
        cps(0).CodigoPostalDestinatario = Chave("4") : cps(1).CodigoPostalDestinatario = Chave("4") : cps(2).CodigoPostalRemetente = k
        Dim i = Function(cod As String, loc As String, rota As String) New CodigoPostalInterno With {.CodigoPostal = cod, .Localidade = loc, .Filial = "PRT", .Rota = rota}
        ' The first note's code gets one internal entry, the second note's code gets two (PORTO
        ' and GAIA), and k gets one entry on route "ES".
        bllCodigos_Postais.GravarInternos({i(cps(0).CodigoPostalDestinatario, "PORTO", Nothing), i(cps(1).CodigoPostalDestinatario, "PORTO", Nothing),
            i(cps(1).CodigoPostalDestinatario, "GAIA", Nothing), i(k, "LISBOA", "ES")}.ToList())
        ' Clears a private static cache by reflection so that the route-ES entry just written is
        ' seen.
        GetType(bllCodigos_Postais).GetField("CodigosPostaisInternosRotaES", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        Dim lidas = cps.Select(Function(cp)
                                   cp.NomeRemetente = c.Nome
                                   B.Inserir(cp)
                                   Dim lida = B.Ficha(cp.ID)
                                   Return lida.Servico & "/" & lida.FilialDestino & "/" & lida.ServicoFaturacao
                               End Function).ToList()
        ' A code with one entry, or a sender on route ES, switches to the internal service with
        ' branch PRT and bills under the original. An ambiguous code leaves the service and the
        ' "sede" branch as they were, with an empty ServicoFaturacao.
        Assert.Equal({interno & "/PRT/" & s.Servico, s.Servico & "/sede/", interno & "/PRT/" & s.Servico}, lidas)
    End Sub

    <Fact>
    Sub Alterar_AbertaFechadaExportada()
        Dim cp = CartaGravada()
        cp.NomeDestinatario = "Outro Nome" : cp.Pacotes.Add(New clsCP_Pacotes With {.Descricao = "Saco", .Peso = 1})
        B.Alterar(cp, "op1")
        Dim lida = B.Ficha(cp.Carta_Porte, cp.Serie)
        ' Adding a 1 kg package to the stored 2 kg gives 3 kg.
        Assert.Equal("Outro Nome", lida.NomeDestinatario) : Assert.Equal(2, lida.Pacotes.Count) : Assert.Equal(3D, lida.Total_Kgs)
        ' One Alterar writes exactly one log entry, which carries the operator passed in.
        Assert.Equal("op1", B.getCartaPorteLogs(cp.Serie, cp.Carta_Porte).Single().Operador)
        Assert.Equal("Alterada", B.getCartaPorteLogs(New Guid(cp.ID)).Single().Descricao)
        lida.Servico = NovoServico().Servico
        ' The new service is stored when True is passed as the fourth argument.
        B.Alterar(lida, "op1", , True)
        Assert.Equal(lida.Servico, B.Ficha(cp.ID).Servico)
        ' After Fechar_Dia the note is closed, yet Alterar still accepts the next edit.
        B.Fechar_Dia(cp.Cliente, "op2")
        lida = B.Ficha(cp.ID) : lida.NomeDestinatario = "Fechada"
        B.Alterar(lida, "op1")
        Assert.Equal("Fechada", B.Ficha(cp.ID).NomeDestinatario)
        ' Setting Num_Carta_Porte_Ext on the object passed is enough for Alterar to refuse with
        ' "já foi exportada".
        lida.Num_Carta_Porte_Ext = "X1"
        Assert.Contains("já foi exportada", Erro(Sub() B.Alterar(lida, "op1")))
    End Sub

    <Fact>
    Sub Anular_LocalClienteEPedido()
        Dim cp = CartaGravada()
        ' Anular works only when the client matches; the same call with "OUTRO" reports "não foi
        ' encontrada".
        B.Anular(cp.Carta_Porte, cp.Serie, cp.Cliente, "op")
        Assert.Equal("Anulada", B.Ficha(cp.ID).Estado)
        Assert.Contains("não foi encontrada", Erro(Sub() B.Anular(cp.Carta_Porte, cp.Serie, "OUTRO", "op")))
        Dim c2 = CartaGravada()
        ' The note is found by number here because the Guid is Nothing. A second call by ID on the
        ' now-annulled note is refused.
        B.AnularCPCliente(Nothing, c2.CartaPorte, c2.Cliente)
        Assert.Equal("Anulada", B.Ficha(c2.ID).Estado)
        Assert.Contains("não pode ser anulada", Erro(Sub() B.AnularCPCliente(New Guid(c2.ID), Nothing, c2.Cliente)))
        Dim c3 = CartaGravada()
        ' A request only logs "Pedido de anulação"; an unknown Guid throws.
        B.PedidoAnulacaoCartaPorteCliente(New Guid(c3.ID), c3.Cliente)
        Assert.Equal("Pedido de anulação", B.getCartaPorteLogs(New Guid(c3.ID)).Single().Descricao)
        Assert.ThrowsAny(Of Exception)(Sub() B.PedidoAnulacaoCartaPorteCliente(Guid.NewGuid(), c3.Cliente))
    End Sub

    <Fact>
    Sub Duplicar_RegraDoPagamento()
        Dim cp = CartaGravada(NovoCliente(Sub(u)
                                              u.PagamentoPortes = PagamentoPortesTipo.Cliente : u.ContaTerceiros = "DEF"
                                          End Sub))
        cp.PagamentoPortes = PagamentoPortesTipo.Conta : cp.ContaTerceiros = "K1"
        ' Duplicar changes the object it is given: it clears the number, series and user, and
        ' keeps the third-party account K1 under Conta.
        B.Duplicar(cp)
        Assert.Equal(0, cp.Carta_Porte) : Assert.Equal("", cp.Serie) : Assert.Null(cp.Utilizador) : Assert.Equal("K1", cp.ContaTerceiros)
        cp.PagamentoPortes = PagamentoPortesTipo.Transportado : cp.ContaTerceiros = "T9"
        ' Under Transportado the given account T9 is kept.
        Assert.Equal("T9", B.Duplicar(cp).ContaTerceiros)
        cp.ContaTerceiros = "Y6W565"
        ' With this account the copy falls back to the client's own DEF, and cp.PagamentoPortes
        ' becomes Cliente as well.
        Assert.Equal("DEF", B.Duplicar(cp).ContaTerceiros) : Assert.Equal(PagamentoPortesTipo.Cliente, cp.PagamentoPortes)
        ' Nothing yields a new note in state "Aberta".
        Assert.Equal("Aberta", B.Duplicar(Nothing).Estado)
    End Sub

    <Fact>
    Sub Etiquetas_FolhasEFechoDoDia()
        Dim cp = CartaGravada(, 2)
        ' The A4 labels come one per package, so two packages give two files.
        Dim etiquetas = B.Carta_Porte_Etiqueta(cp.Carta_Porte, cp.Serie, FormatoEtiqueta.A4, 1)
        Assert.Equal(2, etiquetas.Count) : Assert.Contains(cp.CartaPorte, TextoPDF(etiquetas(1)))
        Assert.Equal(2, B.Carta_Porte_Etiqueta(cp.Cliente, cp.Carta_Porte, cp.Serie, FormatoEtiqueta.A4, 1).Count)
        Assert.Contains("Porto", TextoPDF(B.Carta_Porte_Etiqueta_ID(cp.ID, FormatoEtiqueta.Termica, 1)(0)))
        ' Another client's name returns no labels instead of throwing.
        Assert.Empty(B.Carta_Porte_Etiqueta_ID("OUTRO", cp.ID, FormatoEtiqueta.A4, 1))
        Assert.Contains(cp.CartaPorte, TextoPDF(B.Carta_Porte_Etiqueta_Resumo(cp.ID)))
        Assert.Contains(cp.CartaPorte, TextoPDF(B.Carta_Porte_Etiqueta_Resumo_2(cp.Carta_Porte, cp.Serie)))
        Assert.Contains(cp.CartaPorte, TextoPDF(B.Carregar_Guia(New List(Of String) From {cp.CartaPorte})))
        ' Before any delivery is registered, both courier reports fail.
        Assert.Contains("entregas para o estafeta", Erro(Sub() B.getEstafetaEntregas(Chave("E"))))
        Assert.ThrowsAny(Of Exception)(Sub() B.getEstafetaEntregasTodasDia(Chave("E"), Today))
        B.Fechar_Dia(cp.Cliente, "op")
        Assert.Equal("Fechada", B.Ficha(cp.ID).Estado)
        Assert.Equal(cp.CartaPorte, B.Fecho_Dia(cp.Cliente, Today).Rows.Cast(Of DataRow).Single()("cartaporte"))
        Assert.Contains(cp.CartaPorte, TextoPDF(B.FechoDiaReport(Today, bllUtilizadores.FichaCompleta(cp.Cliente))))
        Dim est = Chave("E"), ontem = Today.AddDays(-1)
        ' The delivery is dated yesterday, so the report for yesterday finds it and the one for
        ' today still throws.
        B.RegistarEntregas({New RegistoEntrega With {.CartaPorte = cp.CartaPorte, .Estafeta = est, .Data = ontem}}.ToList())
        Assert.Contains(cp.CartaPorte, TextoPDF(B.getEstafetaEntregas(est)))
        Assert.Contains(cp.CartaPorte, TextoPDF(B.getEstafetaEntregasTodasDia(est, ontem)))
        Assert.ThrowsAny(Of Exception)(Sub() B.getEstafetaEntregasTodasDia(est, Today))
    End Sub

    <Fact>
    Sub Avisos_ZonaExtendidaERedur()
        ' Code 9970-999 is flagged whatever the locality.
        Assert.True(B.getSeZonaExtentidaUPS("9970-999", "Qualquer", "PT"))
        Assert.False(B.getSeZonaExtentidaUPS("4000-001", "Porto", "PT"))
        ' A destination in that zone gives exactly one warning, starting "Destino: ".
        Dim avisos = B.getCartasPorteAvisosExtras("C1", "S1", "1000-001", "Lisboa", "PT", "9970-999", "Lajes", "PT", "PKG")
        Assert.StartsWith("Destino: ", avisos.Single())
        Assert.Empty(B.getCartasPorteAvisosRedur("28001", "ES"))
        Dim k = Chave("R")
        ' The row is added with SQL's || concatenation.
        Sql("INSERT INTO avisos_redur VALUES ('ES', @p0, 'Zona Redur ' || @p0)", k)
        ' The lookup uses country "es" in lower case and code k with "-9" appended, and still
        ' finds the row stored as 'ES' and k.
        Assert.Equal({"Zona Redur " & k}, B.getCartasPorteAvisosRedur(k & "-9", "es"))
    End Sub

End Class
