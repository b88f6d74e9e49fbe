Imports Classes
Imports B = BLL.bllCartas_Porte

Public Class CartasPorteTransportadorasTests

    ''' <summary>
    ''' Builds a client with UPS account Conta and fixed credentials.
    ''' </summary>
    Private Shared Function Ups(ByVal Conta As String) As clsUtilizadores
        Return NovoCliente(Sub(u)
                               u.UPS_Conta = Conta : u.UPS_User = "u" : u.UPS_Pass = "p"
                           End Sub)
    End Function

    ''' <summary>
    ''' Sets the weight of the first package, client-paid carriage with a billing postal code and
    ''' country, and customs paid by "Outro".
    ''' </summary>
    Private Shared Function CartaUPS(ByVal c As clsUtilizadores, ByVal s As clsServicos, Optional ByVal Kgs As Decimal = 2) As clsCartas_Porte
        Dim cp = NovaCarta(c, s)
        cp.Pacotes(0).Peso = Kgs : cp.PagamentoPortes = PagamentoPortesTipo.Cliente : cp.ContaTerceirosCodigoPostal = "1000-001" : cp.ContaTerceirosPais = "PT" : cp.PagamentoDespesasAlfandegarias = PagamentoPortesTipo.Outro
        Return cp
    End Function

    <Fact>
    Sub UPS_EtiquetasEAnulacaoRecusada()
        Dim cp = CartaUPS(Ups("U1"), NovoServico("UPS"))
        cp.ContaTerceiros = "U1"
        ' Passing TipoEtiqueta.PDF still gives an external number starting "1Z", then the account,
        ' then the note number.
        B.Inserir(cp, TipoEtiqueta.PDF)
        Dim lida = B.PesquisaNumeroCartaPorteExt(cp.Num_Carta_Porte_Ext, "ups")
        Assert.Equal(cp.ID, lida.ID) : Assert.StartsWith("1ZU1" & cp.Carta_Porte, lida.Num_Carta_Porte_Ext)
        ' The label shows the external number followed by "01".
        Assert.Contains(lida.Num_Carta_Porte_Ext & "01", TextoPDF(B.Carta_Porte_Etiqueta(cp.Carta_Porte, cp.Serie, FormatoEtiqueta.A4, 1)(0)))
        B.Anular(lida, "op", "ops@exemplo.pt")
        Dim antes = Mails("Erro ao anular").Count
        ' Cancelling a second time fails with "não encontrado" and sends one more "Erro ao anular"
        ' mail.
        Assert.Contains("não encontrado", Erro(Sub() B.Anular(lida, "op", "ops@exemplo.pt")))
        Assert.Equal(antes + 1, Mails("Erro ao anular").Count)
    End Sub

    <Fact>
    Sub UPS_RegrasDeContaEFaturacao()
        Dim c = Ups("U1")
        Dim cp = CartaUPS(c, NovoServico("UPS", "femastandard"))
        B.Inserir(cp)
        ' femastandard on client account U1 is billed to 1A559W.
        Assert.Equal("1A559W", B.Ficha(cp.ID).ContaTerceiros)
        cp = CartaUPS(c, NovoServico("UPS", "eurosaver"), 0.3D)
        cp.Tipo_Pacote = "LTR" : cp.PaisDestinatario = "ES" : cp.CodigoPostalDestinatario = "28001" : cp.CidadeDestinatario = "Madrid"
        B.Inserir(cp)
        ' The check reads cp itself, so Inserir writes the chosen account back onto the object
        ' passed.
        Assert.Equal("1A559W", cp.ContaTerceiros)
        cp = CartaUPS(Ups("1A559W"), NovoServico("UPS", "femastandard"), 45)
        B.Inserir(cp)
        ' On client account 1A559W, femastandard at 45 kg moves to 4778V7.
        Assert.Equal("4778V7", cp.ContaTerceiros)
        ' Eurosaver over 5 kg on days 1-8 and 17-24 keeps the client's account; euroexpress under 35 kg stays on 1A559W.
        For Each caso In {("eurosaver", 7D, "U1"), ("euroexpress", 10D, "1A559W")}
            cp = CartaUPS(c, NovoServico("UPS", caso.Item1), caso.Item2)
            ' Day 5 of the month falls in the 1–8 window.
            cp.PaisDestinatario = "ES" : cp.CodigoPostalDestinatario = "28001" : cp.CidadeDestinatario = "Madrid" : cp.Data = New Date(2026, 12, 5)
            B.Inserir(cp)
            Assert.Equal(caso.Item3, cp.ContaTerceiros)
        Next
        ' Euroexpress on 1A559W to GB moves to 4778V7 at any weight.
        cp = CartaUPS(Ups("1A559W"), NovoServico("UPS", "euroexpress"), 10)
        cp.PaisDestinatario = "GB" : cp.CodigoPostalDestinatario = "SW1A 1AA" : cp.CidadeDestinatario = "London"
        B.Inserir(cp)
        Assert.Equal("4778V7", cp.ContaTerceiros)
        cp = CartaUPS(c, NovoServico("UPS")) : cp.ContaTerceirosCodigoPostal = Nothing
        ' Without a billing postal code the note is refused, and cp keeps account U1 and number 0.
        Assert.Contains("código postal da conta de faturação", Erro(Sub() B.Inserir(cp)))
        Assert.Equal("U1", cp.ContaTerceiros) : Assert.Equal(0, cp.Carta_Porte)
        cp = CartaUPS(c, NovoServico("UPS")) : cp.PagamentoDespesasAlfandegarias = PagamentoPortesTipo.Conta
        ' Customs paid by Conta needs its own account, and once an account, postal code and
        ' country are set the insert succeeds.
        Assert.Contains("conta de pagamento de taxas", Erro(Sub() B.Inserir(cp)))
        cp.PagamentoDespesasAlfandegariasConta = "D1" : cp.PagamentoDespesasAlfandegariasCodigoPostal = "1000-001" : cp.PagamentoDespesasAlfandegariasPais = "PT"
        B.Inserir(cp)
        Assert.StartsWith("1Z", B.Ficha(cp.ID).Num_Carta_Porte_Ext)
    End Sub

    <Fact>
    Sub UPS_TaxasPeloCliente_ContaUPSPartilhada()
        Dim k = Chave("K")
        Sql("INSERT INTO contas_ups VALUES (@p0, '2000-002', 'PT')", k)
        ' Clears the cached list so that getContasUPS reloads it and includes the new row.
        B.ContasUPS = Nothing
        Assert.Contains(B.getContasUPS(), Function(x) x.Conta = k AndAlso x.CodigoPostal = "2000-002")
        Dim cp = CartaUPS(Ups(k), NovoServico("UPS"))
        cp.PagamentoDespesasAlfandegarias = PagamentoPortesTipo.Cliente
        B.Inserir(cp)
        Dim lida = B.Ficha(cp.ID)
        ' Customs paid by Cliente take the account, postal code and country from the contas_ups
        ' row for the client's account.
        Assert.Equal({k, "2000-002", "PT"}, {lida.PagamentoDespesasAlfandegariasConta, lida.PagamentoDespesasAlfandegariasCodigoPostal, lida.PagamentoDespesasAlfandegariasPais})
    End Sub

    <Fact>
    Sub Envialia_CTTExpresso_Correos()
        Dim cp = NovaCarta(NovoCliente(Sub(u) u.CodigoClienteEnvialia = "000123"), NovoServico("ENVIA"))
        ' Without AgenciaEnvialia the exact message is "Código da agência não definido!".
        Assert.Equal("Código da agência não definido!", Erro(Sub() B.Inserir(cp)))
        cp = NovaCarta(NovoCliente(Sub(u)
                                       u.AgenciaEnvialia = "2800" : u.CodigoClienteEnvialia = "000123"
                                   End Sub), NovoServico("ENVIA"), 2)
        B.Inserir(cp)
        Dim lida = B.Ficha(cp.ID)
        ' The Envialia number starts with "0", then the agency, then the note number.
        Assert.StartsWith("02800" & cp.Carta_Porte, lida.Num_Carta_Porte_Ext) : Assert.Equal("ENVIA", lida.Empresa_Externa)
        B.Anular(lida, "op", "ops@exemplo.pt")
        cp = NovaCarta(NovoCliente(), NovoServico("CTTEX"))
        ' A CTTEX client without CTTExpressoConta fails on authentication.
        Assert.Contains("autenticação", Erro(Sub() B.Inserir(cp)))
        cp = NovaCarta(NovoCliente(Sub(u) u.CTTExpressoConta = "CTT001"), NovoServico("CTTEX"))
        B.Inserir(cp)
        lida = B.Ficha(cp.ID)
        Assert.StartsWith("EC" & cp.Carta_Porte, lida.Num_Carta_Porte_Ext) : Assert.Equal("CLI001", lida.CTTExpressoClientId)
        cp = NovaCarta(NovoCliente(), NovoServico("CORRE"), 2)
        B.Inserir(cp)
        Dim volumes = bllCP_Pacotes.Lista(cp.Carta_Porte, cp.Serie)
        Assert.StartsWith("PQ" & cp.CartaPorte, B.Ficha(cp.ID).Num_Carta_Porte_Ext)
        ' Each Correos package gets its own barcode, starting "PQ" followed by the note.
        Assert.All(volumes, Sub(v) Assert.StartsWith("PQ" & cp.CartaPorte, v.BarCode)) : Assert.NotEqual(volumes(0).BarCode, volumes(1).BarCode)
        ' Replaces the barcode of package 2 only.
        B.AlterarCorreos(2, cp.Carta_Porte, cp.Serie, "NOVO")
        Assert.Equal("NOVO", bllCP_Pacotes.Ficha(cp.Carta_Porte, cp.Serie, 2).BarCode)
    End Sub

End Class
