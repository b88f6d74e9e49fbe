Partial Public Class dalUtilizadores

    ''' <summary>
    ''' Unpacks the request's client, destination country, package type, weight, three dimensions
    ''' and volume count for dalServicos.Cotar, and also passes the whole request along.
    ''' </summary>
    Public Function PedirCotacao(umPedido As PedidoCotacao) As List(Of CotacaoValor)
        Return dalServicos.Cotar(umPedido.Cliente, umPedido.PaisDestino, umPedido.TipoPacote, umPedido.Peso, umPedido.Comprimento, umPedido.Largura, umPedido.Altura, umPedido.Volumes, umPedido)
    End Function

    ''' <summary>
    ''' Returns one client's price tables, each row carrying the service description joined from
    ''' servicos, ordered by service.
    ''' </summary>
    Public Function getTabelas(Codigo As String) As List(Of ClienteServicoPrecos)
        Return LerLista(Of ClienteServicoPrecos)("SELECT h.*, s.descricao FROM cliente_servico_precos h JOIN servicos s ON s.servico = h.servico WHERE h.cliente = @p0 ORDER BY h.servico", Codigo)
    End Function

    ''' <summary>
    ''' Delegates to dalServicos.ApagarTabela for the client and service pair.
    ''' </summary>
    Public Sub EliminarTabelas(Codigo As String, Servico As String, Operador As String)
        dalServicos.ApagarTabela(Codigo, Servico)
    End Sub
End Class
