Imports Classes

Public Class CartasPorteBackOfficeTests

    Private Shared Function Carta(Optional ByVal ajustar As Action(Of clsCartas_Porte) = Nothing, Optional ByVal Servico As clsServicos = Nothing) As clsCartas_Porte
        Dim cp = CartasPorteComum.NovaCarta(NovoCliente(), If(Servico, CartasPorteComum.NovoServico()))
        If ajustar IsNot Nothing Then ajustar(cp)
        bllCartas_Porte.Inserir(cp)
        Return bllCartas_Porte.Ficha(cp.Carta_Porte, cp.Serie)
    End Function

    Private Shared ReadOnly COD As Action(Of clsCartas_Porte) = Sub(c)
                                                                   c.Contra_Reembolso = True
                                                                   c.Valor = 25
                                                               End Sub

    <Fact>
    Public Sub E1_ContraReembolso()
        Dim cp = Carta(COD)
        Dim outra = Carta(COD)
        bllCartas_Porte.AdicionarCartaPorteCOD(cp.Serie, cp.Carta_Porte, 30, "op")
        bllCartas_Porte.AnularCartaPorteCOD(outra.Serie, outra.Carta_Porte, "op")
        Dim linha = bllCartas_Porte.Ver_Cartas_Portes_CODs_Abertas("").Single(Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Equal(30D, linha.Valor)
        Assert.DoesNotContain(bllCartas_Porte.Ver_Cartas_Portes_CODs_Abertas(""), Function(x) x.CartaPorte = outra.CartaPorte)
        Assert.Contains(bllCartas_Porte.Ver_Cartas_Portes_CODs_Falta_Assinatura(""), Function(x) x.CartaPorte = cp.CartaPorte)
        bllCartas_Porte.Alterar_Carta_Porte_CODs(New clsCarta_Porte_CODs With {.ID = linha.ID, .Assinado = True, .Observacoes = "ok"})
        Assert.DoesNotContain(bllCartas_Porte.Ver_Cartas_Portes_CODs_Falta_Assinatura(""), Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Empty(bllCartas_Porte.Ver_Cartas_Portes_CODs_Falta_Assinatura_Exportar("").Select("cartaporte = '" & cp.CartaPorte & "'"))
        Assert.Single(bllCartas_Porte.Ver_Cartas_Portes_CODs_Abertas_Exportar("").Select("cartaporte = '" & cp.CartaPorte & "'"))
        Dim email = bllCartas_Porte.RegistarEmailCartasPortesCODs(New List(Of clsCliente_Carta_Porte_CODs) From {linha})
        Dim envio = bllCartas_Porte.Registar_Envio_Cartas_Portes_CODs(New List(Of clsCliente_Carta_Porte_CODs) From {linha})
        Assert.NotEqual(email, envio)
        Assert.Equal(cp.CartaPorte, bllCartas_Porte.Ver_Cartas_Portes_CODs_Cartas(envio).Rows(0)("cartaporte"))
        Assert.Equal(1, bllCartas_Porte.Ver_Cartas_Portes_CODs_Cartas(email).Rows.Count)
        Assert.DoesNotContain(bllCartas_Porte.Ver_Cartas_Portes_CODs_Abertas(""), Function(x) x.CartaPorte = cp.CartaPorte)

        Dim estafeta = Chave("E")
        bllCartas_Porte.RegistarEntregas(New List(Of RegistoEntrega) From {New RegistoEntrega With {.CartaPorte = cp.CartaPorte, .Estafeta = estafeta, .Data = Now}})
        Assert.Equal(30D, bllCartas_Porte.ListaEntregasCOD(estafeta, Today).Single().Valor)
        Assert.Contains(bllCartas_Porte.ListaEntregasCODTodos(Today), Function(x) x.Estafeta = estafeta)
        Assert.Contains(cp.CartaPorte, TextoPDF(bllCartas_Porte.GerarGuiaEntregasCOD(estafeta, Today)))
        Assert.Contains(cp.CartaPorte, TextoPDF(bllCartas_Porte.GerarGuiaEntregasCODTodos(Today)))
    End Sub

    <Fact>
    Public Sub E1_getCartasPorteCOD_FiltraPelaFilialDoUtilizador()
        Dim filial = Chave("F")
        Dim cp = Carta(Sub(c)
                           COD(c)
                           c.FilialDestino = filial
                       End Sub)
        Dim atual = bllUtilizadores.UtilizadorAtual
        Try
            bllUtilizadores.UtilizadorAtual = New clsUtilizadores With {.Filial = "sede"}
            Dim todas = bllCartas_Porte.getCartasPorteCOD()
            Assert.Single(todas.Select("cartaporte = '" & cp.CartaPorte & "'"))
            bllUtilizadores.UtilizadorAtual = New clsUtilizadores With {.Filial = filial}
            Dim daFilial = bllCartas_Porte.getCartasPorteCOD()
            Assert.Equal(1, daFilial.Rows.Count)
            Assert.Equal(cp.CartaPorte, daFilial.Rows(0)("cartaporte"))
            bllUtilizadores.UtilizadorAtual = New clsUtilizadores With {.Filial = Chave("F")}
            Dim nenhuma = bllCartas_Porte.getCartasPorteCOD()
            Assert.Equal(0, nenhuma.Rows.Count)
            Assert.True(nenhuma.Columns.Contains("Filial"))
        Finally
            bllUtilizadores.UtilizadorAtual = atual
        End Try
    End Sub

    <Fact>
    Public Sub E2_DocumentosAssinados()
        Dim cp = Carta()
        Dim outra = Carta(Sub(c) c.Pedido_Documento = True)
        bllCartas_Porte.AdicionarCartaPorteDAC(cp.Serie, cp.Carta_Porte, "op")
        bllCartas_Porte.AnularCartaPorteDAC(outra.Serie, outra.Carta_Porte, "op")
        Dim linha = bllCartas_Porte.Ver_Cartas_Portes_DACs_Abertas("").Single(Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.DoesNotContain(bllCartas_Porte.Ver_Cartas_Portes_DACs_Abertas(""), Function(x) x.CartaPorte = outra.CartaPorte)
        Assert.Contains(bllCartas_Porte.Ver_Cartas_Portes_DACs_Falta_Assinatura(""), Function(x) x.ID = linha.ID)
        bllCartas_Porte.Alterar_Carta_Porte_DACs(New clsCarta_Porte_DACs With {.ID = linha.ID, .Assinado = True, .URL = "http://dac/" & cp.CartaPorte})
        Assert.DoesNotContain(bllCartas_Porte.Ver_Cartas_Portes_DACs_Falta_Assinatura(""), Function(x) x.ID = linha.ID)
        Assert.Single(bllCartas_Porte.Ver_Cartas_Portes_DACs_Abertas_Exportar("").Select("cartaporte = '" & cp.CartaPorte & "'"))
        Dim envio = bllCartas_Porte.Registar_Envio_Cartas_Portes_DACs(New List(Of clsCliente_Carta_Porte_DACs) From {linha})
        Assert.Equal("http://dac/" & cp.CartaPorte, bllCartas_Porte.Ver_Cartas_Portes_DACs_Cartas(envio).Rows(0)("url"))
        Assert.DoesNotContain(bllCartas_Porte.Ver_Cartas_Portes_DACs_Abertas(""), Function(x) x.ID = linha.ID)
        Assert.Contains(bllCartas_Porte.ListaAtualizacaoDACs(cp.Cliente, Today), Function(x) x.URL = "http://dac/" & cp.CartaPorte)
    End Sub

    <Fact>
    Public Sub E3_Faturacao()
        Dim cp = Carta()
        Dim anulada = Carta()
        Dim id = Guid.Parse(cp.ID)
        bllCartas_Porte.Anular(anulada.Carta_Porte, anulada.Serie, anulada.Cliente, "op")
        Assert.Contains(cp.CartaPorte, bllCartas_Porte.Cartas_Porte_Faturar(Today))
        Assert.DoesNotContain(anulada.CartaPorte, bllCartas_Porte.Cartas_Porte_Faturar(Today))
        Assert.Equal(cp.ID, bllCartas_Porte.Lista_Faturacao(New List(Of String) From {cp.CartaPorte}).Single().ID)
        Assert.Contains(bllCartas_Porte.Lista_Faturacao(Today, Today), Function(x) x.ID = cp.ID)
        bllCartas_Porte.RegistarFaturacao(New List(Of clsCartas_Porte) From {cp})
        Assert.DoesNotContain(cp.CartaPorte, bllCartas_Porte.Cartas_Porte_Faturar(Today))
        Assert.Equal({anulada.CartaPorte}, bllCartas_Porte.verCartasPorteAnulasFaturacao(New List(Of String) From {cp.CartaPorte, anulada.CartaPorte}))

        bllCartas_Porte.AlterarObservacoes(cp.CartaPorte, "preço errado", True, False, "SF", "op")
        Dim erro = bllCartas_Porte.ver_Cartas_Porte_Erro_Faturacao().Single(Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Equal("preço errado", erro.Observacoes)
        bllCartas_Porte.Registar_Cartas_Porte_Erro_Faturacao_Verificado(erro)
        Assert.DoesNotContain(bllCartas_Porte.ver_Cartas_Porte_Erro_Faturacao(), Function(x) x.CartaPorte = cp.CartaPorte)

        bllCartas_Porte.RegistarPrecoManual(id, 12.5D, 8, 1, "op")
        Assert.Contains(bllCartas_Porte.getExtras(), Function(x) x.Extra = "COD")
        Dim extra As New CartaPorteExtra With {.CartaPorte = id, .Extra = "COD", .Descricao = "Cobrança manual", .Valor = 3}
        bllCartas_Porte.InserirCartaorteCustoExtra(extra, "op")
        bllCartas_Porte.EliminarCartaPorteCustoExtra(extra, "op")
        Dim servico = CartasPorteComum.NovoServico()
        Dim cliente = CartasPorteComum.NovoCliente()
        bllCartas_Porte.AlterarServico(cp.Carta_Porte, cp.Serie, servico.Servico, "op")
        bllCartas_Porte.AlterarCartaPorteCliente(id, cliente.Username, "op")
        bllCartas_Porte.AlterarCartaPorteEmpresa(New CartaPorteEmpresa With {.CartaPorte = id, .Empresa_Externa = "ups", .Num_Carta_Porte_Ext = Chave("1Z")}, "op")
        Dim ficha = bllCartas_Porte.Ficha(cp.ID)
        Assert.Equal({servico.Servico, cliente.Username, "ups", "SF"}, {ficha.Servico, ficha.Cliente, ficha.Empresa_Externa, ficha.ServicoFaturacao})
        Dim logs = String.Join("|", bllCartas_Porte.getCartaPorteLogs(id).Select(Function(l) l.Descricao))
        Assert.Contains("Preço manual: 12.5", logs)
        Assert.Contains("Custo extra eliminado: Cobrança manual", logs)
    End Sub

    <Fact>
    Public Sub E3_RegrasCustoExtraEPrecoManual()
        Dim id = Guid.Parse(Carta().ID)
        Dim ins = Sub(e As CartaPorteExtra) bllCartas_Porte.InserirCartaorteCustoExtra(e, "op")
        Assert.Equal("Extra valor inválido", Erro(Sub() ins(Nothing)))
        Assert.Equal("Carta de porte inválida", Erro(Sub() ins(New CartaPorteExtra With {.Extra = "COD", .Descricao = "x", .Valor = 1})))
        Assert.Equal("Extra valor inválido", Erro(Sub() ins(New CartaPorteExtra With {.CartaPorte = id, .Descricao = "x", .Valor = 1})))
        Assert.Equal("Descrição inválida", Erro(Sub() ins(New CartaPorteExtra With {.CartaPorte = id, .Extra = "COD", .Valor = 1})))
        Assert.Equal("Valor inválido", Erro(Sub() ins(New CartaPorteExtra With {.CartaPorte = id, .Extra = "COD", .Descricao = "x", .Valor = 0})))
        Dim elim = Sub(e As CartaPorteExtra) bllCartas_Porte.EliminarCartaPorteCustoExtra(e, "op")
        Assert.Equal("Extra valor inválido", Erro(Sub() elim(Nothing)))
        Assert.Equal("Carta de porte inválida", Erro(Sub() elim(New CartaPorteExtra With {.Extra = "COD", .Descricao = "x"})))
        Assert.Equal("Descrição inválida", Erro(Sub() elim(New CartaPorteExtra With {.CartaPorte = id, .Extra = "COD"})))
        elim(New CartaPorteExtra With {.CartaPorte = id, .Extra = "COD", .Descricao = "x", .Valor = 0})

        Assert.Equal("Carta de porte inválida", Erro(Sub() bllCartas_Porte.RegistarPrecoManual(Nothing, 1, 0, 0, "op")))
        Assert.Equal("Valor inválido", Erro(Sub() bllCartas_Porte.RegistarPrecoManual(id, -0.01D, 0, 0, "op")))
        bllCartas_Porte.RegistarPrecoManual(id, 0, 0, 0, "op")
        Assert.Contains(bllCartas_Porte.getCartaPorteLogs(id), Function(l) l.Descricao = "Preço manual: 0")
    End Sub

    <Fact>
    Public Sub E4_AlertasFaturacao()
        Assert.Contains(bllCartas_Porte.getAlertasFaturacao(), Function(a) a.AprovacaoAdministracao)
        Dim id = Guid.Parse(Carta().ID)
        Dim alerta As New CartaPorteAlertaFaturacao With {.CartaPorte = id, .Alerta = 1, .Observacoes = "rever", .Operador = "op"}
        bllCartas_Porte.gravarAlerta(alerta)
        Dim pedido = bllCartas_Porte.getAlertaPorTratar(1).Single(Function(p) p.CartaPorte = id)
        bllCartas_Porte.RegistarAlertaTratado(New PedidoAprovacaoAlerta With {.ID = pedido.ID, .Operador = "op2"})
        Assert.DoesNotContain(bllCartas_Porte.getAlertaPorTratar(1), Function(p) p.CartaPorte = id)
        bllCartas_Porte.gravarAlerta(alerta)
        bllCartas_Porte.EliminarCartaPorteAlerta(alerta, "op")
        Assert.DoesNotContain(bllCartas_Porte.getAlertaPorTratar(1), Function(p) p.CartaPorte = id)

        bllCartas_Porte.gravarAlerta(New CartaPorteAlertaFaturacao With {.CartaPorte = id, .Alerta = 2, .Observacoes = "anular", .Operador = "op"})
        Dim aprovar = bllCartas_Porte.getAlertaPorAprovarAdministracao().Single(Function(p) p.CartaPorte = id)
        Assert.DoesNotContain(bllCartas_Porte.getAlertaPorTratar(2), Function(p) p.CartaPorte = id)
        bllCartas_Porte.RegistarAlertaAprovarAdministracao(New PedidoAprovacaoAlerta With {.ID = aprovar.ID, .OperadorAprovacao = "admin"})
        Assert.Equal("admin", bllCartas_Porte.getAlertaPorTratar(2).Single(Function(p) p.CartaPorte = id).OperadorAprovacao)
        Assert.DoesNotContain(bllCartas_Porte.getAlertaPorAprovarAdministracao(), Function(p) p.CartaPorte = id)
    End Sub

    <Fact>
    Public Sub E4_RegrasAlertas()
        Dim id As Guid? = Guid.NewGuid()
        Dim gravar = Sub(a As CartaPorteAlertaFaturacao) bllCartas_Porte.gravarAlerta(a)
        Assert.Equal("Alerta inválido", Erro(Sub() gravar(Nothing)))
        Assert.Equal("Carta de porte inválida", Erro(Sub() gravar(New CartaPorteAlertaFaturacao)))
        Assert.Equal("Operador inválido", Erro(Sub() gravar(New CartaPorteAlertaFaturacao With {.CartaPorte = id})))
        Assert.Equal("Descrição do alerta inválida", Erro(Sub() gravar(New CartaPorteAlertaFaturacao With {.CartaPorte = id, .Operador = "op"})))
        Assert.Equal("Alerta inválido", Erro(Sub() bllCartas_Porte.EliminarCartaPorteAlerta(Nothing, "op")))
        Assert.Equal("Carta de porte inválida", Erro(Sub() bllCartas_Porte.EliminarCartaPorteAlerta(New CartaPorteAlertaFaturacao, "op")))
        Assert.Equal("Pedido inválido", Erro(Sub() bllCartas_Porte.RegistarAlertaTratado(Nothing)))
        Assert.Equal("Utilizador inválido", Erro(Sub() bllCartas_Porte.RegistarAlertaTratado(New PedidoAprovacaoAlerta With {.OperadorAprovacao = "admin"})))
        Assert.Equal("Pedido inválido", Erro(Sub() bllCartas_Porte.RegistarAlertaAprovarAdministracao(Nothing)))
        Assert.Equal("Administrador inválido", Erro(Sub() bllCartas_Porte.RegistarAlertaAprovarAdministracao(New PedidoAprovacaoAlerta With {.Operador = "op"})))
    End Sub

    <Fact>
    Public Sub E5_Exportacoes()
        Dim servico = CartasPorteComum.NovoServico()
        Dim cp = Carta(Servico:=servico)
        Dim servicos As New List(Of String) From {servico.Servico}
        Assert.Contains(bllCartas_Porte.Ver_Cartas_Porte_Exportar("", servicos), Function(x) x.CartaPorte = cp.CartaPorte)
        bllCartas_Porte.RegistarExportacao(New List(Of String) From {cp.ID})
        Assert.True(bllCartas_Porte.Ficha(cp.ID).Recolha_Exportada)
        Assert.Empty(bllCartas_Porte.Ver_Cartas_Porte_Exportar("", servicos))
        bllCartas_Porte.AnularExportacao(cp.Serie, cp.Carta_Porte, "op")
        Assert.Single(bllCartas_Porte.Ver_Cartas_Porte_Exportar("", servicos))
        bllCartas_Porte.RegistarRecolhaExportacao(New List(Of String) From {cp.ID})
        Assert.Empty(bllCartas_Porte.Ver_Cartas_Porte_Exportar("", servicos))
        bllCartas_Porte.AnularExportacao(cp.Serie, cp.Carta_Porte, "op")

        Dim trk = Chave("1Z", 12)
        bllCartas_Porte.Alterar_Carta_Porte_Empresa_Ext(cp.Serie, cp.Carta_Porte, "ups", trk, "11")
        Dim lista As New List(Of String) From {trk}
        Assert.Equal(cp.CartaPorte, bllCartas_Porte.Lista_Cartas_Porte_N_Ext("ups", lista).Single().CartaPorte)
        Assert.Equal(cp.Cliente, bllCartas_Porte.Lista_Cartas_Porte_N_Ext_UPS(lista).Single().Cliente)
        Assert.Equal("11", bllCartas_Porte.Ver_Carta_Porte_N_Ext("ups", trk).Servico_Ext)
        Assert.Equal(lista, bllCartas_Porte.ExistTrackingNumbers(New List(Of String) From {trk, Chave("1Z", 12)}))
        Assert.Single(bllCartas_Porte.Lista_UPS().Single(Function(x) x.CartaPorte = cp.CartaPorte).Pacotes)

        Dim trk2 = Chave("1Z", 12)
        Dim ups = CartasPorteComum.NovaCarta(NovoCliente(), servico)
        ups.Num_Carta_Porte_Ext = trk2
        bllCartas_Porte.InserirCartasPorteUPS(New List(Of clsCartas_Porte) From {ups})
        bllCartas_Porte.InserirCartasPorteUPS(New List(Of clsCartas_Porte) From {ups})
        Assert.Equal(ups.CartaPorte, bllCartas_Porte.Lista_Cartas_Porte_N_Ext_UPS(New List(Of String) From {trk2}).Single().CartaPorte)
        Assert.NotNull(bllCartas_Porte.getContasUPS())
        bllCartas_Porte.AuditarVolume(New AuditoriaVolume With {.CartaPorte = cp.CartaPorte, .Peso = 3, .Operador = "op"})
        bllCartas_Porte.AuditarVolumes(New List(Of AuditoriaVolume) From {New AuditoriaVolume With {.CartaPorte = cp.CartaPorte, .Peso = 4}})
    End Sub

    <Fact>
    Public Sub E6_Seguimento()
        Dim servico = CartasPorteComum.NovoServico()
        Dim cp = Carta(Servico:=servico)
        Assert.Contains(bllCartas_Porte.ListaAbertas(), Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Contains(bllCartas_Porte.Lista_Em_Falta_Verificar(Today, Today, ""), Function(x) x.ID = cp.ID)
        Assert.Equal(1, bllCartas_Porte.Lista_Em_Falta_Verificar_2("", cp.FilialDestino, Today).Single(Function(x) x.Cliente = cp.Cliente).Numero)
        bllCartas_Porte.RegistarPicagem(cp.CartaPorte, "op")
        Assert.DoesNotContain(bllCartas_Porte.Lista_Em_Falta_Verificar(Today, Today, ""), Function(x) x.ID = cp.ID)

        bllCartas_Porte.AlterarEstado(cp.Carta_Porte, cp.Serie, "Em trânsito", "", "op")
        bllCartas_Porte.AlterarSeguimentoObservacoes(cp.ID, "ligar", False, True, "op")
        Dim seg = bllCartas_Porte.Ver_CP_Seguimentos(servico.Servico, True, Today, Today, "").Single()
        Assert.Equal({"ligar", "True"}, {seg.Observacoes, seg.AcompanhamentoManual.ToString()})
        Assert.Empty(bllCartas_Porte.Ver_CP_SeguimentosReclamadas(servico.Servico, False, Today, Today, ""))
        Reclamacoes.Inserir(New Reclamacao With {.CartaPorte = cp.CartaPorte, .Descricao = "atraso"})
        Assert.Single(bllCartas_Porte.Ver_CP_SeguimentosReclamadas(servico.Servico, False, Today, Today, ""))
        Assert.Equal(1, bllCartas_Porte.Ver_CP_Seguimentos_Cliente(cp.Cliente, True, Today, Today).Single().Pendentes)

        bllCartas_Porte.AlterarEstado(cp.Carta_Porte, cp.Serie, "Em espera de levantamento", "", "op")
        Assert.Single(bllCartas_Porte.Ver_CP_Espera_Levantamento("", servico.Servico))
        Assert.True(bllCartas_Porte.Numero_CP_Espera_Guias() >= 1)
    End Sub

    <Fact>
    Public Sub E7_Seguro()
        Dim cp = Carta(Sub(c)
                           c.Seguro = True
                           c.Valor_Mercadoria = 100
                       End Sub)
        Dim seguro = bllCartas_Porte.Ver_Cartas_Porte_Seguro().Single(Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Equal(100D, seguro.Valor_Mercadoria)
        bllCartas_Porte.Registar_Seguro(New List(Of CartaPorteSeguro) From {seguro})
        Assert.DoesNotContain(bllCartas_Porte.Ver_Cartas_Porte_Seguro(), Function(x) x.CartaPorte = cp.CartaPorte)
    End Sub

    <Fact>
    Public Sub E8_EntregasEProvas()
        Dim cp = Carta()
        Dim estafeta = Chave("E")
        bllCartas_Porte.RegistarEntregas(New List(Of RegistoEntrega) From {New RegistoEntrega With {.CartaPorte = cp.CartaPorte, .Estafeta = estafeta, .Data = Now, .Assinatura = "Ana", .Imagem = {1, 2}}})
        Assert.Equal("Ana", bllCartas_Porte.ListaEntregasEstafeta(estafeta, Today).Single().Assinatura)
        Assert.Equal("Entregue", bllCartas_Porte.Ficha(cp.ID).Estado)
        Dim pod = bllCartas_Porte.getPODsDigitais().Single(Function(p) p.CartaPorte = cp.CartaPorte)
        Assert.Equal(New Byte() {1, 2}, pod.Imagem)
        bllCartas_Porte.EliminarPODsDigitais(New List(Of Guid) From {pod.ID})
        Assert.DoesNotContain(bllCartas_Porte.getPODsDigitais(), Function(p) p.CartaPorte = cp.CartaPorte)

        Dim trk = Chave("1Z", 12)
        bllCartas_Porte.Alterar_Carta_Porte_Empresa_Ext(cp.Serie, cp.Carta_Porte, "ups", trk, "11")
        bllCartas_Porte.Registar_Provas_Entrega("ups", trk, "http://pod/ext")
        bllCartas_Porte.Registar_Provas_Entrega_Int(cp.Serie, cp.Carta_Porte.ToString(), "Ana", "http://pod/int")
        Assert.Equal({"http://pod/ext", "http://pod/int"}, bllCartas_Porte.ListaAtualizacaoPODs(cp.Cliente, Today).Select(Function(x) x.URL).ToArray())

        bllCartas_Porte.RegistarPicagem(trk, "op")
        Dim recolhida = bllCartas_Porte.getCartasPorteRecolhidas(Today).CartasPorte.Single(Function(x) x.CartaPorte = cp.CartaPorte)
        Assert.Equal({trk}, recolhida.Volumes)
        Assert.Equal(Today, recolhida.DataInicial)
    End Sub

    <Fact>
    Public Sub E9_ImprimirReclamacao()
        Dim cp = Carta()
        Assert.Null(bllCartas_Porte.ImprimirReclamacao(Chave("X")))
        Assert.Null(bllCartas_Porte.ImprimirReclamacao(cp.CartaPorte))
        Reclamacoes.Inserir(New Reclamacao With {.CartaPorte = cp.CartaPorte, .Descricao = "Caixa partida", .TipoEmbalagemId = " "})
        Dim texto = TextoPDF(bllCartas_Porte.ImprimirReclamacao(cp.CartaPorte))
        Assert.Contains("Caixa partida", texto)
        Assert.Contains(cp.CartaPorte, texto)
    End Sub

    <Fact>
    Public Sub D12_Tracking()
        Dim cp = Carta()
        bllCartas_Porte.AlterarEstado(cp.Carta_Porte, cp.Serie, "Em trânsito", "", "op")
        Dim n = bllCP_Estados.Lista(cp.Carta_Porte, cp.Serie).Count
        Assert.True(n >= 2)
        Assert.Equal(n, bllCartas_Porte.TrackingAWB(cp.CartaPorte).Count)
        Assert.Equal(n, bllCartas_Porte.TrackingAWBCodigoPostal(cp.CartaPorte, "4000-001").Count)
        Assert.Empty(bllCartas_Porte.TrackingAWBCodigoPostal(cp.CartaPorte, "1000-001"))
        Assert.Equal(n, bllCartas_Porte.TrackingClienteAWB(cp.Cliente, cp.CartaPorte).Count)
        Assert.Equal(n, bllCartas_Porte.TrackingClienteReferencia(cp.Cliente, cp.ReferenciaCliente).Count)
        Assert.Equal(n, bllCartas_Porte.TrackingAWBReferencia(cp.CartaPorte, cp.ReferenciaCliente).Count)
        Assert.Empty(bllCartas_Porte.TrackingAWBReferencia(cp.CartaPorte, "outra"))
        Dim t = bllCartas_Porte.TrackingAWB(Nothing, "", cp.ReferenciaCliente, cp.Cliente)
        Assert.Equal({cp.CartaPorte, "Em trânsito"}, {t.CartaPorte, t.Estados.Last().Estado})
        Assert.Null(bllCartas_Porte.TrackingAWB("", "", "", cp.Cliente))
        Assert.Equal(n, bllCP_Estados.Tracking(cp.Carta_Porte, cp.Serie, "4000-001").Count)
        Assert.Equal(n, bllCP_Estados.Tracking(cp.CartaPorte, cp.Cliente).Count)
        Assert.Equal("Em trânsito", bllCartas_Porte.verificaCartasPorteEstado(New List(Of String) From {cp.CartaPorte}).Single().Estado)
        Assert.Equal(cp.CartaPorte, bllCartas_Porte.getClienteReferenciaCartasPorte(cp.Cliente, New List(Of String) From {cp.ReferenciaCliente}).Single().CartaPorte)
        Assert.Equal(n, bllCartas_Porte.ListaAtualizacaoEstados(cp.Cliente, Today).Count)
    End Sub

    <Fact>
    Public Sub D13_Notificacoes()
        Dim cp = Carta()
        Dim id = Guid.Parse(cp.ID)
        Assert.Equal(id, bllCartas_Porte.ListaPorNotificar(cp.Cliente).Single().ID)
        bllCartas_Porte.RegistarNotificacao(New List(Of Guid) From {id})
        Assert.Empty(bllCartas_Porte.ListaPorNotificar(cp.Cliente))
        bllCartas_Porte.Alterar_Estado(cp.Carta_Porte, cp.Serie, "Em trânsito", "", "op", Now.AddSeconds(2))
        Assert.Equal("Em trânsito", bllCartas_Porte.ListaPorNotificar(cp.Cliente).Single().Estado)

        Dim estados = bllCP_Estados.ListaPorNotificar(cp.Cliente)
        Assert.Contains(estados, Function(e) e.Estado = "Em trânsito")
        bllCP_Estados.RegistarNotificacao(estados.Select(Function(e) e.ID).ToList())
        Assert.Empty(bllCP_Estados.ListaPorNotificar(cp.Cliente))
    End Sub

End Class
