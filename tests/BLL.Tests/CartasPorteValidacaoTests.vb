Imports Classes
Imports B = BLL.bllCartas_Porte

Public Class CartasPorteValidacaoTests

    ''' <summary>
    ''' Builds an unsaved note with its service record attached directly. The record allows 5
    ''' packages, 100 kg per package, width 10 and perimeter 90.
    ''' </summary>
    Private Shared Function C(Optional ByVal n As Integer = 1) As clsCartas_Porte
        Dim cp = NovaCarta(New clsUtilizadores With {.Username = "X1"}, New clsServicos With {.Servico = "S1"}, n)
        cp.Servico_Ficha = New clsServicos With {.Ativo = True, .Empresa = "", .Conversao = 0.0002D, .N_Volumes_MAX = 5, .Peso_Max = 100, .Peso_Max_CP = 500,
            .Volumetria_MAX = 100000, .Volumetria_Max_CP = 500000, .Largura_MAX = 10, .Comprimento_MAX = 100, .Altura_MAX = 100, .PerimetroMAX = 90}
        Return cp
    End Function

    ''' <summary>
    ''' V and P return the text of the error thrown by each validator.
    ''' </summary>
    Private Shared Function V(ByVal cp As clsCartas_Porte) As String
        Return Erro(Sub() B.Validar_Carta_Porte(cp))
    End Function

    Private Shared Function P(ByVal cp As clsCartas_Porte) As String
        Return Erro(Sub() B.ValidarCartaPortePacotes(cp))
    End Function

    <Fact>
    Sub Validar_Carta_Porte_TipoPesosDescricoes()
        Dim cp = C(2)
        ' Weights of 1.234 and 0.125 give Total_Kgs 1.35, not 1.359.
        cp.Pacotes(0).Peso = 1.234D : cp.Pacotes(1).Peso = 0.125D
        Assert.True(B.Validar_Carta_Porte(cp))
        ' PT to PT gives Tipo N, packages are numbered from 1, and the second gets Id_Pacote 2.
        Assert.Equal("N"c, cp.Tipo) : Assert.Equal("E"c, cp.Tipo_Destinatario) : Assert.Equal(1.35D, cp.Total_Kgs) : Assert.Equal(2S, cp.Pacotes(1).Id_Pacote)
        ' A country code in lower case still counts as Portugal.
        cp = C() : cp.PaisDestinatario = "pt" : B.Validar_Carta_Porte(cp) : Assert.Equal("N"c, cp.Tipo)
        cp = C() : cp.PaisDestinatario = "ES" : B.Validar_Carta_Porte(cp) : Assert.Equal("E"c, cp.Tipo)
        cp = C() : cp.PaisRemetente = "ES" : B.Validar_Carta_Porte(cp) : Assert.Equal("I"c, cp.Tipo)
        ' ES to FR has neither address in PT. This error comes in one message together with the
        ' missing description and the zero weight.
        cp = C() : cp.PaisRemetente = "ES" : cp.PaisDestinatario = "FR" : cp.Pacotes(0).Descricao = Nothing : cp.Pacotes(0).Peso = 0
        Dim m = V(cp)
        Assert.Contains("Pelo menos um dos endereços", m) : Assert.Contains("descrição da mercadoria", m) : Assert.Contains("superior a 0", m)
        ' LTR allows a single package, and its zero weights are not reported.
        cp = C(2) : cp.Tipo_Pacote = "LTR" : cp.Pacotes.ForEach(Sub(x) x.Peso = 0)
        m = V(cp)
        Assert.Contains("só pode conter um 1 volume", m) : Assert.DoesNotContain("superior a 0", m)
    End Sub

    <Fact>
    Sub Validar_Carta_Porte_EmailsValoresJanelaAccessPoint()
        Dim cp = C()
        cp.EmailRemetente = " a@exemplo.pt " : cp.Valor = 5 : cp.Valor_Mercadoria = 9 : cp.Servico = "T21" : cp.CodigoPostalDestinatario = "9000-001"
        cp.DataEntregaInicial = Today.AddHours(18) : cp.DataEntregaFinal = Today.AddHours(9)
        B.Validar_Carta_Porte(cp)
        ' The email is trimmed, both values become 0, and T21 to 9000-001 becomes "NilhasM".
        Assert.Equal("a@exemplo.pt", cp.EmailRemetente) : Assert.Equal(0D, cp.Valor + cp.Valor_Mercadoria) : Assert.Equal("NilhasM", cp.Servico)
        ' With the window start at 18:00 after its end at 09:00, the start hour comes back as 9.
        Assert.Equal(9, cp.DataEntregaInicial.Value.Hour)
        cp = C()
        cp.EmailRemetente = "a b@x" : cp.Contra_Reembolso = True : cp.Seguro = True : cp.AccessPointID = "AP1"
        cp.DataEntregaInicial = Today : cp.DataEntregaFinal = Today.AddDays(1)
        ' All six problems come back in one message.
        Dim m = V(cp)
        For Each t In {"email do remetente é inválido", "contra reembolso", "valor da mercadoria", "mesmo dia", "email do destinatário", "morada do Access Point"}
            Assert.Contains(t, m)
        Next
        cp = C() : cp.EmailDestinatario = "d@exemplo.pt" : cp.AccessPointID = "AP1" : cp.AccessPointMorada = New clsMorada
        B.Validar_Carta_Porte(cp)
        ' AccessPointMoradaID is taken from the Morada of the access-point address.
        Assert.Equal(cp.AccessPointMorada.Morada, cp.AccessPointMoradaID) : Assert.True(cp.AccessPointMoradaID.HasValue)
    End Sub

    <Fact>
    Sub ValidarCartaPortePacotes_Limites()
        Dim cp = C(2)
        cp.Servico_Ficha.N_Volumes_MAX = 1
        Assert.Contains("mais de 1 volumes", P(cp))
        cp = C()
        ' 150 kg exceeds 100, width 20 exceeds 10, and the perimeter exceeds 90.
        cp.Pacotes(0).Altura = 30 : cp.Pacotes(0).Largura = 20 : cp.Pacotes(0).Comprimento = 50 : cp.Pacotes(0).Peso = 150
        Dim m = P(cp)
        Assert.Contains("Kgs (100) no volume 1", m) : Assert.Contains("largura máxima", m) : Assert.Contains("perimetro máximo (90)", m)
        cp.Pacotes(0).Peso = 2 : cp.Servico_Ficha.Largura_MAX = 100 : cp.Servico_Ficha.PerimetroFormulaCalculo = PerimetroFormulasCalculo.Parisiemans : cp.Servico_Ficha.PerimetroMAX = 150
        B.ValidarCartaPortePacotes(cp)
        ' PesoV is 30 × 20 × 50 = 30000 × Conversao 0.0002 = 6.
        Assert.Equal(6D, cp.Pacotes(0).PesoV)
        cp.Servico_Ficha.PerimetroMAX = 149
        ' Under Parisiemans the perimeter of 30×20×50 passes at 150 and fails at 149.
        Assert.Contains("perimetro máximo (149)", P(cp))
        cp = C(2) : cp.Servico_Ficha.ForcaMedidas = True : cp.Pacotes(1).Altura = 0
        ' ForcaMedidas rejects a package with a zero height.
        Assert.Contains("medidas do volume 2", P(cp))
        cp.Pacotes(1).Altura = 1 : cp.Servico_Ficha.Peso_Max_CP = 3
        ' Two 2 kg packages make 4 kg, above the Peso_Max_CP of 3.
        Assert.Contains("limite de Kgs (3) permitidos", P(cp))
    End Sub

    <Fact>
    Sub ValidarCartaPorteServico_LimpaOuRecusa()
        Dim u As New clsUtilizadores With {.Filial = "porto", .TalnoNixConta = "TN9"}
        Dim cp = C()
        cp.Servico_Ficha = Nothing
        ' A missing service and a default one (with Ativo False) each give an exact message.
        Assert.Equal("Serviço Inválido.", Erro(Sub() B.ValidarCartaPorteServico(cp, u)))
        cp.Servico_Ficha = New clsServicos
        Assert.Equal("O serviço está desativado.", Erro(Sub() B.ValidarCartaPorteServico(cp, u)))
        cp.Servico_Ficha = New clsServicos With {.Ativo = True, .Empresa = "TRANS", .Empresa_Servico = "X"}
        cp.EntregaSabado = True : cp.Recolha_Pacotes = 3 : cp.CartaPorteRecolha = True : cp.Data_Recolha = Today : cp.DataEntregaInicial = Today
        ' For service "TRANS", Saturday delivery, pickup and the delivery window are cleared. The
        ' TalnoNix account and branch come from the user, and Servico_Ext comes from
        ' Empresa_Servico.
        B.ValidarCartaPorteServico(cp, u)
        Assert.False(cp.EntregaSabado Or cp.CartaPorteRecolha) : Assert.Equal(0, cp.Recolha_Pacotes) : Assert.Null(cp.Data_Recolha) : Assert.Null(cp.DataEntregaInicial)
        Assert.Equal("TN9", cp.TalnoNixAccountCode) : Assert.Equal("porto", cp.FilialDestino) : Assert.Equal("X", cp.Servico_Ext)
        ' Cash on delivery, signed document and insurance are each refused on their own.
        cp.Valor = 1
        Assert.Contains("contra reembolso", Erro(Sub() B.ValidarCartaPorteServico(cp, u)))
        cp.Valor = 0 : cp.Pedido_Documento = True
        Assert.Contains("assinatura", Erro(Sub() B.ValidarCartaPorteServico(cp, u)))
        cp.Pedido_Documento = False : cp.Seguro = True
        Assert.Contains("seguro", Erro(Sub() B.ValidarCartaPorteServico(cp, u)))
    End Sub

End Class
