''' <summary>
''' Stores waybill requests with their sender and recipient addresses, and lists those still
''' waiting. A request counts as pending while no cartas_porte row carries its cartaporte, and
''' pending requests split into clean or failed by whether erro is set. Inserir writes the request
''' row first, then saves both addresses through MoradasOperacoes and links their keys; Carregar
''' reverses this by reading each address back by key. RegistarErros fills erro, which moves a
''' request from ListaPendentes to ListaPendentesEmErro.
''' </summary>
Public Class PedidosCartaPorte
    Inherits dalBase

    Public Shared Function GetInstance() As PedidosCartaPorte
        Return New PedidosCartaPorte()
    End Function

    ''' <summary>
    ''' The text ends in "erro IS " so that callers append NULL or NOT NULL to choose the clean or
    ''' the failed queue.
    ''' </summary>
    Private Const Pendentes As String = "SELECT * FROM pedidos_carta_porte p WHERE NOT EXISTS (SELECT 1 FROM cartas_porte c WHERE c.cartaporte = p.cartaporte) AND erro IS "

    Private Shared Function Carregar(ByVal sql As String) As List(Of PedidoCartaPorte)
        Return Tabela(sql).Rows.Cast(Of DataRow).Select(Function(r)
                                                            Dim umPedido = Mapear(Of PedidoCartaPorte)(r)
                                                            umPedido.MoradaRemetente = MoradasOperacoes.Ler(r("morada_remetente"))
                                                            umPedido.MoradaDestinatario = MoradasOperacoes.Ler(r("morada_destinatario"))
                                                            Return umPedido
                                                        End Function).ToList()
    End Function

    Public Sub Inserir(ByVal Pedido As PedidoCartaPorte)
        EmTransacao(Sub()
                        ' The key is taken from the row InserirEntidade returns, because the
                        ' address update that follows must target this row.
                        Pedido.Pedido = CLng(InserirEntidade("pedidos_carta_porte", Pedido)("pedido"))
                        Executar("UPDATE pedidos_carta_porte SET morada_remetente = @p1, morada_destinatario = @p2 WHERE pedido = @p0",
                                 Pedido.Pedido, MoradasOperacoes.Gravar(Pedido.MoradaRemetente), MoradasOperacoes.Gravar(Pedido.MoradaDestinatario))
                    End Sub)
    End Sub

    Public Sub Inserir(ByVal Lista As List(Of PedidoCartaPorte))
        EmTransacao(Sub() Lista.ForEach(AddressOf Inserir))
    End Sub

    Public Function ListaPendentes() As List(Of PedidoCartaPorte)
        Return Carregar(Pendentes & "NULL ORDER BY pedido")
    End Function

    Public Function ListaPendentesEmErro() As List(Of PedidoCartaPorte)
        Return Carregar(Pendentes & "NOT NULL ORDER BY pedido")
    End Function

    Public Sub RegistarErros(ByVal Erros As List(Of PedidoCartaPorte))
        ' Each request's erro is written from its own Erro property, one UPDATE per request, all
        ' inside one EmTransacao call.
        EmTransacao(Sub() Erros.ForEach(Sub(p) Executar("UPDATE pedidos_carta_porte SET erro = @p1 WHERE pedido = @p0", p.Pedido, p.Erro)))
    End Sub

End Class
