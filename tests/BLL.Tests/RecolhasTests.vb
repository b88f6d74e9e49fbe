Imports Classes

Public Class RecolhasTests

    Private Shared Function Morada() As clsMorada
        Return New clsMorada With {.Nome = "Cliente " & Chave(""), .Morada1 = "Rua A 1", .CodigoPostal = "1000-001", .Cidade = "Lisboa", .Pais = "PT"}
    End Function

    Friend Shared Function Nova(Optional ByVal Filial As String = Nothing) As Recolha
        Return New Recolha With {.Filial = If(Filial, Chave("F")), .Cliente = Chave("C"), .Empresa = "EMP", .Tipo = RecolhaTipos.Recolha, .DataRecolhaPedida = Today.AddHours(15),
            .MoradaRecolha = Morada(), .Operador = "teste", .Volumes = New List(Of RecolhaVolume) From {New RecolhaVolume With {.Tipo = "CX", .Peso = 2.5D, .Volumes = 1}}}
    End Function

    <Fact>
    Public Sub Valida_JuntaOsErros()
        Assert.Equal("Recolha inválida.", Assert.Throws(Of Exception)(Function() Recolhas.Valida(Nothing)).Message)
        Dim r = Nova()
        r.DataRecolhaPedida = Today.AddDays(-1)
        r.Volumes = Nothing
        r.Tipo = RecolhaTipos.Entrega
        r.Estado = CType(99, RecolhaEstados)
        Dim msg = Assert.Throws(Of Exception)(Function() Recolhas.Valida(r)).Message
        Assert.Contains("anterior ao dia de hoje", msg)
        Assert.Contains("morada de entregua", msg)
        Assert.Contains("Tem de descrever a mercadoria", msg)
        Assert.Equal(RecolhaEstados.Registada, r.Estado)
        r = Nova()
        r.Volumes.Add(New RecolhaVolume With {.Peso = 4, .Volumes = 2})
        Assert.True(Recolhas.Valida(r))
    End Sub

    <Fact>
    Public Sub Recolhas_CRUD()
        Dim r = Nova()
        Recolhas.Inserir(r)
        Dim lida = Recolhas.Ficha(r.ID)
        Assert.Equal("Lisboa", lida.MoradaRecolha.Cidade)
        Assert.Equal(2.5D, lida.Volumes.Single().Peso)
        Assert.Equal(r.ID, Recolhas.Ficha(r.Numero).ID)
        lida.Volumes.Add(New RecolhaVolume With {.Tipo = "PL", .Peso = 100, .Volumes = 1})
        lida.MoradaRecolha.Cidade = "Sintra"
        Recolhas.Alterar(lida)
        lida = Recolhas.Ficha(r.ID)
        Assert.Equal({"Sintra", "2"}, {lida.MoradaRecolha.Cidade, lida.Volumes.Count.ToString()})
        Assert.Single(Recolhas.Lista(r.Filial, RecolhaTipos.Recolha, "EMP"))
        Assert.Single(Recolhas.Lista(r.Filial, RecolhaTipos.Recolha, Today))
        Assert.Single(Recolhas.Lista(r.Filial, RecolhaTipos.Recolha, "", Today, Today))
        Assert.Empty(Recolhas.Lista(r.Filial, RecolhaTipos.Entrega))
        Assert.Single(Recolhas.Lista(r.Cliente, Today, Today))
        Assert.True(Recolhas.NumeroRecolhasPendentes() > 0)
        Recolhas.AlterarEstado(r.ID, "teste", "Cliente desistiu", RecolhaEstados.Anulada)
        Assert.Equal(RecolhaEstados.Anulada, Recolhas.Ficha(r.ID).Estado)
        Assert.Empty(Recolhas.Lista(r.Filial, RecolhaTipos.Recolha, ""))
        Assert.Contains(Recolhas.getTiposVolume(), Function(t) t.Tipo = "CX")
    End Sub

    <Fact>
    Public Sub Estafetas_AtribuemLeemETransferem()
        For Each caso In {(CType(Nothing, AtribuirRecolhaEstafeta), "Pedido inválido."), (New AtribuirRecolhaEstafeta, "Operador inválido."),
                (New AtribuirRecolhaEstafeta With {.Operador = "op"}, "Estafeta inválido."),
                (New AtribuirRecolhaEstafeta With {.Operador = "op", .Estafeta = "E", .PorDefeito = True}, "Rota inválida.")}
            Assert.Equal(caso.Item2, Assert.Throws(Of Exception)(Sub() Recolhas.AtribuirEstafeta(caso.Item1)).Message)
        Next
        Dim est = Chave("E")
        Dim r = Nova(), r2 = Nova(r.Filial)
        r2.Rota = Chave("RT")
        Recolhas.Inserir(r)
        Recolhas.Inserir(r2)
        Recolhas.AtribuirEstafeta(New AtribuirRecolhaEstafeta With {.Recolha = r.ID, .Estafeta = est, .Operador = "op"})
        Recolhas.AtribuirEstafeta(New AtribuirRecolhaEstafeta With {.Rota = r2.Rota, .Estafeta = est, .Operador = "op", .PorDefeito = True})
        Assert.Equal(2, Recolhas.getEstafetaRecolhas(est).Count)
        Assert.False(Recolhas.Ficha(r.ID).Lida)
        Dim lista = Recolhas.Lista(est, Today, "op", True)
        Assert.Equal(2, lista.Count)
        Assert.True(Recolhas.Ficha(r.ID).Lida)
        Dim texto = TextoPDF(Recolhas.GerarGuiaEstafetaRecolhas(est, Today, "Estafeta Teste"))
        Assert.Contains("Estafeta Teste", texto)
        Assert.Contains(r2.Numero, texto)
        Dim outro = Chave("E")
        Recolhas.RegistarRecolhaAlteracaoEstafeta(r.ID, outro, "op")
        Assert.False(Recolhas.Ficha(r.ID).Lida)
        Recolhas.MarcarComoLida(New List(Of Guid) From {r.ID})
        Assert.True(Recolhas.Ficha(r.ID).Lida)
        Recolhas.TransferirRecolhas(New List(Of RecolhaTransferencia) From {New RecolhaTransferencia With {.Recolha = r2.ID, .Filial = "OUTRA", .Estafeta = outro, .Operador = "op"}})
        Assert.Equal("OUTRA", Recolhas.Ficha(r2.ID).Filial)
        Recolhas.RegistarLeitura(New List(Of String) From {r2.Numero})
        Assert.True(Recolhas.Lista(New List(Of String) From {r2.Numero}, "op").Single().DataLeitura.HasValue)
        Recolhas.RegistarRecolhas(New List(Of RegistoRecolha) From {New RegistoRecolha With {.Recolha = r.ID, .Caixas = 3, .Operador = outro}})
        Assert.Equal(RecolhaEstados.Recolhida, Recolhas.Ficha(r.ID).Estado)
        Assert.Equal(r2.ID, Recolhas.getEstafetaRecolhas(outro).Single().ID)
    End Sub

    <Fact>
    Public Sub Externas_RegistarRecolhaEExportacao()
        Dim r As New Recolha With {.Filial = Chave("F")}
        For Each passo In New(String, Action)() {("referência externa.", Sub() r.RecolhaExt = Chave("X")), ("o serviço", Sub() r.ServicoMarcado = "S"), ("superior a 0.", Sub() r.NCaixasMarcadas = 2)}
            Assert.EndsWith(passo.Item1, Assert.Throws(Of Exception)(Sub() Recolhas.RegistarRecolha(r)).Message)
            passo.Item2()
        Next
        Recolhas.RegistarRecolha(r)
        Assert.Equal(r.RecolhaExt, Recolhas.Ficha(r.Numero).RecolhaExt)
        Dim s = NovoServico()
        s.AgendamentoRecolha = True
        bllServicos.Alterar(s)
        Dim cp = NovaCarta(NovoCliente(), s)
        cp.CartaPorteRecolha = True
        cp.Data_Recolha = Today.AddDays(1)
        cp.DataRecolhaFinal = cp.Data_Recolha
        bllCartas_Porte.Inserir(cp)
        Dim porExportar = Recolhas.getRecolhasTransportaPorExportar().Single(Function(c) c.CartaPorte = cp.CartaPorte)
        porExportar.N_Recolha = "T1"
        Recolhas.RegistarRecolhaExterna(porExportar)
        Assert.DoesNotContain(Recolhas.getRecolhasTransportaPorExportar(), Function(c) c.CartaPorte = cp.CartaPorte)
    End Sub

End Class
