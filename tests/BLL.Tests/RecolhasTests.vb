Imports Classes

Friend Module ListasComum
    ''' <summary>
    ''' Turns the ParamArray into a List; calling it with no arguments gives an empty list.
    ''' </summary>
    Function Ls(Of T)(ParamArray x() As T) As List(Of T)
        Return x.ToList()
    End Function
End Module

Public Class RecolhasTests

    ''' <summary>
    ''' New pickup with the given branch or a fresh one, a Lisbon address and one 2.5 kg volume.
    ''' </summary>
    Private Shared Function Nova(Optional ByVal Filial As String = Nothing) As Recolha
        Return New Recolha With {.Filial = If(Filial, Chave("F")), .Cliente = Chave("C"), .Empresa = "EMP", .DataRecolhaPedida = Now,
            .MoradaRecolha = New clsMorada With {.Nome = "Ana", .Morada1 = "Rua A", .CodigoPostal = "1000", .Cidade = "Lisboa", .Pais = "PT"},
            .Volumes = Ls(New RecolhaVolume With {.Tipo = "CX", .Peso = 2.5D, .Volumes = 1})}
    End Function

    <Fact>
    Public Sub Recolhas_ValidaECRUD()
        Assert.Equal("Recolha inválida.", Erro(Sub() Recolhas.Valida(Nothing)))
        Dim r As New Recolha With {.DataRecolhaPedida = Today.AddDays(-1), .Tipo = RecolhaTipos.Entrega, .Estado = CType(9, RecolhaEstados)}
        ' Inserir reports every fault in one message: the past date, the missing delivery address
        ' and the missing goods.
        Dim msg = Erro(Sub() Recolhas.Inserir(r))
        Assert.All({"anterior ao dia", "morada de entregua", "descrever a mercadoria"}, Sub(t) Assert.Contains(t, msg))
        ' Estado 9 has been reset to Registada even though the insert failed.
        Assert.Equal(RecolhaEstados.Registada, r.Estado)
        r = Nova()
        Recolhas.Inserir(r)
        Dim lida = Recolhas.Ficha(r.Numero)
        ' The added 9 kg volume and the new city must be saved by Alterar: 2.5 + 9 = 11.5.
        lida.Volumes.Add(New RecolhaVolume With {.Peso = 9, .Volumes = 1})
        lida.MoradaRecolha.Cidade = "Sintra"
        Recolhas.Alterar(lida)
        ' Ficha also accepts the ID; the first read used Numero.
        lida = Recolhas.Ficha(r.ID)
        Assert.Equal(("Sintra", 11.5D), (lida.MoradaRecolha.Cidade, lida.Volumes.Sum(Function(v) v.Peso)))
        Dim f = r.Filial, rc = RecolhaTipos.Recolha
        ' Each filter by company, date, date range or client finds exactly this pickup, and none
        ' is of type Entrega.
        Assert.Equal({1, 1, 1, 1, 0}, {Recolhas.Lista(f, rc, "EMP"), Recolhas.Lista(f, rc, Today), Recolhas.Lista(f, rc, "", Today, Today),
            Recolhas.Lista(r.Cliente, Today, Today), Recolhas.Lista(f, RecolhaTipos.Entrega)}.Select(Function(l) l.Count))
        Assert.True(Recolhas.NumeroRecolhasPendentes() > 0)
        Assert.Contains("CX", Recolhas.getTiposVolume().Select(Function(v) v.Tipo))
        Recolhas.AlterarEstado(r.ID, "op", "Desistiu", RecolhaEstados.Anulada)
        ' Once Anulada, the pickup drops out of the branch list.
        Assert.Empty(Recolhas.Lista(f, rc))
    End Sub

    <Fact>
    Public Sub Estafetas_AtribuirLerTransferir()
        ' AtribuirEstafeta checks Pedido, then Operador, then Estafeta, and asks for a Rota only
        ' when PorDefeito is set.
        For Each c In {(CType(Nothing, AtribuirRecolhaEstafeta), "Pedido"), (New AtribuirRecolhaEstafeta, "Operador"),
                (New AtribuirRecolhaEstafeta With {.Operador = "op"}, "Estafeta"), (New AtribuirRecolhaEstafeta With {.Operador = "op", .Estafeta = "E", .PorDefeito = True}, "Rota")}
            Assert.StartsWith(c.Item2, Erro(Sub() Recolhas.AtribuirEstafeta(c.Item1)))
        Next
        Dim est = Chave("E"), outro = Chave("E")
        Dim r = Nova(), r2 = Nova(r.Filial)
        r2.Rota = Chave("RT")
        Recolhas.Inserir(r)
        Recolhas.Inserir(r2)
        Recolhas.AtribuirEstafeta(New AtribuirRecolhaEstafeta With {.Recolha = r.ID, .Estafeta = est, .Operador = "op"})
        ' With PorDefeito, est is assigned by route rather than by pickup; r3 later shows the
        ' effect.
        Recolhas.AtribuirEstafeta(New AtribuirRecolhaEstafeta With {.Rota = r2.Rota, .Estafeta = est, .Operador = "op", .PorDefeito = True})
        ' Both pickups are now counted for est.
        Assert.Equal({2, 2}, {Recolhas.getEstafetaRecolhas(est).Count, Recolhas.Lista(est, Today, "op").Count})
        Assert.Contains(r2.Numero, TextoPDF(Recolhas.GerarGuiaEstafetaRecolhas(est, Today, "Rui")))
        ' Lida is already True here, before MarcarComoLida is called.
        Assert.True(Recolhas.Ficha(r.ID).Lida)
        Recolhas.RegistarRecolhaAlteracaoEstafeta(r.ID, outro, "op")
        Recolhas.MarcarComoLida(Ls(r.ID))
        ' The transfer moves r2 to branch OUTRA and courier outro.
        Recolhas.TransferirRecolhas(Ls(New RecolhaTransferencia With {.Recolha = r2.ID, .Filial = "OUTRA", .Estafeta = outro}))
        Recolhas.RegistarLeitura(Ls(r2.Numero))
        Recolhas.RegistarRecolhas(Ls(New RegistoRecolha With {.Recolha = r.ID, .Caixas = 3}))
        Dim l = Recolhas.Lista(Ls(r.Numero, r2.Numero), "op")
        ' Results come back in the order of the numbers given: r is Recolhida after its 3 boxes
        ' were registered, and r2 has the new branch and a reading date.
        Assert.Equal((True, RecolhaEstados.Recolhida, "OUTRA", True), (l(0).Lida, l(0).Estado, l(1).Filial, l(1).DataLeitura.HasValue))
        ' Only r2 is listed for outro.
        Assert.Equal(r2.ID, Recolhas.getEstafetaRecolhas(outro).Single().ID)
        Dim r3 = Nova()
        r3.Rota = r2.Rota
        Recolhas.Inserir(r3)
        ' A new pickup on the same route takes the default courier est.
        Assert.Equal(est, Recolhas.Ficha(r3.ID).Estafeta)
    End Sub

    <Fact>
    Public Sub Externas_RegistarRecolhaEExportacao()
        Dim r As New Recolha
        ' Each step fixes one field, so the next failure message ends differently: "externa.",
        ' then "serviço", then "a 0.".
        For Each passo In New(String, Action)() {("externa.", Sub() r.RecolhaExt = Chave("X")), ("serviço", Sub() r.ServicoMarcado = "S"), ("a 0.", Sub() r.NCaixasMarcadas = 2)}
            Assert.EndsWith(passo.Item1, Erro(Sub() Recolhas.RegistarRecolha(r)))
            passo.Item2()
        Next
        Recolhas.RegistarRecolha(r)
        r = Recolhas.Ficha(r.Numero)
        ' The registered pickup keeps the 2 marked boxes, and today becomes the requested date.
        Assert.Equal((2, Today), (r.NCaixasMarcadas, r.DataRecolhaPedida.Date))
        Dim cp = CartaGravada(), n = CartaGravada()
        ' Both cartas become external pickups of company TRANS.
        Sql("UPDATE cartas_porte SET cartaporterecolha = true, empresa_externa = 'TRANS' WHERE id::text IN (@p0, @p1)", cp.ID, n.ID)
        ' The annulled one must not be offered for export.
        Sql("UPDATE cartas_porte SET estado = 'Anulada' WHERE id::text = @p0", n.ID)
        Dim porExportar = Function() Recolhas.getRecolhasTransportaPorExportar().Select(Function(x) x.CartaPorte)
        Assert.Contains(cp.CartaPorte, porExportar())
        Assert.DoesNotContain(n.CartaPorte, porExportar())
        ' RegistarRecolhaExterna takes cp off the export list and sets Recolha_Exportada on the
        ' carta.
        Recolhas.RegistarRecolhaExterna(cp)
        Assert.DoesNotContain(cp.CartaPorte, porExportar())
        Assert.True(bllCartas_Porte.Ficha(cp.Carta_Porte, cp.Serie).Recolha_Exportada)
    End Sub

End Class
