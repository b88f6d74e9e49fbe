Imports Classes.Logistica

Namespace Logistica
''' <summary>
''' Stores and queries caixas and the packinglists they belong to: announcing boxes, scanning them
''' in (datapicagem), placing them at positions, and marking lists finalised and sent. A list
''' carries datafinalizado, set by FinalizarPackingList, and dataenvio, set by
''' setPackingListsSendData; EntradasCaixa.AbrirPackingList clears both. Boxes are found by their
''' Guid caixa or by barcode.
''' </summary>
Public Class dalCaixas
    Inherits dalBase

    Private Const Filtro As String = "COALESCE(@p0::text, '') IN ('', cliente) AND (datasaida IS NOT NULL) = @p1"

    Public Shared Function GetInstance() As dalCaixas
        Return New dalCaixas()
    End Function

    ''' <summary>
    ''' Maps each row into clsCaixa and wraps a non-null posicao in a clsPosicao_Logistica holding
    ''' only that code, so boxes without a position keep Posicao_Logistica as Nothing; the SQL must
    ''' select the posicao column.
    ''' </summary>
    Private Shared Function LerCaixas(ByVal sql As String, ParamArray p() As Object) As List(Of clsCaixa)
        Return Tabela(sql, p).Rows.Cast(Of DataRow).Select(Function(r)
                                                              Dim c = Mapear(Of clsCaixa)(r)
                                                              If Not IsDBNull(r("posicao")) Then c.Posicao_Logistica = New clsPosicao_Logistica With {.Posicao_Logistica = r("posicao")}
                                                              Return c
                                                          End Function).ToList()
    End Function

    Public Sub Inserir(ByVal Lista As List(Of clsCaixa))
        ' All boxes go through the single-box Inserir inside one EmTransacao call.
        EmTransacao(Sub() Lista.ForEach(AddressOf Inserir))
    End Sub

    Public Sub Inserir(ByVal umCaixa As clsCaixa)
        ' Missing keys are filled on the caller's object: an empty Guid gets a new one, and an
        ' empty barcode takes that Guid's text, so each inserted box has a barcode.
        If umCaixa.Caixa = Guid.Empty Then umCaixa.Caixa = Guid.NewGuid()
        If String.IsNullOrEmpty(umCaixa.Barcode) Then umCaixa.Barcode = umCaixa.Caixa.ToString()
        ' Valores supplies the seven values in the column order shared with Alterar.
        Executar("INSERT INTO caixas (caixa, barcode, cliente, localizador, packinglist, pedidocliente, posicao) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", Valores(umCaixa))
        ' ON CONFLICT DO NOTHING creates the list row only when it is absent and leaves an
        ' existing one untouched.
        Executar("INSERT INTO packinglists (packinglist, cliente) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", umCaixa.PackingList, umCaixa.Cliente)
    End Sub

    Public Sub Alterar(ByVal umCaixa As clsCaixa)
        ' COALESCE keeps the stored barcode when the new one is Nothing, while every other column
        ' is overwritten, even with null.
        Executar("UPDATE caixas SET barcode = COALESCE(@p1, barcode), cliente = @p2, localizador = @p3, packinglist = @p4, pedidocliente = @p5, posicao = @p6 WHERE caixa = @p0", Valores(umCaixa))
    End Sub

    Private Shared Function Valores(ByVal c As clsCaixa) As Object()
        ' This order fixes @p0 to @p6 for both Inserir and Alterar: caixa, barcode, cliente,
        ' localizador, packinglist, pedidocliente, posicao. The ?. gives Nothing for a box without
        ' a position.
        Return {c.Caixa, c.Barcode, c.Cliente, c.Localizador, c.PackingList, c.PedidoCliente, c.Posicao_Logistica?.Posicao_Logistica}
    End Function

    Public Sub Eliminar(ByVal Caixa As Guid)
        ' An unknown Guid deletes nothing.
        Executar("DELETE FROM caixas WHERE caixa = @p0", Caixa)
    End Sub

    Public Sub Eliminar(ByVal Lista As List(Of Guid))
        ' The Guids go as one array parameter; an empty list deletes nothing.
        Executar("DELETE FROM caixas WHERE caixa = ANY(@p0)", Lista.ToArray())
    End Sub

    Public Function Ficha(ByVal Caixa As Guid) As clsCaixa
        Return LerCaixas("SELECT * FROM caixas WHERE caixa = @p0", Caixa).FirstOrDefault()
    End Function

    Public Function Lista(ByVal Cliente As String, ByVal Localizacao As String) As List(Of clsCaixa)
        ' A null or empty client or position means no filter on that column, as in Filtro, but
        ' boxes are returned whether or not they have left.
        Return LerCaixas("SELECT * FROM caixas WHERE COALESCE(@p0::text, '') IN ('', cliente) AND COALESCE(@p1::text, '') IN ('', posicao) ORDER BY data, barcode", Cliente, Localizacao)
    End Function

    ''' <summary>The scanned boxes of the client's packing lists, counted by locator as stored.</summary>
    Public Function Lista(ByVal Cliente As String, ByVal PackingLists As List(Of String)) As List(Of PackingListCaixas)
        ' Only boxes with both a localizador and a datapicagem are counted, sorted by packing list
        ' and locator.
        Dim t = Tabela("SELECT packinglist, localizador, count(*) AS ncaixas FROM caixas WHERE cliente = @p0 AND packinglist = ANY(@p1) " &
                       "AND localizador IS NOT NULL AND datapicagem IS NOT NULL GROUP BY packinglist, localizador ORDER BY packinglist, localizador", Cliente, PackingLists.ToArray())
        ' Grouping gives one PackingListCaixas per list that has such boxes; a requested list
        ' without any is absent from the result. Example: rows (PL1, A, 3), (PL1, B, 2) and (PL2,
        ' A, 1) give PL1 with locators A and B, and PL2 with A.
        Return t.Rows.Cast(Of DataRow).GroupBy(Function(r) CStr(r("packinglist"))).Select(Function(g) New PackingListCaixas With {
            .PackingList = g.Key, .Localizadores = g.Select(Function(r) Mapear(Of clsLocalizadorNCaixas)(r)).ToList()}).ToList()
    End Function

    Private Shared Function Distintos(ByVal campo As String, ByVal Cliente As String, ByVal Saidas As Boolean) As List(Of String)
        Return Coluna(Of String)("SELECT DISTINCT " & campo & " FROM caixas WHERE " & Filtro & " AND " & campo & " IS NOT NULL ORDER BY 1", Cliente, Saidas)
    End Function

    Public Function getClienteLocalizadores(ByVal Cliente As String, ByVal Saidas As Boolean) As List(Of String)
        Return Distintos("localizador", Cliente, Saidas)
    End Function

    Public Function getClientePedidos(ByVal Cliente As String, ByVal Saidas As Boolean) As List(Of String)
        Return Distintos("pedidocliente", Cliente, Saidas)
    End Function

    Public Function getClientePackingLists(ByVal Cliente As String, ByVal Saidas As Boolean) As List(Of String)
        Return Distintos("packinglist", Cliente, Saidas)
    End Function

    Public Function getClientePackingListEntradaCaixas(ByVal Cliente As String) As List(Of String)
        ' Reads packinglists, not caixas, so it also returns open lists with no boxes yet, oldest
        ' first; a list leaves this result once FinalizarPackingList stamps it.
        Return Coluna(Of String)("SELECT packinglist FROM packinglists WHERE cliente = @p0 AND datafinalizado IS NULL ORDER BY data", Cliente)
    End Function

    Public Function getClientesLocalizadorCaixas(ByVal Cliente As String, ByVal Localizacao As String, ByVal PedidoCliente As String, ByVal PackingList As String,
                                                 ByVal Saidas As Boolean, ByVal DataInicio As Date?, ByVal DataFim As Date?, ByVal Pesquisa As String) As List(Of clsClienteLocalizadores)
        ' @p0 and @p1 feed Filtro; position, order and packing list are each ignored when null or
        ' empty. The end date gains one day and uses <, so whole days are kept: with DataInicio
        ' and DataFim both at 00:00 of day D, rows run from D 00:00 up to but not including D+1
        ' 00:00. A non-null Pesquisa matches case-insensitively anywhere in locator, order and
        ' barcode joined by spaces, and an empty one matches all.
        Return LerLista(Of clsClienteLocalizadores)("SELECT cliente, localizador, count(*) AS ncaixas FROM caixas WHERE " & Filtro &
            " AND COALESCE(@p2::text, '') IN ('', posicao) AND COALESCE(@p3::text, '') IN ('', pedidocliente) AND COALESCE(@p4::text, '') IN ('', packinglist)" &
            " AND (@p5::timestamp IS NULL OR data >= @p5) AND (@p6::timestamp IS NULL OR data < @p6 + interval '1 day')" &
            " AND (@p7::text IS NULL OR concat_ws(' ', localizador, pedidocliente, barcode) ILIKE '%' || @p7 || '%') GROUP BY cliente, localizador ORDER BY 1, 2",
            Cliente, Saidas, Localizacao, PedidoCliente, PackingList, DataInicio, DataFim, Pesquisa)
    End Function

    Public Function getPackingListaEntradaCaixas(ByVal PackingList As String) As DataTable
        ' The LEFT JOIN keeps boxes whose client has no utilizadores row, with nome null.
        Return Tabela("SELECT c.packinglist, c.cliente, u.nome, c.barcode, c.localizador, c.pedidocliente, c.posicao FROM caixas c " &
                      "LEFT JOIN utilizadores u ON u.username = c.cliente WHERE c.packinglist = @p0 ORDER BY c.data, c.barcode", PackingList)
    End Function

    Public Function getEntradaStockReportDados(ByVal PackingList As String) As DataTable
        ' One row per client, locator and order within the list: count(*) counts every box and
        ' count(c.datapicagem) only the scanned ones, so 5 boxes with 3 scanned give caixas 5 and
        ' picadas 3. GROUP BY and ORDER BY use column positions.
        Return Tabela("SELECT c.packinglist, c.cliente, u.nome, c.localizador, c.pedidocliente, count(*) AS caixas, count(c.datapicagem) AS picadas FROM caixas c " &
                      "LEFT JOIN utilizadores u ON u.username = c.cliente WHERE c.packinglist = @p0 GROUP BY 1, 2, 3, 4, 5 ORDER BY 4, 5", PackingList)
    End Function

    Public Sub RegistarPosicaoLogistica(ByVal Barcode As String, ByVal PosicaoLogistica As String)
        ' Moves every box with that barcode; an unknown barcode changes nothing.
        Executar("UPDATE caixas SET posicao = @p1 WHERE barcode = @p0", Barcode, PosicaoLogistica)
    End Sub

    Public Sub PicarCaixa(ByVal Barcode As String)
        ' now() stamps the scan time, and scanning again overwrites it.
        Executar("UPDATE caixas SET datapicagem = now() WHERE barcode = @p0", Barcode)
    End Sub

    ''' <summary>A box read into an open packing list: announced boxes are marked read, others are added.</summary>
    Public Sub InserirCaixaBarcode(ByVal PackingList As String, ByVal PosicaoLogistica As String, ByVal Barcode As String)
        ' INSERT ... SELECT takes the client from the packinglists row, so an unknown PackingList
        ' inserts nothing and raises no error. ON CONFLICT (barcode) needs barcode to be unique; a
        ' box that already exists, even in another list, is moved to this list and position and
        ' stamped, and keeps its other columns.
        Executar("INSERT INTO caixas (barcode, cliente, packinglist, posicao, datapicagem) SELECT @p2, cliente, packinglist, @p1, now() FROM packinglists WHERE packinglist = @p0 " &
                 "ON CONFLICT (barcode) DO UPDATE SET packinglist = EXCLUDED.packinglist, posicao = EXCLUDED.posicao, datapicagem = now()", PackingList, PosicaoLogistica, Barcode)
    End Sub

    Public Function PedidoClienteCaixas(ByVal Cliente As String, ByVal PedidoCliente As String) As List(Of clsLocalizadorNCaixas)
        ' For each locator of one client order, count(*) gives all boxes and count(datapicagem)
        ' only those scanned.
        Return LerLista(Of clsLocalizadorNCaixas)("SELECT localizador, count(*) AS ncaixas, count(datapicagem) AS picadas FROM caixas " &
                                                  "WHERE cliente = @p0 AND pedidocliente = @p1 GROUP BY localizador ORDER BY 1", Cliente, PedidoCliente)
    End Function

    Public Sub FinalizarPackingList(ByVal PackingList As String, ByVal Barcode As String)
        ' Also stores a barcode for the whole list; from now on the list leaves
        ' getClientePackingListEntradaCaixas and appears in getPackingListNotSend until it is
        ' sent.
        Executar("UPDATE packinglists SET datafinalizado = now(), barcode = @p1 WHERE packinglist = @p0", PackingList, Barcode)
    End Sub

    Public Function getPackingListNotSend(ByVal Cliente As String) As List(Of PackingListBarcodes)
        ' Finalised but unsent lists of the client. The scan test is in the join condition, not in
        ' WHERE, so a list with no scanned boxes still gives one row with a null barcode.
        Dim t = Tabela("SELECT p.packinglist, c.barcode FROM packinglists p LEFT JOIN caixas c ON c.packinglist = p.packinglist AND c.datapicagem IS NOT NULL " &
                       "WHERE p.cliente = @p0 AND p.datafinalizado IS NOT NULL AND p.dataenvio IS NULL ORDER BY p.data, c.barcode", Cliente)
        ' Null barcodes are dropped inside each group, so such a list comes back with an empty
        ' Barcodes list rather than vanishing; GroupBy keeps the order of first appearance.
        ' Example: PL1 with two scanned boxes and PL2 with none give PL1 with 2 barcodes and PL2
        ' with 0.
        Return t.Rows.Cast(Of DataRow).GroupBy(Function(r) CStr(r("packinglist"))).Select(Function(g) New PackingListBarcodes With {
            .PackingList = g.Key, .Barcodes = g.Where(Function(r) Not IsDBNull(r("barcode"))).Select(Function(r) CStr(r("barcode"))).ToList()}).ToList()
    End Function

    Public Sub setPackingListsSendData(ByVal Cliente As String, ByVal PackingLists As List(Of String))
        ' The cliente condition leaves alone any list in the array that belongs to another client.
        Executar("UPDATE packinglists SET dataenvio = now() WHERE cliente = @p0 AND packinglist = ANY(@p1)", Cliente, PackingLists.ToArray())
    End Sub

    Public Sub saveBarcodePedidoCliente(ByVal Cliente As String, ByVal BarCodesPedidosCliente As List(Of BarCodePedidoCliente))
        ' One UPDATE per pair in a single EmTransacao call; the cliente condition limits each to
        ' that client's boxes, and an unknown barcode updates nothing.
        EmTransacao(Sub() BarCodesPedidosCliente.ForEach(Sub(b) Executar("UPDATE caixas SET pedidocliente = @p2 WHERE cliente = @p0 AND barcode = @p1", Cliente, b.Barcode, b.PedidoCliente)))
    End Sub

    Public Function LocalizadorPosicoes(ByVal Cliente As String, ByVal Localizador As String) As List(Of clsPosicao_Logistica)
        ' Positions that still hold at least one box of this client and locator that has not left;
        ' IN drops duplicates, so each position appears once.
        Return LerLista(Of clsPosicao_Logistica)("SELECT * FROM posicoes_logisticas WHERE posicao_logistica IN " &
            "(SELECT posicao FROM caixas WHERE cliente = @p0 AND localizador = @p1 AND datasaida IS NULL) ORDER BY 1", Cliente, Localizador)
    End Function

    Public Function CaixaLocalizadorPosicoes(ByVal Barcode As String) As List(Of clsPosicao_Logistica)
        ' Self-join: b is the box with the scanned barcode and c is every box with the same client
        ' and locator, b included; the positions of those still in stock are returned.
        Return LerLista(Of clsPosicao_Logistica)("SELECT * FROM posicoes_logisticas WHERE posicao_logistica IN (SELECT c.posicao FROM caixas c " &
            "JOIN caixas b ON b.cliente = c.cliente AND b.localizador = c.localizador WHERE b.barcode = @p0 AND c.datasaida IS NULL) ORDER BY 1", Barcode)
    End Function

    ''' <summary>Stores the announced boxes of a packing list; each box that cannot be stored comes back as an error.</summary>
    Public Function InserirEntradaCaixas(ByVal Entrada As EntradaCaixas) As List(Of EntradaCaixaErro)
        ' Errors are collected instead of thrown, so one bad line does not stop the rest.
        Dim erros As New List(Of EntradaCaixaErro)
        EmTransacao(Sub()
                        ' The list row is created first, if absent, so the boxes below can refer
                        ' to it.
                        Executar("INSERT INTO packinglists (packinglist, cliente) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", Entrada.PackingList, Entrada.Cliente)
                        For i = 0 To Entrada.Caixas.Count - 1
                            Dim c = Entrada.Caixas(i)
                            Dim erro As String = Nothing
                            ' The checks run in this order and the first failure is the one
                            ' reported: missing barcode, existing barcode, missing locator, then
                            ' unknown position, which is checked only when a position is given.
                            If String.IsNullOrEmpty(c.Barcode) Then
                                erro = "Falta o código de barras."
                            ElseIf Valor("SELECT 1 FROM caixas WHERE barcode = @p0", c.Barcode) IsNot Nothing Then
                                erro = "O código de barras já existe."
                            ElseIf String.IsNullOrEmpty(c.Localizador) Then
                                erro = "Falta o localizador."
                            ElseIf Not String.IsNullOrEmpty(c.Posicao) AndAlso Valor("SELECT 1 FROM posicoes_logisticas WHERE posicao_logistica = @p0", c.Posicao) Is Nothing Then
                                erro = "A posição logística não existe."
                            End If
                            If erro Is Nothing Then
                                ' NULLIF turns an empty position into NULL, in line with the check
                                ' above, which lets an empty position through.
                                Executar("INSERT INTO caixas (barcode, cliente, packinglist, localizador, pedidocliente, posicao) VALUES (@p0, @p1, @p2, @p3, @p4, NULLIF(@p5::text, ''))",
                                         c.Barcode, Entrada.Cliente, Entrada.PackingList, c.Localizador, c.PedidoCliente, c.Posicao)
                            Else
                                erros.Add(New EntradaCaixaErro With {.Linha = i + 1, .Barcode = c.Barcode, .Erro = erro})
                            End If
                        Next
                    End Sub)
        Return erros
    End Function

    Public Function CriarPackingListCaixas(ByVal Cliente As String) As String
        ' The name is 'PL' followed by the next packinglists_seq value, so a sequence value of
        ' 1042 gives PL1042; RETURNING hands that name back through Valor.
        Return CStr(Valor("INSERT INTO packinglists (packinglist, cliente) VALUES ('PL' || nextval('packinglists_seq'), @p0) RETURNING packinglist", Cliente))
    End Function
End Class
End Namespace
