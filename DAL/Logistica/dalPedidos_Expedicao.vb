Imports Classes.Logistica

Namespace Logistica
Public Class dalPedidos_Expedicao
    Inherits dalBase

    ''' <summary>
    ''' Each request is joined to the user whose username equals codcliente; the LEFT JOIN keeps
    ''' requests without such a user, with nomecliente NULL. Callers append their WHERE or ORDER BY
    ''' directly after the trailing space.
    ''' </summary>
    Private Const Sql As String = "SELECT p.*, u.nome AS nomecliente FROM pedidos_expedicao p LEFT JOIN utilizadores u ON u.username = p.codcliente "

    Public Shared Function GetInstance() As dalPedidos_Expedicao
        Return New dalPedidos_Expedicao()
    End Function

    Private Shared Function Ler(ByVal filtro As String, ParamArray p() As Object) As List(Of clsPedido_Expedicao)
        Return Tabela(Sql & filtro, p).Rows.Cast(Of DataRow).Select(Function(r)
            Dim pe = Mapear(Of clsPedido_Expedicao)(r)
            pe.Cliente = New clsUtilizadores With {.Username = r("codcliente"), .Nome = If(IsDBNull(r("nomecliente")), Nothing, r("nomecliente"))}
            If Not IsDBNull(r("moradaid")) Then pe.Morada = DAL.dalMoradas.GetInstance().Ficha(r("moradaid"))
            pe.LocalizadorNCaixas = LerLista(Of clsLocalizadorNCaixas)("SELECT l.localizador, l.ncaixas, (SELECT count(*) FROM caixas c WHERE c.pedido_expedicao = l.pedido_expedicao " &
                "AND c.localizador = l.localizador) AS picadas FROM pedidos_expedicao_linhas l WHERE l.pedido_expedicao = @p0 ORDER BY l.localizador", pe.Pedido_Expedicao)
            Return pe
        End Function).ToList()
    End Function

    ''' <summary>
    ''' The current state lives on the request row and the history in pedidos_expedicao_estados;
    ''' both are written here so that they stay in step, and the history rows are what
    ''' getEstadosNotSend later reads. Operador may be Nothing, as Inserir and RegistarCaixa pass.
    ''' </summary>
    Private Shared Sub GravarEstado(ByVal Pedido As Guid, ByVal Estado As enumPedidoExpedicaoEstado, ByVal Operador As String)
        Executar("UPDATE pedidos_expedicao SET estado = @p1 WHERE pedido_expedicao = @p0", Pedido, Estado)
        Executar("INSERT INTO pedidos_expedicao_estados (pedido_expedicao, estado, operador) VALUES (@p0, @p1, @p2)", Pedido, Estado, Operador)
    End Sub

    ''' <summary>
    ''' Lines are replaced, not merged: every existing line is deleted and the list is inserted
    ''' again, so an empty list leaves the request with no lines.
    ''' </summary>
    Private Shared Sub GravarLinhas(ByVal umPedido As clsPedido_Expedicao)
        Executar("DELETE FROM pedidos_expedicao_linhas WHERE pedido_expedicao = @p0", umPedido.Pedido_Expedicao)
        For Each l In umPedido.LocalizadorNCaixas
            Executar("INSERT INTO pedidos_expedicao_linhas (pedido_expedicao, localizador, ncaixas) VALUES (@p0, @p1, @p2)", umPedido.Pedido_Expedicao, l.Localizador, l.NCaixas)
        Next
    End Sub

    ''' <summary>
    ''' The order is required: the request row must exist and return its generated id before the
    ''' lines and the first state can reference it.
    ''' </summary>
    Public Sub Inserir(ByVal umPedido_Expedicao As clsPedido_Expedicao)
        Dim p = umPedido_Expedicao
        EmTransacao(Sub()
                        ' The address is saved first and its returned key goes into moradiaid's
                        ' slot @p3. Numero 0 is sent as NULL so COALESCE draws the next sequence
                        ' value; any other number is stored as given, e.g. 0 becomes the next
                        ' value while 1200 stays 1200.
                        Dim r = Tabela("INSERT INTO pedidos_expedicao (codcliente, referencia, observacoes, moradaid, numero) VALUES (@p0, @p1, @p2, @p3, " &
                                       "COALESCE(@p4::bigint, nextval('pedidos_expedicao_numero_seq'))) RETURNING *", p.Cliente.Username, p.Referencia, p.Observacoes,
                                       DAL.dalMoradas.GetInstance().Gravar(p.Morada), If(p.Numero = 0, Nothing, CObj(p.Numero))).Rows(0)
                        ' RETURNING * hands back the values the database filled in, and they are
                        ' copied onto the object so the caller sees the real id, number and date.
                        p.Pedido_Expedicao = r("pedido_expedicao")
                        p.Numero = r("numero")
                        p.Data = r("data")
                        GravarLinhas(p)
                        ' Every new request starts as Pendente with no operator, and the in-memory
                        ' Estado is set afterwards to match what was stored.
                        GravarEstado(p.Pedido_Expedicao, enumPedidoExpedicaoEstado.Pendente, Nothing)
                        p.Estado = enumPedidoExpedicaoEstado.Pendente
                    End Sub)
    End Sub

    Public Sub Inserir(ByVal PedidosExpedicao As List(Of clsPedido_Expedicao))
        ' Each request goes through the single-request Inserir, whose own EmTransacao call runs
        ' nested inside this one.
        EmTransacao(Sub() PedidosExpedicao.ForEach(AddressOf Inserir))
    End Sub

    ''' <summary>
    ''' Number, date and state are not touched here; the address is saved again through dalMoradas
    ''' and the lines are replaced wholesale.
    ''' </summary>
    Public Sub Alterar(ByVal umPedido_Expedicao As clsPedido_Expedicao)
        Dim p = umPedido_Expedicao
        EmTransacao(Sub()
                        Executar("UPDATE pedidos_expedicao SET codcliente = @p1, referencia = @p2, observacoes = @p3, moradaid = @p4 WHERE pedido_expedicao = @p0",
                                 p.Pedido_Expedicao, p.Cliente.Username, p.Referencia, p.Observacoes, DAL.dalMoradas.GetInstance().Gravar(p.Morada))
                        GravarLinhas(p)
                    End Sub)
    End Sub

    Public Sub Eliminar(ByVal Pedido_Expedicao As Guid)
        ' Only the pedidos_expedicao row is deleted by this statement; no other table is written
        ' here.
        Executar("DELETE FROM pedidos_expedicao WHERE pedido_expedicao = @p0", Pedido_Expedicao)
    End Sub

    Public Function Lista() As List(Of clsPedido_Expedicao)
        Return Ler("ORDER BY p.numero DESC")
    End Function

    Public Function Lista(ByVal Estado As enumPedidoExpedicaoEstado, ByVal Dia As Date, ByVal Cliente As String) As List(Of clsPedido_Expedicao)
        ' Passing Dia as both bounds limits the search to that single calendar day.
        Return Lista(Estado, Dia, Dia, Cliente)
    End Function

    Public Function Lista(ByVal Estado As enumPedidoExpedicaoEstado, ByVal DataInicio As Date, ByVal DataFim As Date, ByVal Cliente As String) As List(Of clsPedido_Expedicao)
        ' Both sides are cast to date, so the range is inclusive and ignores the time of day. A
        ' Cliente of Nothing or "" becomes '' and matches the IN list, removing the client filter;
        ' any other value must equal codcliente.
        Return Ler("WHERE p.estado = @p0 AND p.data::date BETWEEN @p1::date AND @p2::date AND COALESCE(@p3::text, '') IN ('', p.codcliente) ORDER BY p.numero",
                   Estado, DataInicio, DataFim, Cliente)
    End Function

    Public Function Ficha(ByVal Pedido_Expedicao As Guid) As clsPedido_Expedicao
        ' Nothing comes back when no request has this id.
        Return Ler("WHERE p.pedido_expedicao = @p0", Pedido_Expedicao).FirstOrDefault()
    End Function

    Public Function Ficha(ByVal Numero As Long) As clsPedido_Expedicao
        ' Nothing when no request has this number; if several did, the query fixes no order for
        ' the one taken.
        Return Ler("WHERE p.numero = @p0", Numero).FirstOrDefault()
    End Function

    ''' <summary>The request with its client and address, its lines and the boxes registered on it.</summary>
    Public Function Report(ByVal Pedido_Expedicao As Guid) As DataSet
        ' The tables are added in a fixed order, header then lines then boxes, so they sit at
        ' indexes 0, 1 and 2; the header table is empty when the id matches no request.
        Dim ds As New DataSet()
        ds.Tables.Add(Tabela("SELECT p.numero, p.referencia, p.data, p.observacoes, p.codcliente, u.nome AS nomecliente, m.nome, m.morada1, m.morada2, m.codigopostal, m.cidade, m.pais " &
                             "FROM pedidos_expedicao p LEFT JOIN utilizadores u ON u.username = p.codcliente LEFT JOIN moradas m ON m.morada = p.moradaid WHERE p.pedido_expedicao = @p0", Pedido_Expedicao))
        ds.Tables.Add(Tabela("SELECT localizador, ncaixas FROM pedidos_expedicao_linhas WHERE pedido_expedicao = @p0 ORDER BY localizador", Pedido_Expedicao))
        ds.Tables.Add(Tabela("SELECT barcode, localizador, posicao, carta_porte FROM caixas WHERE pedido_expedicao = @p0 ORDER BY localizador, barcode", Pedido_Expedicao))
        Return ds
    End Function

    ''' <summary>Puts a box of the request's client on the request and waybill; Nothing when there is no such box free.</summary>
    Public Function RegistarCaixa(ByVal PedidoExpedicao As Guid, ByVal Barcode As String, ByVal Carta_Porte As String) As clsCaixa
        Dim caixa As Object = Nothing
        EmTransacao(Sub()
                        ' The UPDATE matches only a box with this barcode belonging to the
                        ' request's client that is either free or already on this request, so
                        ' scanning the same box twice just rewrites its waybill and datasaida. No
                        ' matching row leaves caixa as Nothing.
                        caixa = Valor("UPDATE caixas SET pedido_expedicao = @p0, carta_porte = @p2, datasaida = now() WHERE barcode = @p1 " &
                                      "AND cliente = (SELECT codcliente FROM pedidos_expedicao WHERE pedido_expedicao = @p0) AND COALESCE(pedido_expedicao, @p0) = @p0 RETURNING caixa",
                                      PedidoExpedicao, Barcode, Carta_Porte)
                        ' Only the first box moves a Pendente request to EmPreparacao; later
                        ' boxes, or requests in other states, leave the state alone.
                        If caixa IsNot Nothing AndAlso CInt(Valor("SELECT estado FROM pedidos_expedicao WHERE pedido_expedicao = @p0", PedidoExpedicao)) = enumPedidoExpedicaoEstado.Pendente Then
                            GravarEstado(PedidoExpedicao, enumPedidoExpedicaoEstado.EmPreparacao, Nothing)
                        End If
                    End Sub)
        ' The box is read back through dalCaixas after the EmTransacao call, using the caixa key
        ' the UPDATE returned.
        Return If(caixa Is Nothing, Nothing, dalCaixas.GetInstance().Ficha(caixa))
    End Function

    Public Function NumeroPedidosSemExpedicao() As Integer
        ' Counts every request not yet Finalizado, Pendente and EmPreparacao alike.
        Return CInt(Valor("SELECT count(*) FROM pedidos_expedicao WHERE estado <> @p0", enumPedidoExpedicaoEstado.Finalizado))
    End Function

    Public Function getPedidosExpedicaoNotSend(ByVal Cliente As String) As List(Of PedidosExpedicaoCartaPorteCaixas)
        ' The LEFT JOIN yields one row per box, or one row with NULL box columns for a finalized
        ' request with no boxes.
        Dim t = Tabela("SELECT p.pedido_expedicao, p.numero, p.referencia, c.carta_porte, c.barcode FROM pedidos_expedicao p LEFT JOIN caixas c ON c.pedido_expedicao = p.pedido_expedicao " &
                       "WHERE p.codcliente = @p0 AND p.estado = @p1 AND p.dataenvio IS NULL ORDER BY p.numero, c.carta_porte, c.barcode", Cliente, enumPedidoExpedicaoEstado.Finalizado)
        ' Rows are grouped by request and waybill text, a NULL waybill turning into "". Example:
        ' boxes A and B on waybill W1 and C on W2 give two items with Caixas [A, B] and [C]; a
        ' request without boxes gives one item with empty Caixas.
        Return t.Rows.Cast(Of DataRow).GroupBy(Function(r) Tuple.Create(r("pedido_expedicao"), r("carta_porte").ToString())).Select(Function(g)
            Dim x = Mapear(Of PedidosExpedicaoCartaPorteCaixas)(g.First())
            x.Caixas = g.Where(Function(r) Not IsDBNull(r("barcode"))).Select(Function(r) CStr(r("barcode"))).ToList()
            Return x
        End Function).ToList()
    End Function

    Public Sub setPedidosExpedicaoSendData(ByVal Cliente As String, ByVal PedidosExpedicao As List(Of Guid))
        ' The client condition limits the stamp to that client's requests; once dataenvio is set,
        ' getPedidosExpedicaoNotSend stops returning them.
        Executar("UPDATE pedidos_expedicao SET dataenvio = now() WHERE codcliente = @p0 AND pedido_expedicao = ANY(@p1)", Cliente, PedidosExpedicao.ToArray())
    End Sub

    Public Function getEstadosNotSend(ByVal Cliente As String) As List(Of PedidoExpedicaoEstado)
        ' History rows come in id order, which is the order GravarEstado inserted them.
        Return LerLista(Of PedidoExpedicaoEstado)("SELECT e.id, e.pedido_expedicao, p.numero, p.referencia, e.estado, e.data, e.operador FROM pedidos_expedicao_estados e " &
                                                  "JOIN pedidos_expedicao p USING (pedido_expedicao) WHERE p.codcliente = @p0 AND e.dataenvio IS NULL ORDER BY e.id", Cliente)
    End Function

    Public Sub setEstadosSendData(ByVal Estados As List(Of PedidoExpedicaoEstado))
        ' Marks exactly the history rows passed, by id, so setEstadosSendData after
        ' getEstadosNotSend prevents them from being returned again.
        Executar("UPDATE pedidos_expedicao_estados SET dataenvio = now() WHERE id = ANY(@p0)", Estados.Select(Function(e) e.Id).ToArray())
    End Sub

    Public Function Historico(ByVal Cliente As String, ByVal Inicio As Date, ByVal Fim As Date, ByVal Empresa As String, ByVal Servicos As List(Of String)) As List(Of PedidoExpedicaoHistorico)
        ' One row per request, waybill, company and service, with count(c.caixa) giving 0 for
        ' requests without boxes. Empresa Nothing or "" and Servicos Nothing or empty each switch
        ' their filter off; when a filter is set, rows without a waybill carry NULL company and
        ' service and drop out.
        Return LerLista(Of PedidoExpedicaoHistorico)("SELECT p.pedido_expedicao, p.numero, p.referencia, p.data, p.estado, c.carta_porte, cp.empresa_externa AS empresa, cp.servico, count(c.caixa) AS ncaixas " &
            "FROM pedidos_expedicao p LEFT JOIN caixas c ON c.pedido_expedicao = p.pedido_expedicao LEFT JOIN cartas_porte cp ON cp.cartaporte = c.carta_porte " &
            "WHERE p.codcliente = @p0 AND p.data::date BETWEEN @p1::date AND @p2::date AND COALESCE(@p3::text, '') IN ('', cp.empresa_externa) " &
            "AND (COALESCE(cardinality(@p4::text[]), 0) = 0 OR cp.servico = ANY(@p4)) GROUP BY 1, 2, 3, 4, 5, 6, 7, 8 ORDER BY 2, 6", Cliente, Inicio, Fim, Empresa, Servicos?.ToArray())
    End Function

    Public Function getPedidoExpedicaoReferencia(ByVal Cliente As String, ByVal Referencia As String) As Long
        ' The newest request by date wins when a reference repeats; 0 means none was found.
        Return CLng(If(Valor("SELECT numero FROM pedidos_expedicao WHERE codcliente = @p0 AND referencia = @p1 ORDER BY data DESC LIMIT 1", Cliente, Referencia), 0L))
    End Function

    Public Function NextCode() As Long
        ' Draws from the same sequence Inserir falls back on, so a number taken here and later
        ' passed as Numero is never handed out again by the sequence.
        Return CLng(Valor("SELECT nextval('pedidos_expedicao_numero_seq')"))
    End Function

    Public Sub Finalizar(ByVal PedidoExpedicao As Guid, ByVal Operador As String)
        ' The Finalizado state is recorded with the operator, whatever state the request was in
        ' before.
        EmTransacao(Sub() GravarEstado(PedidoExpedicao, enumPedidoExpedicaoEstado.Finalizado, Operador))
    End Sub

    ''' <summary>A request sent by a client's system: stored when its client and lines hold, otherwise the reason comes back.</summary>
    Public Function InserirPedidoExpedicaoAutomatico(ByVal umPedido As PedidoExpedicaoAutomatico) As PedidoExpedicaoAutomaticoReturn
        ' The client must exist as a user before anything is written.
        If Valor("SELECT 1 FROM utilizadores WHERE username = @p0", umPedido.Cliente) Is Nothing Then
            Return New PedidoExpedicaoAutomaticoReturn With {.Erro = "O cliente não foi encontrado"}
        End If
        ' At least one line is required and each line needs a locator; NCaixas is not checked
        ' here.
        If umPedido.LocalizadorNCaixas Is Nothing OrElse umPedido.LocalizadorNCaixas.Count = 0 OrElse umPedido.LocalizadorNCaixas.Any(Function(l) String.IsNullOrEmpty(l.Localizador)) Then
            Return New PedidoExpedicaoAutomaticoReturn With {.Erro = "Tem de especificar pelo menos 1 caixa"}
        End If
        ' Numero stays 0 here, so Inserir draws it from the sequence.
        Dim p As New clsPedido_Expedicao With {.Cliente = New clsUtilizadores With {.Username = umPedido.Cliente}, .Referencia = umPedido.Referencia,
            .Observacoes = umPedido.Observacoes, .Morada = umPedido.Morada, .LocalizadorNCaixas = umPedido.LocalizadorNCaixas}
        Inserir(p)
        ' Id and number are those Inserir wrote back onto p.
        Return New PedidoExpedicaoAutomaticoReturn With {.Pedido_Expedicao = p.Pedido_Expedicao, .Numero = p.Numero}
    End Function
End Class
End Namespace
