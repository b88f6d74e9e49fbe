Imports Classes

Public Class SessoesPicagemTests

    <Fact>
    Public Sub Picagens_GuardamAsConhecidasEDevolvemErros()
        Dim cp = CartaGravada()
        Dim mau = Chave("BAD")
        Dim erros = Picagens.Inserir(New List(Of Picagem) From {New Picagem With {.BarCode = cp.CartaPorte, .Operador = "op"}, New Picagem With {.BarCode = mau, .Operador = "op"}})
        Assert.Equal(mau, erros.Single().BarCode)
        Assert.Equal({cp.CartaPorte}, Picagens.VerificarBarCodePicagem(New List(Of String) From {cp.CartaPorte, mau}, Today, Today))
        Assert.Empty(Picagens.VerificarBarCodePicagem(New List(Of String) From {cp.CartaPorte}, Today.AddDays(1), Today.AddDays(2)))
    End Sub

    <Fact>
    Public Sub Sessoes_LeiturasCaixasFechoEImpressao()
        Dim cp = CartaGravada()
        Dim filial = Chave("F")
        Dim s As New SessaoPicagem With {.Empresa = "UPS", .Filial = filial, .Operador = "op"}
        SessoesPicagem.Inserir(s)
        SessoesPicagem.InserirLeitura(New Picagem With {.Sessao = s.Sessao, .BarCode = cp.CartaPorte})
        Assert.Single(SessoesPicagem.InserirLeituras(New List(Of Picagem) From {New Picagem With {.Sessao = s.Sessao, .BarCode = Chave("X")}}))
        Dim inst As New SessoesPicagem
        inst.InserirCaixa(New SessaoPicagemCaixa With {.Sessao = s.Sessao, .Caixa = "CX1"})
        inst.InserirErro(New SessaoPicagemErro With {.Sessao = s.Sessao, .BarCode = "Y", .Erro = "Duplicada"})
        Dim lida = SessoesPicagem.Ficha(s.Sessao)
        Assert.Equal(cp.CartaPorte, lida.Leituras.Single().CartaPorte)
        Assert.Equal("CX1", lida.Caixas.Single().Caixa)
        Assert.Equal(2, lida.Erros.Count)
        Assert.Single(SessoesPicagem.Lista("UPS", filial))
        Assert.Single(SessoesPicagem.Lista("UPS", Today, filial))
        Assert.Single(SessoesPicagem.Lista("UPS", Nothing, filial))
        Assert.Contains(s.Sessao, TextoPDF(SessoesPicagem.Imprimir(lida, Nothing).Single()))
        SessoesPicagem.EliminarCartaPorte(s.Sessao, cp.CartaPorte, "op")
        Assert.Empty(SessoesPicagem.Ficha(s.Sessao).Leituras)
        SessoesPicagem.Fechar(s.Sessao)
        Assert.True(SessoesPicagem.Ficha(s.Sessao).Fechada)
        Assert.Empty(SessoesPicagem.Lista("UPS", filial))
        Dim f As New Filial With {.Morada = New clsMorada With {.Nome = "Filial Norte"}, .Centro = New clsMorada With {.Nome = "Centro CTT"}}
        Dim texto = TextoPDF(SessoesPicagem.Imprimir(New SessaoPicagem With {.Sessao = s.Sessao, .Empresa = "cttex"}, f).Single())
        Assert.Contains("Fecho CTT", texto)
        Assert.Contains("Centro CTT", texto)
    End Sub

End Class
