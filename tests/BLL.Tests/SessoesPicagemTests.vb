Imports Classes

Public Class SessoesPicagemTests

    <Fact>
    Public Sub PicagensESessoes_LeiturasErrosFechoEImpressao()
        ' cp is a stored consignment, while mau and f are keys that no consignment or branch uses
        ' yet.
        Dim cp = CartaGravada().CartaPorte, mau = Chave("X"), f = Chave("F")
        ' Inserir returns only the readings it could not match, so just the unknown barcode comes
        ' back.
        Assert.Equal(mau, Picagens.Inserir(Ls(New Picagem With {.BarCode = cp}, New Picagem With {.BarCode = mau})).Single().BarCode)
        ' Only barcodes that have a reading in the date range are returned, so mau is left out.
        Assert.Equal({cp}, Picagens.VerificarBarCodePicagem(Ls(cp, mau), Today, Today))
        Dim s As New SessaoPicagem With {.Empresa = "UPS", .Filial = f}
        SessoesPicagem.Inserir(s)
        SessoesPicagem.InserirLeitura(New Picagem With {.Sessao = s.Sessao, .BarCode = cp})
        ' Reading the unknown barcode into the session is reported back as one rejected reading.
        Assert.Single(SessoesPicagem.InserirLeituras(Ls(New Picagem With {.Sessao = s.Sessao, .BarCode = mau})))
        Call New SessoesPicagem().InserirCaixa(New SessaoPicagemCaixa With {.Sessao = s.Sessao, .Caixa = "CX1"})
        Call New SessoesPicagem().InserirErro(New SessaoPicagemErro With {.Sessao = s.Sessao, .Erro = "Duplicada"})
        Dim lida = SessoesPicagem.Ficha(s.Sessao)
        ' Two errors are expected after inserting only one, so the rejected reading also records
        ' an error.
        Assert.Equal((cp, "CX1", 2), (lida.Leituras.Single().CartaPorte, lida.Caixas.Single().Caixa, lida.Erros.Count))
        ' Both overloads of Lista, by branch and by date plus branch, return the open session.
        Assert.Equal({1, 1}, {SessoesPicagem.Lista("UPS", f), SessoesPicagem.Lista("UPS", Today, f)}.Select(Function(l) l.Count))
        Assert.Contains(s.Sessao, TextoPDF(SessoesPicagem.Imprimir(lida, Nothing).Single()))
        ' Removing the consignment empties the readings before the session is closed.
        SessoesPicagem.EliminarCartaPorte(s.Sessao, cp, "op")
        SessoesPicagem.Fechar(s.Sessao)
        lida = SessoesPicagem.Ficha(s.Sessao)
        Assert.Equal((0, True), (lida.Leituras.Count, lida.Fechada))
        ' A closed session drops out of the per-branch list.
        Assert.Empty(SessoesPicagem.Lista("UPS", f))
        lida.Empresa = "cttex"
        ' For cttex, the printout switches to a CTT closing layout that includes the branch's
        ' Centro name.
        Dim texto = TextoPDF(SessoesPicagem.Imprimir(lida, New Filial With {.Morada = New clsMorada, .Centro = New clsMorada With {.Nome = "Centro CTT"}}).Single())
        Assert.Contains("Fecho CTT", texto)
        Assert.Contains("Centro CTT", texto)
    End Sub

End Class
