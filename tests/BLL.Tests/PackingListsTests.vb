Imports Classes.Logistica
Imports BLL.Logistica

Public Class PackingListsTests

    ''' <summary>
    ''' Arguments alternate localizador and box count; integer division drops an unpaired last
    ''' value, and PL with no pairs gives an empty list.
    ''' </summary>
    Private Shared Function PL(ByVal nome As String, ParamArray l() As Object) As PackingListCaixas
        Return New PackingListCaixas With {.PackingList = nome, .Localizadores = Enumerable.Range(0, l.Length \ 2).Select(Function(i) New clsLocalizadorNCaixas With {.Localizador = l(2 * i), .NCaixas = l(2 * i + 1)}).ToList()}
    End Function

    <Fact>
    Public Sub ValidaPackingList_SomaSemCasoEJuntaLocalizadoresPicados()
        Dim c = LogCliente(), p = LogPosicao(), n = Chave("PL")
        ' Five boxes under packing list n: matched without regard to case, that is four A boxes
        ' and one B box.
        Dim caixas = {"a", "a", "A", "B", "A"}.Select(Function(l) LogCaixa(c, l, n, p)).ToList()
        bllCaixas.Inserir(caixas)
        ' The first four boxes are picked, so A has 3 picked and B has 1; the last A box stays
        ' unpicked.
        caixas.Take(4).ToList().ForEach(Sub(x) bllCaixas.PicarCaixa(x.Barcode))
        ' The result keeps the expected localizadores in order (A with 10, C with 1) and adds B,
        ' which was picked but not expected.
        Dim r = bllCaixas.ValidaPackingList(c, New List(Of PackingListCaixas) From {PL(n, "A", 10, "C", 1)}).Single().Localizadores
        Assert.Equal({"A", "C", "B"}, r.Select(Function(x) x.Localizador))
        Assert.Equal({3S, 0S, 1S}, r.Select(Function(x) x.Picadas))
        bllCaixas.InserirCaixaBarcode(n, p, caixas(4).Barcode)
        ' A barcode that belongs to no box is added to the list by hand.
        bllCaixas.InserirCaixaBarcode(n, p, "N" & n)
        bllCaixas.FinalizarPackingList(n, "FIM")
        Dim ns = bllCaixas.getPackingListNotSend(c).Single()
        ' The unsent list has six barcodes, among them the one added by hand.
        Assert.Equal((n, 6), (ns.PackingList, ns.Barcodes.Count))
        Assert.Contains("N" & n, ns.Barcodes)
    End Sub

    <Fact>
    Public Sub EnviarEmail_ClienteDesconhecidoEDivergencias()
        ' An unknown client is rejected before any mail is built.
        Assert.Equal("O cliente não foi encontrado", Assert.Throws(Of Exception)(Sub() bllCaixas.Enviar_Email(Chave("X"), New List(Of PackingListCaixas), "", "op")).Message)
        Dim c = LogCliente(), n = Chave("PL")
        Dim l = PL(n, "LOK", 2, "LDIF", 10)
        ' LOK has all 2 boxes picked and is left out of the mail; LDIF has 7 of 10, a difference
        ' of 3.
        l.Localizadores(0).Picadas = 2 : l.Localizadores(1).Picadas = 7
        ' The second list has no localizadores and shows as a row spanning four columns.
        bllCaixas.Enviar_Email(c, New List(Of PackingListCaixas) From {l, PL(n & "B")}, n & "@x.pt", "op")
        Dim m = Mails(n & "@x.pt").Single()
        ' The address passed in comes after two other recipients.
        Assert.Contains("To: val1@x.pt, val2@x.pt, " & n & "@x.pt", m)
        m = Text.Encoding.UTF8.GetString(Convert.FromBase64String(m.Substring(m.IndexOf(vbCrLf & vbCrLf))))
        For Each t In {"<td>LDIF</td><td>10</td><td>7</td><td>3</td>", n & "B</td><td colspan=""4"">"}
            Assert.Contains(t, m)
        Next
        Assert.DoesNotContain("LOK", m)
    End Sub

    <Fact>
    Public Sub EntradaCaixas_CriaLePicaFinalizaEEnvia()
        Dim c = LogCliente(), p = LogPosicao()
        Dim n = bllCaixas.CriarPackingListCaixas(c)
        Dim b = {Chave("B"), Chave("B")}
        Dim erros = bllCaixas.InserirEntradaCaixas(New EntradaCaixas With {.Cliente = c, .PackingList = n, .Caixas = New List(Of EntradaCaixa) From {
            New EntradaCaixa With {.Barcode = b(0), .Localizador = "L1"}, New EntradaCaixa With {.Barcode = b(1), .Localizador = "L1", .Posicao = p},
            New EntradaCaixa With {.Barcode = b(0), .Localizador = "L2"}, New EntradaCaixa With {.Barcode = Chave("B"), .Localizador = "L3", .Posicao = "?"}}})
        Assert.Equal({3, 4}, erros.Select(Function(e) e.Linha))
        Assert.Equal(b.OrderBy(Function(x) x), EntradasCaixa.getClienteCaixasEntradaCaixas(n).Select(Function(x) x.Barcode).OrderBy(Function(x) x))
        Assert.Contains(n, bllCaixas.getClientePackingListEntradaCaixas(c))
        bllCaixas.InserirCaixaBarcode(n, p, b(0))
        ' An unknown barcode is picked alongside b(0).
        bllCaixas.InserirCaixaBarcode(n, p, "X" & b(1))
        bllCaixas.FinalizarPackingList(n, "FIM")
        Assert.DoesNotContain(n, bllCaixas.getClientePackingListEntradaCaixas(c))
        ' After finalising, the list counts three boxes.
        Assert.Equal(3, EntradasCaixa.getClientePackingListsEntradaCaixas(c).Single().NCaixas)
        ' The report has one row per localizador; L1 shows 1 picked because only b(0) of its two
        ' boxes was picked.
        Dim r = bllCaixas.getEntradaStocksReport(n).Rows.Cast(Of DataRow).ToDictionary(Function(x) x("localizador").ToString(), Function(x) CInt(x("picadas")))
        Assert.Equal(1, r("L1"))
        Dim ns = bllCaixas.getPackingListNotSend(c).Single()
        ' Sorting by first character puts the B key before the X barcode.
        Assert.Equal({b(0), "X" & b(1)}, ns.Barcodes.OrderBy(Function(x) x(0)))
        ' Marking the list as sent removes it from the unsent lists, and AbrirPackingList makes it
        ' open again.
        bllCaixas.setPackingListsSendData(c, New List(Of String) From {n})
        Assert.Empty(bllCaixas.getPackingListNotSend(c))
        EntradasCaixa.AbrirPackingList(n)
        Assert.Contains(n, bllCaixas.getClientePackingListEntradaCaixas(c))
    End Sub

    <Fact>
    Public Sub ModelosEntradaCaixas_SoOsDoTipo()
        Dim m = Chave("M")
        ' Two models are inserted, one per type, and only the EntradaCaixas type comes back;
        ' StartsWith keeps this test's rows.
        Sql("INSERT INTO modelos_logistica VALUES (@p0, 1, 'Entrada'), (@p0 || 'V', 2, 'Validação')", m)
        Assert.Equal({m}, ModelosLogisticas.getModelosEntradaCaixas(TiposModelosLogistica.EntradaCaixas).Select(Function(x) x.Modelo).Where(Function(x) x.StartsWith(m)))
    End Sub

    <Fact>
    Public Sub Etiquetas_PDFsComAsCaixas()
        Dim c = LogCliente(), p = LogPosicao(), n = Chave("PL")
        Dim x = LogCaixa(c, "L9", n, p)
        bllCaixas.Inserir(x)
        ' Each PDF is read as Latin-1 text and must contain the box barcode or the list name.
        Assert.Contains(x.Barcode, TextoPDF(bllCaixas.Etiquetas(New List(Of clsCaixa) From {x})))
        Assert.Contains("barcode: " & x.Barcode, TextoPDF(bllCaixas.EtiquetasLogisticaPackingListPDF(n)))
        Assert.Contains(n, TextoPDF(bllCaixas.EtiquetasEntradaCaixas(n)))
    End Sub

End Class
