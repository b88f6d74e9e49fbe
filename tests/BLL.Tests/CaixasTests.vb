Imports Classes
Imports Classes.Logistica
Imports BLL.Logistica

''' <summary>
''' Builds the client, the position and the unsaved box that the logistics tests share.
''' </summary>
Public Module LogisticaComum

    ''' <summary>
    ''' Stores a company client with two packing-list validation addresses and returns its username,
    ''' which the boxes use as Cliente.
    ''' </summary>
    Public Function LogCliente() As String
        Dim u = New clsUtilizadores With {.Username = Chave("LC"), .Nome = "Cliente logística", .Particular = False, .EmailsValidacaoPackingList = "val1@x.pt;val2@x.pt",
            .LogisticaModeloEmailValidacaoPackingList = "M1"}
        bllUtilizadores.Inserir(u)
        Return u.Username
    End Function

    ''' <summary>
    ''' Stores a logistics position and returns its key.
    ''' </summary>
    Public Function LogPosicao() As String
        Dim p = Chave("P")
        bllPosicoes_Logisticas.Inserir(New clsPosicao_Logistica With {.Posicao_Logistica = p})
        Return p
    End Function

    ''' <summary>
    ''' Only the position's key is set, and the box is not saved here.
    ''' </summary>
    Public Function LogCaixa(ByVal c As String, ByVal l As String, ByVal pl As String, ByVal p As String) As clsCaixa
        Return New clsCaixa With {.Cliente = c, .Localizador = l, .PackingList = pl, .Posicao_Logistica = New clsPosicao_Logistica With {.Posicao_Logistica = p}}
    End Function

End Module

Public Class CaixasTests

    <Fact>
    Public Sub Caixa_InsereLeMoveEPicaEElimina()
        Dim c = LogCliente(), p1 = LogPosicao(), p2 = LogPosicao()
        Dim x = LogCaixa(c, "L1", "PLX", p1)
        ' Barcode is not set before this call, yet the steps below use it, so the test relies on
        ' Inserir giving the box one.
        bllCaixas.Inserir(x)
        x.Localizador = "L2" : x.PedidoCliente = "E1"
        bllCaixas.Alterar(x)
        bllCaixas.RegistarPosicaoLogistica(x.Barcode, p2)
        Dim f = bllCaixas.Ficha(x.Caixa)
        ' Both the Alterar change and the move by barcode show in the stored record.
        Assert.Equal({"L2", p2}, {f.Localizador, f.Posicao_Logistica.Posicao_Logistica})
        Assert.Equal(p2, bllCaixas.LocalizadorPosicoes(c, "L2").Single().Posicao_Logistica)
        Assert.Equal(p2, bllCaixas.CaixaLocalizadorPosicoes(x.Barcode).Single().Posicao_Logistica)
        Assert.Single(bllCaixas.Lista(c, p2))
        Assert.Equal({"L2"}, bllCaixas.getClienteLocalizadores(c))
        Assert.Equal({"PLX"}, bllCaixas.getClientePackingLists(c))
        ' The search text is lower case while the locator is "L2", so the match ignores case.
        Assert.Equal(1, bllCaixas.getClientesLocalizadorCaixas(c, Pesquisa:="l2").Single().NCaixas)
        bllCaixas.PicarCaixa(x.Barcode)
        bllCaixas.saveBarcodePedidoCliente(c, New List(Of BarCodePedidoCliente) From {New BarCodePedidoCliente With {.Barcode = x.Barcode, .PedidoCliente = "E2"}})
        ' Only E2 remains, so saving by barcode replaces the E1 order that was set through
        ' Alterar.
        Assert.Equal({"E2"}, bllCaixas.getClientePedidos(c))
        Dim n = bllCaixas.PedidoClienteCaixas(c, "E2").Single()
        ' One box for the order, and it counts as picked after PicarCaixa.
        Assert.Equal({1, 1}, {n.NCaixas, n.Picadas})
        bllCaixas.Eliminar(New List(Of Guid) From {x.Caixa})
        Assert.Empty(bllCaixas.Lista(c))
    End Sub

    <Fact>
    Public Sub Valida_JuntaAsMensagensEmFalta()
        ' The message holds all four missing-field texts, so Valida gathers every fault before it
        ' throws.
        Dim m = Assert.Throws(Of Exception)(Function() bllCaixas.Valida(New clsCaixa)).Message
        For Each t In {"o código do cliente.", "o localizador.", "o packinglist.", "a posição logistica."}
            Assert.Contains("Tem de preencher " & t, m)
        Next
        ' An empty position is refused on its own; with it filled, Valida returns True.
        Assert.Throws(Of Exception)(Function() bllCaixas.Valida(LogCaixa("C", "L", "PL", "")))
        Assert.True(bllCaixas.Valida(LogCaixa("C", "L", "PL", "P")))
    End Sub

    <Fact>
    Public Sub InserirLista_ComUmaCaixaMaNaoGuardaNada()
        Dim c = LogCliente(), p = LogPosicao()
        Dim l = New List(Of clsCaixa) From {LogCaixa(c, "L1", "PL", p), LogCaixa(c, "", "PL", p)}
        ' The second box has no locator, and the whole list is refused.
        Assert.Throws(Of Exception)(Sub() bllCaixas.Inserir(l))
        l = New List(Of clsCaixa) From {LogCaixa(c, "L1", "PL", p), LogCaixa(c, "L2", "PL", p)}
        l(1).Barcode = "B" & c : l(0).Barcode = l(1).Barcode
        ' Two boxes in one list with the same barcode are refused.
        Assert.ThrowsAny(Of Exception)(Sub() bllCaixas.Inserir(l))
        ' Nothing from either failed list was stored, so a list is saved all or nothing.
        Assert.Empty(bllCaixas.Lista(c))
        ' With this barcode cleared, Inserir assigns one and the list no longer clashes.
        l(0).Barcode = Nothing
        bllCaixas.Inserir(l)
        Assert.Equal(2, bllCaixas.Lista(c).Count)
        ' The single-id overload removes only that box.
        bllCaixas.Eliminar(l(0).Caixa)
        Assert.Equal({l(1).Caixa}, bllCaixas.Lista(c).Select(Function(x) x.Caixa))
    End Sub

End Class
