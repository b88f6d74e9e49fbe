Imports Classes
Imports B = BLL.bllCartas_Porte

''' <summary>
''' Back-office tests of the note service: cash on delivery, signed documents, invoicing, alerts,
''' exports, follow-up, insurance, delivery proof, tracking and notifications.
''' </summary>
Public Class CartasPorteBackOfficeTests

    ''' <summary>
    ''' Makes a note for a new client and for a new service unless one is given, and lets the caller
    ''' change it before the insert. It returns the copy read back through Ficha, so ID and
    ''' CartaPorte hold the values that were stored.
    ''' </summary>
    Private Shared Function Carta(Optional ByVal ajustar As Action(Of clsCartas_Porte) = Nothing, Optional ByVal Servico As clsServicos = Nothing) As clsCartas_Porte
        Dim cp = NovaCarta(NovoCliente(), If(Servico, NovoServico()))
        If ajustar IsNot Nothing Then ajustar(cp)
        B.Inserir(cp)
        Return B.Ficha(cp.Carta_Porte, cp.Serie)
    End Function

    ''' <summary>
    ''' Builds an extra cost. Valor defaults to 1, so only the value check needs another figure.
    ''' </summary>
    Private Shared Function Ex(ByVal id As Guid?, ByVal extra As String, ByVal d As String, Optional ByVal v As Decimal = 1) As CartaPorteExtra
        Return New CartaPorteExtra With {.CartaPorte = id, .Extra = extra, .Descricao = d, .Valor = v}
    End Function

    ''' <summary>
    ''' Turns a note into cash on delivery with a value of 25.
    ''' </summary>
    Private Shared ReadOnly COD As Action(Of clsCartas_Porte) = Sub(c)
                                                                   c.Contra_Reembolso = True
                                                                   c.Valor = 25
                                                               End Sub

    <Fact>
    Public Sub ContraReembolso()
        Dim cp = Carta(COD)
        Dim outra = Carta(COD)
        ' The COD amount given here, 30, is what the open list shows, not the note's own 25.
        B.AdicionarCartaPorteCOD(cp.Serie, cp.Carta_Porte, 30, "op")
        ' Both notes are COD, and the annulled one must drop out of the open list.
        B.AnularCartaPorteCOD(outra.Serie, outra.Carta_Porte, "op")
        Dim linha = B.Ver_Cartas_Portes_CODs_Abertas("").Single(Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Equal(30D, linha.Valor)
        Assert.DoesNotContain(B.Ver_Cartas_Portes_CODs_Abertas(""), Function(x) x.CartaPorte = outra.CartaPorte)
        ' A new COD line is unsigned, so it shows in the missing-signature list until
        ' Alterar_Carta_Porte_CODs marks it signed.
        Assert.Contains(B.Ver_Cartas_Portes_CODs_Falta_Assinatura(""), Function(x) x.CartaPorte = cp.CartaPorte)
        B.Alterar_Carta_Porte_CODs(New clsCarta_Porte_CODs With {.ID = linha.ID, .Assinado = True, .Observacoes = "ok"})
        Assert.DoesNotContain(B.Ver_Cartas_Portes_CODs_Falta_Assinatura(""), Function(x) x.CartaPorte = cp.CartaPorte)
        ' The export variants return a DataTable, which is filtered with a DataTable.Select
        ' expression on the note number.
        Assert.Empty(B.Ver_Cartas_Portes_CODs_Falta_Assinatura_Exportar("").Select("cartaporte = '" & cp.CartaPorte & "'"))
        Assert.Single(B.Ver_Cartas_Portes_CODs_Abertas_Exportar("").Select("cartaporte = '" & cp.CartaPorte & "'"))
        ' Each register call returns a batch key, and Ver_Cartas_Portes_CODs_Cartas lists the
        ' notes in that batch. After both calls the line is no longer open.
        Dim email = B.RegistarEmailCartasPortesCODs({linha}.ToList())
        Dim envio = B.Registar_Envio_Cartas_Portes_CODs({linha}.ToList())
        Assert.Equal(cp.CartaPorte, B.Ver_Cartas_Portes_CODs_Cartas(envio).Rows(0)("cartaporte"))
        Assert.Equal(1, B.Ver_Cartas_Portes_CODs_Cartas(email).Rows.Count)
        Assert.DoesNotContain(B.Ver_Cartas_Portes_CODs_Abertas(""), Function(x) x.CartaPorte = cp.CartaPorte)

        Dim estafeta = Chave("E")
        ' A delivery by a courier puts the COD amount, 30, on that courier's day list. The note
        ' number must also appear in the guide PDF for that courier and in the guide PDF for all
        ' couriers.
        B.RegistarEntregas({New RegistoEntrega With {.CartaPorte = cp.CartaPorte, .Estafeta = estafeta, .Data = Now}}.ToList())
        Assert.Equal(30D, B.ListaEntregasCOD(estafeta, Today).Single().Valor)
        Assert.Contains(cp.CartaPorte, TextoPDF(B.GerarGuiaEntregasCOD(estafeta, Today)))
        Assert.Contains(cp.CartaPorte, TextoPDF(B.GerarGuiaEntregasCODTodos(Today)))
    End Sub

    <Fact>
    Public Sub getCartasPorteCOD_FiltraPelaFilialDoUtilizador()
        Dim filial = Chave("F")
        Dim cp = Carta(Sub(c)
                           COD(c)
                           c.FilialDestino = filial
                       End Sub)
        ' The current user is shared state. It is swapped here to set the branch and put back in
        ' Finally so that later tests are not affected.
        Dim atual = bllUtilizadores.UtilizadorAtual
        Try
            Dim ver = Function(f As String)
                          bllUtilizadores.UtilizadorAtual = New clsUtilizadores With {.Filial = f}
                          Return B.getCartasPorteCOD()
                      End Function
            ' "sede" includes this note, the note's own branch returns only this note, and another
            ' branch gets an empty table that still has the Filial column.
            Assert.Single(ver("sede").Select("cartaporte = '" & cp.CartaPorte & "'"))
            Assert.Equal(cp.CartaPorte, ver(filial).Rows.Cast(Of DataRow).Single()("cartaporte"))
            Dim nenhuma = ver(Chave("F"))
            Assert.Equal(0, nenhuma.Rows.Count)
            Assert.True(nenhuma.Columns.Contains("Filial"))
        Finally
            bllUtilizadores.UtilizadorAtual = atual
        End Try
    End Sub

    <Fact>
    Public Sub DocumentosAssinados()
        Dim cp = Carta()
        ' The other note asks for a document and is then annulled, so it must not be among the
        ' open documents.
        Dim outra = Carta(Sub(c) c.Pedido_Documento = True)
        B.AdicionarCartaPorteDAC(cp.Serie, cp.Carta_Porte, "op")
        B.AnularCartaPorteDAC(outra.Serie, outra.Carta_Porte, "op")
        Dim linha = B.Ver_Cartas_Portes_DACs_Abertas("").Single(Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.DoesNotContain(B.Ver_Cartas_Portes_DACs_Abertas(""), Function(x) x.CartaPorte = outra.CartaPorte)
        Assert.Contains(B.Ver_Cartas_Portes_DACs_Falta_Assinatura(""), Function(x) x.ID = linha.ID)
        ' Signing stores the URL, which comes back in the sent batch and in the client's daily
        ' update list.
        B.Alterar_Carta_Porte_DACs(New clsCarta_Porte_DACs With {.ID = linha.ID, .Assinado = True, .URL = "http://dac/" & cp.CartaPorte})
        Assert.DoesNotContain(B.Ver_Cartas_Portes_DACs_Falta_Assinatura(""), Function(x) x.ID = linha.ID)
        Assert.Single(B.Ver_Cartas_Portes_DACs_Abertas_Exportar("").Select("cartaporte = '" & cp.CartaPorte & "'"))
        ' After sending, the line is no longer open.
        Dim envio = B.Registar_Envio_Cartas_Portes_DACs({linha}.ToList())
        Assert.Equal("http://dac/" & cp.CartaPorte, B.Ver_Cartas_Portes_DACs_Cartas(envio).Rows(0)("url"))
        Assert.DoesNotContain(B.Ver_Cartas_Portes_DACs_Abertas(""), Function(x) x.ID = linha.ID)
        Assert.Contains(B.ListaAtualizacaoDACs(cp.Cliente, Today), Function(x) x.URL = "http://dac/" & cp.CartaPorte)
    End Sub

    <Fact>
    Public Sub Faturacao()
        Dim cp = Carta()
        ' The annulled note must be left out of today's notes to invoice.
        Dim anulada = Carta()
        Dim id = Guid.Parse(cp.ID)
        B.Anular(anulada.Carta_Porte, anulada.Serie, anulada.Cliente, "op")
        Assert.Contains(cp.CartaPorte, B.Cartas_Porte_Faturar(Today))
        Assert.DoesNotContain(anulada.CartaPorte, B.Cartas_Porte_Faturar(Today))
        Assert.Equal(cp.ID, B.Lista_Faturacao(Ls(cp.CartaPorte)).Single().ID)
        Assert.Contains(B.Lista_Faturacao(Today, Today), Function(x) x.ID = cp.ID)
        ' Once invoiced, a note leaves the list to invoice.
        B.RegistarFaturacao({cp}.ToList())
        Assert.DoesNotContain(cp.CartaPorte, B.Cartas_Porte_Faturar(Today))
        ' Of the numbers given, only the annulled one comes back.
        Assert.Equal({anulada.CartaPorte}, B.verCartasPorteAnulasFaturacao(Ls(cp.CartaPorte, anulada.CartaPorte)))

        ' After this call the note shows in the invoicing-error list with these observations, and
        ' "SF" becomes its ServicoFaturacao, as checked further down. Marking the error verified
        ' removes it from that list.
        B.AlterarObservacoes(cp.CartaPorte, "preço errado", True, False, "SF", "op")
        Dim erro = B.ver_Cartas_Porte_Erro_Faturacao().Single(Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Equal("preço errado", erro.Observacoes)
        B.Registar_Cartas_Porte_Erro_Faturacao_Verificado(erro)
        Assert.DoesNotContain(B.ver_Cartas_Porte_Erro_Faturacao(), Function(x) x.CartaPorte = cp.CartaPorte)

        B.RegistarPrecoManual(id, 12.5D, 8, 1, "op")
        Assert.Contains(B.getExtras(), Function(x) x.Extra = "COD")
        Dim extra = Ex(id, "COD", "Cobrança manual", 3)
        ' Inserting and then deleting the extra leaves a log line naming the deleted extra's
        ' description.
        B.InserirCartaorteCustoExtra(extra, "op")
        B.EliminarCartaPorteCustoExtra(extra, "op")
        Dim servico = NovoServico()
        Dim cliente = NovoCliente()
        ' The service, client and external company changes are all read back from one Ficha below.
        B.AlterarServico(cp.Carta_Porte, cp.Serie, servico.Servico, "op")
        B.AlterarCartaPorteCliente(id, cliente.Username, "op")
        B.AlterarCartaPorteEmpresa(New CartaPorteEmpresa With {.CartaPorte = id, .Empresa_Externa = "ups", .Num_Carta_Porte_Ext = Chave("1Z")}, "op")
        Dim ficha = B.Ficha(cp.ID)
        Assert.Equal({servico.Servico, cliente.Username, "ups", "SF"}, {ficha.Servico, ficha.Cliente, ficha.Empresa_Externa, ficha.ServicoFaturacao})
        Assert.Contains(B.getCartaPorteLogs(id), Function(l) l.Descricao = "Custo extra eliminado: Cobrança manual")
    End Sub

    <Fact>
    Public Sub RegrasCustoExtraEPrecoManual()
        ' Each call must fail with the message shown. For inserts the checks run in this order:
        ' null object, note id, extra code, description, value.
        Dim id = Guid.Parse(Carta().ID)
        Dim ins = Sub(e As CartaPorteExtra) B.InserirCartaorteCustoExtra(e, "op")
        Assert.Equal("Extra valor inválido", Erro(Sub() ins(Nothing)))
        Assert.Equal("Carta de porte inválida", Erro(Sub() ins(Ex(Nothing, "COD", "x"))))
        ' A missing extra code gives the same message as a null object.
        Assert.Equal("Extra valor inválido", Erro(Sub() ins(Ex(id, Nothing, "x"))))
        Assert.Equal("Descrição inválida", Erro(Sub() ins(Ex(id, "COD", ""))))
        Assert.Equal("Valor inválido", Erro(Sub() ins(Ex(id, "COD", "x", 0))))
        Dim elim = Sub(e As CartaPorteExtra) B.EliminarCartaPorteCustoExtra(e, "op")
        Assert.Equal("Extra valor inválido", Erro(Sub() elim(Nothing)))
        Assert.Equal("Carta de porte inválida", Erro(Sub() elim(Ex(Nothing, "COD", "x"))))
        Assert.Equal("Descrição inválida", Erro(Sub() elim(Ex(id, "COD", Nothing))))
        ' A value of 0 is refused on insert but accepted on delete, so the value check is applied
        ' only on insert.
        elim(Ex(id, "COD", "x", 0))

        ' The manual price needs a note id and refuses any negative value; zero is accepted and
        ' logged as "Preço manual: 0".
        Assert.Equal("Carta de porte inválida", Erro(Sub() B.RegistarPrecoManual(Nothing, 1, 0, 0, "op")))
        Assert.Equal("Valor inválido", Erro(Sub() B.RegistarPrecoManual(id, -0.01D, 0, 0, "op")))
        B.RegistarPrecoManual(id, 0, 0, 0, "op")
        Assert.Contains(B.getCartaPorteLogs(id), Function(l) l.Descricao = "Preço manual: 0")
    End Sub

    <Fact>
    Public Sub AlertasFaturacao()
        ' At least one alert type needs approval by the administration.
        Assert.Contains(B.getAlertasFaturacao(), Function(a) a.AprovacaoAdministracao)
        Dim id = Guid.Parse(Carta().ID)
        Dim alerta As New CartaPorteAlertaFaturacao With {.CartaPorte = id, .Alerta = 1, .Observacoes = "rever", .Operador = "op"}
        ' Alert type 1 goes straight to the list to treat, and treating it by its request ID
        ' removes it.
        B.gravarAlerta(alerta)
        Dim pedido = B.getAlertaPorTratar(1).Single(Function(p) p.CartaPorte = id)
        B.RegistarAlertaTratado(New PedidoAprovacaoAlerta With {.ID = pedido.ID, .Operador = "op2"})
        Assert.DoesNotContain(B.getAlertaPorTratar(1), Function(p) p.CartaPorte = id)
        ' Saved again and then deleted, the alert must not come back to the list to treat.
        B.gravarAlerta(alerta)
        B.EliminarCartaPorteAlerta(alerta, "op")
        Assert.DoesNotContain(B.getAlertaPorTratar(1), Function(p) p.CartaPorte = id)

        ' Alert type 2 waits for the administration: it is in the approval list and not in the
        ' list to treat.
        B.gravarAlerta(New CartaPorteAlertaFaturacao With {.CartaPorte = id, .Alerta = 2, .Observacoes = "anular", .Operador = "op"})
        Dim aprovar = B.getAlertaPorAprovarAdministracao().Single(Function(p) p.CartaPorte = id)
        Assert.DoesNotContain(B.getAlertaPorTratar(2), Function(p) p.CartaPorte = id)
        ' Once approved, it moves to the list to treat, carrying the approving operator, and
        ' leaves the approval list.
        B.RegistarAlertaAprovarAdministracao(New PedidoAprovacaoAlerta With {.ID = aprovar.ID, .OperadorAprovacao = "admin"})
        Assert.Equal("admin", B.getAlertaPorTratar(2).Single(Function(p) p.CartaPorte = id).OperadorAprovacao)
        Assert.DoesNotContain(B.getAlertaPorAprovarAdministracao(), Function(p) p.CartaPorte = id)
    End Sub

    <Fact>
    Public Sub RegrasAlertas()
        ' A new Guid that matches no note is enough here, because each call fails on the fields it
        ' is given.
        Dim id As Guid? = Guid.NewGuid()
        Dim gravar = Sub(a As CartaPorteAlertaFaturacao) B.gravarAlerta(a)
        ' gravarAlerta checks in this order: the object, the note, the operator and then the
        ' description.
        Assert.Equal("Alerta inválido", Erro(Sub() gravar(Nothing)))
        Assert.Equal("Carta de porte inválida", Erro(Sub() gravar(New CartaPorteAlertaFaturacao)))
        Assert.Equal("Operador inválido", Erro(Sub() gravar(New CartaPorteAlertaFaturacao With {.CartaPorte = id})))
        Assert.Equal("Descrição do alerta inválida", Erro(Sub() gravar(New CartaPorteAlertaFaturacao With {.CartaPorte = id, .Operador = "op"})))
        Assert.Equal("Alerta inválido", Erro(Sub() B.EliminarCartaPorteAlerta(Nothing, "op")))
        Assert.Equal("Carta de porte inválida", Erro(Sub() B.EliminarCartaPorteAlerta(New CartaPorteAlertaFaturacao, "op")))
        Assert.Equal("Pedido inválido", Erro(Sub() B.RegistarAlertaTratado(Nothing)))
        ' RegistarAlertaTratado requires Operador and RegistarAlertaAprovarAdministracao requires
        ' OperadorAprovacao; each one fails when only the other field is filled.
        Assert.Equal("Utilizador inválido", Erro(Sub() B.RegistarAlertaTratado(New PedidoAprovacaoAlerta With {.OperadorAprovacao = "admin"})))
        Assert.Equal("Pedido inválido", Erro(Sub() B.RegistarAlertaAprovarAdministracao(Nothing)))
        Assert.Equal("Administrador inválido", Erro(Sub() B.RegistarAlertaAprovarAdministracao(New PedidoAprovacaoAlerta With {.Operador = "op"})))
    End Sub

    <Fact>
    Public Sub Exportacoes()
        Dim servico = NovoServico()
        Dim cp = Carta(Servico:=servico)
        Dim servicos = Ls(servico.Servico)
        ' The Empty checks below rely on the export list for this service holding only this note.
        Assert.Contains(B.Ver_Cartas_Porte_Exportar("", servicos), Function(x) x.CartaPorte = cp.CartaPorte)
        ' Registering an export or a pickup removes the note from the list, and annulling the
        ' export puts it back.
        B.RegistarExportacao(Ls(cp.ID))
        Assert.Empty(B.Ver_Cartas_Porte_Exportar("", servicos))
        B.AnularExportacao(cp.Serie, cp.Carta_Porte, "op")
        Assert.Single(B.Ver_Cartas_Porte_Exportar("", servicos))
        B.RegistarRecolhaExportacao(Ls(cp.ID))
        Assert.Empty(B.Ver_Cartas_Porte_Exportar("", servicos))
        B.AnularExportacao(cp.Serie, cp.Carta_Porte, "op")

        Dim trk = Chave("1Z", 12)
        ' Sets the external company "ups", the tracking number and the external service "11".
        B.Alterar_Carta_Porte_Empresa_Ext(cp.Serie, cp.Carta_Porte, "ups", trk, "11")
        Dim lista = Ls(trk)
        Assert.Equal(cp.CartaPorte, B.Lista_Cartas_Porte_N_Ext("ups", lista).Single().CartaPorte)
        Assert.Equal(cp.Cliente, B.Lista_Cartas_Porte_N_Ext_UPS(lista).Single().Cliente)
        Assert.Equal("11", B.Ver_Carta_Porte_N_Ext("ups", trk).Servico_Ext)
        ' Only the numbers already stored come back, so the second, newly made number is left out.
        Assert.Equal(lista, B.ExistTrackingNumbers(Ls(trk, Chave("1Z", 12))))
        Assert.Single(B.Lista_UPS().Single(Function(x) x.CartaPorte = cp.CartaPorte).Pacotes)

        Dim trk2 = Chave("1Z", 12)
        Dim ups = NovaCarta(NovoCliente(), servico)
        ups.Num_Carta_Porte_Ext = trk2
        ' Inserting the same UPS note twice still leaves a single note for its tracking number.
        B.InserirCartasPorteUPS({ups}.ToList())
        B.InserirCartasPorteUPS({ups}.ToList())
        Assert.Equal(ups.CartaPorte, B.Lista_Cartas_Porte_N_Ext_UPS(Ls(trk2)).Single().CartaPorte)
        Assert.NotNull(B.getContasUPS())
        ' Both audit calls store a row. The rows are read back in insert order, with the weights
        ' shown to three decimals.
        B.AuditarVolume(New AuditoriaVolume With {.CartaPorte = cp.CartaPorte, .Peso = 3, .Operador = "op"})
        B.AuditarVolumes({New AuditoriaVolume With {.CartaPorte = cp.CartaPorte, .Peso = 4}}.ToList())
        ' The check reads the table directly with a PostgreSQL query.
        Assert.Equal("3.000 4.000", Sql("SELECT string_agg(peso::text, ' ' ORDER BY id) FROM cp_auditorias_volume WHERE cartaporte = @p0", cp.CartaPorte))
    End Sub

    <Fact>
    Public Sub Seguimento()
        Dim servico = NovoServico()
        Dim cp = Carta(Servico:=servico)
        ' The new note is open and is counted once for its client among the notes still to verify
        ' at its destination branch.
        Assert.Contains(B.ListaAbertas(), Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Equal(1, B.Lista_Em_Falta_Verificar_2("", cp.FilialDestino, Today).Single(Function(x) x.Cliente = cp.Cliente).Numero)
        Assert.Single(B.Lista_Em_Falta_Verificar(Today, Today, ""), Function(x) x.ID = cp.ID)
        ' Picking the note by its number takes it off the list of notes to verify.
        B.RegistarPicagem(cp.CartaPorte, "op")
        Assert.DoesNotContain(B.Lista_Em_Falta_Verificar(Today, Today, ""), Function(x) x.ID = cp.ID)

        B.AlterarEstado(cp.Carta_Porte, cp.Serie, "Em trânsito", "", "op")
        ' The fourth argument, True, is read back below as AcompanhamentoManual.
        B.AlterarSeguimentoObservacoes(cp.ID, "ligar", False, True, "op")
        Dim seg = B.Ver_CP_Seguimentos(servico.Servico, True, Today, Today, "").Single()
        Assert.Equal({"ligar", "True"}, {seg.Observacoes, seg.AcompanhamentoManual.ToString()})
        Assert.Empty(B.Ver_CP_SeguimentosReclamadas(servico.Servico, False, Today, Today, ""))
        ' A complaint puts the note in the follow-up list of complained notes.
        Reclamacoes.Inserir(New Reclamacao With {.CartaPorte = cp.CartaPorte, .Descricao = "atraso"})
        Assert.Single(B.Ver_CP_SeguimentosReclamadas(servico.Servico, False, Today, Today, ""))
        ' The client's follow-up shows one pending note.
        Assert.Equal(1, B.Ver_CP_Seguimentos_Cliente(cp.Cliente, True, Today, Today).Single().Pendentes)

        ' The waiting-for-pickup state puts the note in that list for its service and counts it
        ' for the guides.
        B.AlterarEstado(cp.Carta_Porte, cp.Serie, "Em espera de levantamento", "", "op")
        Assert.Single(B.Ver_CP_Espera_Levantamento("", servico.Servico))
        Assert.True(B.Numero_CP_Espera_Guias() >= 1)
    End Sub

    <Fact>
    Public Sub Seguro()
        Dim cp = Carta(Sub(c)
                           ' An insured note is listed with its goods value until Registar_Seguro
                           ' records it.
                           c.Seguro = True
                           c.Valor_Mercadoria = 100
                       End Sub)
        Dim seguro = B.Ver_Cartas_Porte_Seguro().Single(Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Equal(100D, seguro.Valor_Mercadoria)
        B.Registar_Seguro({seguro}.ToList())
        Assert.DoesNotContain(B.Ver_Cartas_Porte_Seguro(), Function(x) x.CartaPorte = cp.CartaPorte)
    End Sub

    <Fact>
    Public Sub EntregasEProvas()
        Dim cp = Carta()
        Dim estafeta = Chave("E")
        ' A delivery with a signature and an image sets the state to Entregue and stores a digital
        ' proof with those image bytes.
        B.RegistarEntregas({New RegistoEntrega With {.CartaPorte = cp.CartaPorte, .Estafeta = estafeta, .Data = Now, .Assinatura = "Ana", .Imagem = {1, 2}}}.ToList())
        Assert.Equal("Ana", B.ListaEntregasEstafeta(estafeta, Today).Single().Assinatura)
        Assert.Equal("Entregue", B.Ficha(cp.ID).Estado)
        Dim pod = B.getPODsDigitais().Single(Function(p) p.CartaPorte = cp.CartaPorte)
        Assert.Equal(New Byte() {1, 2}, pod.Imagem)
        ' Deleting the proof by its ID removes it from the list.
        B.EliminarPODsDigitais({pod.ID}.ToList())
        Assert.DoesNotContain(B.getPODsDigitais(), Function(p) p.CartaPorte = cp.CartaPorte)

        Dim trk = Chave("1Z", 12)
        B.Alterar_Carta_Porte_Empresa_Ext(cp.Serie, cp.Carta_Porte, "ups", trk, "11")
        ' An external proof is found by company and tracking number, and an internal one by series
        ' and note number as text. The update list returns them in that order.
        B.Registar_Provas_Entrega("ups", trk, "http://pod/ext")
        B.Registar_Provas_Entrega_Int(cp.Serie, cp.Carta_Porte.ToString(), "Ana", "http://pod/int")
        Assert.Equal({"http://pod/ext", "http://pod/int"}, B.ListaAtualizacaoPODs(cp.Cliente, Today).Select(Function(x) x.URL).ToArray())

        ' Picking by the tracking number also finds the note, and that number is listed as its
        ' volume.
        B.RegistarPicagem(trk, "op")
        Dim recolhida = B.getCartasPorteRecolhidas(Today).CartasPorte.Single(Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Equal({trk}, recolhida.Volumes)
    End Sub

    <Fact>
    Public Sub ImprimirReclamacao()
        Dim cp = Carta()
        ' The result is null both for an unknown number and for a note with no complaint. Once a
        ' complaint exists, the PDF holds its description and the note number.
        Assert.Null(B.ImprimirReclamacao(Chave("X")))
        Assert.Null(B.ImprimirReclamacao(cp.CartaPorte))
        Reclamacoes.Inserir(New Reclamacao With {.CartaPorte = cp.CartaPorte, .Descricao = "Caixa partida", .TipoEmbalagemId = " "})
        Dim texto = TextoPDF(B.ImprimirReclamacao(cp.CartaPorte))
        Assert.Contains("Caixa partida", texto)
        Assert.Contains(cp.CartaPorte, texto)
    End Sub

    <Fact>
    Public Sub Tracking()
        Dim cp = Carta()
        B.AlterarEstado(cp.Carta_Porte, cp.Serie, "Em trânsito", "", "op")
        ' n counts the note's states, and each tracking call below must return that many.
        Dim n = bllCP_Estados.Lista(cp.Carta_Porte, cp.Serie).Count
        Assert.Equal(n, B.TrackingAWB(cp.CartaPorte).Count)
        Assert.Equal(n, B.TrackingAWBCodigoPostal(cp.CartaPorte, "4000-001").Count)
        ' A different postal code, "1000-001", gives an empty result.
        Assert.Empty(B.TrackingAWBCodigoPostal(cp.CartaPorte, "1000-001"))
        Assert.Equal(n, B.TrackingClienteAWB(cp.Cliente, cp.CartaPorte).Count)
        Assert.Equal(n, B.TrackingClienteReferencia(cp.Cliente, cp.ReferenciaCliente).Count)
        Assert.Equal(n, B.TrackingAWBReferencia(cp.CartaPorte, cp.ReferenciaCliente).Count)
        ' With no note number, the reference and the client find the note and its last state. With
        ' every search field blank the call returns null.
        Dim t = B.TrackingAWB(Nothing, "", cp.ReferenciaCliente, cp.Cliente)
        Assert.Equal({cp.CartaPorte, "Em trânsito"}, {t.CartaPorte, t.Estados.Last().Estado})
        Assert.Null(B.TrackingAWB("", "", "", cp.Cliente))
        Assert.Equal(n, bllCP_Estados.Tracking(cp.Carta_Porte, cp.Serie, "4000-001").Count)
        Assert.Equal(n, bllCP_Estados.Tracking(cp.CartaPorte, cp.Cliente).Count)
        Assert.Equal("Em trânsito", B.verificaCartasPorteEstado(Ls(cp.CartaPorte)).Single().Estado)
        Assert.Equal(cp.CartaPorte, B.getClienteReferenciaCartasPorte(cp.Cliente, Ls(cp.ReferenciaCliente)).Single().CartaPorte)
        Assert.Equal(n, B.ListaAtualizacaoEstados(cp.Cliente, Today).Count)
    End Sub

    <Fact>
    Public Sub Notificacoes()
        Dim cp = Carta()
        Dim id = Guid.Parse(cp.ID)
        ' A new note is waiting to be notified, and RegistarNotificacao by its ID clears it.
        Assert.Equal(id, B.ListaPorNotificar(cp.Cliente).Single().ID)
        B.RegistarNotificacao({id}.ToList())
        Assert.Empty(B.ListaPorNotificar(cp.Cliente))
        ' The state is dated two seconds ahead, and the note comes back to the list carrying that
        ' state.
        B.Alterar_Estado(cp.Carta_Porte, cp.Serie, "Em trânsito", "", "op", Now.AddSeconds(2))
        Assert.Equal("Em trânsito", B.ListaPorNotificar(cp.Cliente).Single().Estado)

        ' State notifications are tracked separately from note notifications and are cleared by
        ' state IDs.
        Dim estados = bllCP_Estados.ListaPorNotificar(cp.Cliente)
        Assert.Contains(estados, Function(e) e.Estado = "Em trânsito")
        bllCP_Estados.RegistarNotificacao(estados.Select(Function(e) e.ID).ToList())
        Assert.Empty(bllCP_Estados.ListaPorNotificar(cp.Cliente))
    End Sub

End Class
