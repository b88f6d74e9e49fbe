''' <summary>
''' Keeps export requests, each a pedidos_exportacao row whose waybills are listed in
''' pedidos_exportacao_cartas. Criar writes the header and then one link row per waybill; single
''' insert, one-per-waybill insert, automatic export and splitting all build requests through it.
''' Carregar reads headers and then each request's waybills with a separate query. A request waits
''' for export while dataenvio is null, erro sorts it into the failed queue, and RegistarEnvio sets
''' dataenvio and clears erro together.
''' </summary>
Public Class PedidosExportacao
    Inherits dalBase

    Public Shared Function GetInstance() As PedidosExportacao
        Return New PedidosExportacao()
    End Function

    Private Shared Function Carregar(ByVal sql As String, ParamArray p() As Object) As List(Of PedidoExportacao)
        Dim res = LerLista(Of PedidoExportacao)(sql, p)
        ' One extra query per request, so loading N requests runs N + 1 queries; the waybills come
        ' back sorted, which fixes which one Separar keeps.
        res.ForEach(Sub(e) e.CartasPorte = Coluna(Of String)("SELECT cartaporte FROM pedidos_exportacao_cartas WHERE pedido = @p0 ORDER BY cartaporte", e.Pedido))
        Return res
    End Function

    Private Shared Function Criar(ByVal umPedido As PedidoExportacao, ByVal CartasPorte As IEnumerable(Of String)) As Long
        ' Only modelo, empresa and operador are copied from umPedido; the waybills come from the
        ' separate argument, so one header can be reused with different waybill sets.
        Dim id = CLng(Valor("INSERT INTO pedidos_exportacao (modelo, empresa, operador) VALUES (@p0, @p1, @p2) RETURNING pedido", umPedido.Modelo, umPedido.Empresa, umPedido.Operador))
        For Each cp In CartasPorte
            Executar("INSERT INTO pedidos_exportacao_cartas (pedido, cartaporte) VALUES (@p0, @p1)", id, cp)
        Next
        Return id
    End Function

    Public Sub Inserir(ByVal umPedido As PedidoExportacao)
        EmTransacao(Sub() umPedido.Pedido = Criar(umPedido, umPedido.CartasPorte))
    End Sub

    ''' <summary>One request a waybill.</summary>
    Public Sub InserirPedidos(ByVal umPedido As PedidoExportacao)
        ' Example: three waybills give three new requests with identical header fields;
        ' umPedido.Pedido is left unset because no single id applies.
        EmTransacao(Sub() umPedido.CartasPorte.ForEach(Sub(cp) Criar(umPedido, {cp})))
    End Sub

    Public Sub RegistarEnvio(ByVal Pedido As Long)
        Executar("UPDATE pedidos_exportacao SET dataenvio = now(), erro = NULL WHERE pedido = @p0", Pedido)
    End Sub

    Public Function getPedidosExportacaoHistorico(ByVal dia As Date) As List(Of PedidoExportacao)
        Return Carregar("SELECT * FROM pedidos_exportacao WHERE data::date = @p0::date ORDER BY pedido", dia)
    End Function

    Public Function getPedidosExportacaoPorExportar(ByVal emErro As Boolean) As List(Of PedidoExportacao)
        ' emErro True selects unsent requests with erro set, False those without, so the two
        ' queues never overlap.
        Return Carregar("SELECT * FROM pedidos_exportacao WHERE dataenvio IS NULL AND (erro IS NOT NULL) = @p0 ORDER BY pedido", emErro)
    End Function

    Public Sub registarPedidosExportacaoErros(ByVal umPedido As PedidoExportacao)
        Executar("UPDATE pedidos_exportacao SET erro = @p1 WHERE pedido = @p0", umPedido.Pedido, umPedido.Erro)
    End Sub

    ''' <summary>A request for the company's waybills that no request holds yet (none when there are none).</summary>
    Public Sub ExportacaoAutomatica(ByVal Empresa As String)
        EmTransacao(Sub()
                        ' The company match ignores case, and IS DISTINCT FROM keeps waybills
                        ' whose estado is NULL while dropping 'Anulada'; a waybill already linked
                        ' to any request is skipped, so repeated runs never export it twice.
                        Dim cartas = Coluna(Of String)("SELECT cartaporte FROM cartas_porte c WHERE upper(empresa_externa) = upper(@p0) AND cartaporte IS NOT NULL AND estado IS DISTINCT FROM 'Anulada' " &
                                                      "AND NOT EXISTS (SELECT 1 FROM pedidos_exportacao_cartas e WHERE e.cartaporte = c.cartaporte) ORDER BY cartaporte", Empresa)
                        ' No header is written when the list is empty.
                        If cartas.Count > 0 Then Criar(New PedidoExportacao With {.Empresa = Empresa, .Operador = "Automático"}, cartas)
                    End Sub)
    End Sub

    ''' <summary>Every waybill of the request but the first moves to a request of its own.</summary>
    Public Sub Separar(ByVal Pedido As Long)
        EmTransacao(Sub()
                        Dim umPedido = Carregar("SELECT * FROM pedidos_exportacao WHERE pedido = @p0", Pedido).FirstOrDefault()
                        If umPedido Is Nothing Then Return
                        For Each cp In umPedido.CartasPorte.Skip(1)
                            ' For each remaining waybill Criar makes a fresh header copied from
                            ' the original, then the link row is moved to it. Example: waybills A,
                            ' B, C leave A on the original and move B and C to two new requests.
                            Executar("UPDATE pedidos_exportacao_cartas SET pedido = @p1 WHERE pedido = @p0 AND cartaporte = @p2", Pedido, Criar(umPedido, {}), cp)
                        Next
                    End Sub)
    End Sub

End Class
