Partial Public Class dalCartas_Porte

    ''' <summary>
    ''' A carta counts as active unless its estado is 'anulada' in any letter case; coalesce makes a
    ''' null estado count as active. The condition is spliced into many queries below, so it must
    ''' stay written against alias cp.
    ''' </summary>
    Private Const BOAtiva As String = "lower(coalesce(cp.estado, '')) <> 'anulada'"

    Private Shared Function BOEmpresa(ByVal i As Integer) As String
        Return String.Format("(@p{0}::text IS NULL OR @p{0} = '' OR EXISTS (SELECT 1 FROM servicos s WHERE s.servico = cp.servico AND s.empresa = @p{0}))", i)
    End Function

    Private Shared Function BOArr(ByVal valores As IEnumerable(Of String)) As Object
        Return If(valores, New List(Of String)).ToArray()
    End Function

    ''' <summary>
    ''' Attaches the carta's most recent reclamacoes row, or Nothing when there is none. A Nothing
    ''' carta passes straight through, so this can wrap a lookup that found nothing.
    ''' </summary>
    Friend Shared Function ComReclamacao(ByVal umaCarta_Porte As clsCartas_Porte) As clsCartas_Porte
        If umaCarta_Porte IsNot Nothing Then umaCarta_Porte.Reclamacao = LerFicha(Of Reclamacao)("SELECT * FROM reclamacoes WHERE cartaporte = @p0 ORDER BY data DESC LIMIT 1", umaCarta_Porte.CartaPorte)
        Return umaCarta_Porte
    End Function

    ''' <summary>
    ''' Resolves serie plus number to the cartas_porte id and throws when the carta is absent, so
    ''' the update and Log calls that follow never run against a missing carta.
    ''' </summary>
    Private Shared Function BOIdCP(ByVal Serie As String, ByVal Carta_Porte As Integer) As Guid
        Dim id = Valor("SELECT id FROM cartas_porte WHERE serie = @p0 AND carta_porte = @p1", Serie, Carta_Porte)
        If id Is Nothing Then Throw New Exception("Carta de porte inexistente")
        Return CType(id, Guid)
    End Function

    ' Cash on delivery and signed documents
    Public Sub AdicionarCartaPorteCOD(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Valor As Decimal, ByVal Operador As String)
        Dim id = BOIdCP(Serie, Carta_Porte)
        Executar("UPDATE cartas_porte SET contra_reembolso = true, valor = @p1 WHERE id = @p0", id, Valor)
        ' The invariant culture keeps a dot as the decimal separator in the log text, for example
        ' 12.5, whatever the host's locale.
        Log(id, Operador, "Contra reembolso: " & Valor.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    Public Sub AnularCartaPorteCOD(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Operador As String)
        Dim id = BOIdCP(Serie, Carta_Porte)
        ' Cancelling also resets valor to 0, so a later AdicionarCartaPorteCOD must supply the
        ' amount again.
        Executar("UPDATE cartas_porte SET contra_reembolso = false, valor = 0 WHERE id = @p0", id)
        Log(id, Operador, "Contra reembolso anulado")
    End Sub

    Public Sub AdicionarCartaPorteDAC(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Operador As String)
        Dim id = BOIdCP(Serie, Carta_Porte)
        Executar("UPDATE cartas_porte SET pedido_documento = true WHERE id = @p0", id)
        Log(id, Operador, "DAC adicionado")
    End Sub

    Public Sub AnularCartaPorteDAC(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Operador As String)
        Dim id = BOIdCP(Serie, Carta_Porte)
        Executar("UPDATE cartas_porte SET pedido_documento = false WHERE id = @p0", id)
        Log(id, Operador, "DAC anulado")
    End Sub

    ''' <summary>
    ''' Base query for cash-on-delivery cartas. The LEFT JOIN keeps cartas with no cp_cods row yet,
    ''' and their assinado reads as false. The text ends inside the WHERE clause, so callers append
    ''' further AND conditions.
    ''' </summary>
    Private Const BOSqlCOD As String = "SELECT cp.id, cp.cartaporte, cp.cliente, cp.data, cp.valor, cp.cobrancadinheiro, cp.nomedestinatario, cp.filialdestino AS filial, coalesce(c.assinado, false) AS assinado, c.observacoes " &
        "FROM cartas_porte cp LEFT JOIN cp_cods c ON c.id = cp.id WHERE cp.contra_reembolso AND " & BOAtiva
    ''' <summary>
    ''' Same shape as BOSqlCOD for document-return requests, reading signature, url and notes from
    ''' cp_dacs.
    ''' </summary>
    Private Const BOSqlDAC As String = "SELECT cp.id, cp.cartaporte, cp.cliente, cp.data, cp.nomedestinatario, coalesce(d.assinado, false) AS assinado, d.url, d.observacoes " &
        "FROM cartas_porte cp LEFT JOIN cp_dacs d ON d.id = cp.id WHERE cp.pedido_documento AND " & BOAtiva

    Private Shared Function BOCODs(ByVal Empresa As String, ByVal FaltaAssinatura As Boolean) As DataTable
        Return Tabela(BOSqlCOD & " AND c.envio IS NULL AND (NOT @p1 OR NOT coalesce(c.assinado, false)) AND " & BOEmpresa(0) & " ORDER BY cp.cliente, cp.data", Empresa, FaltaAssinatura)
    End Function

    ''' <summary>
    ''' Mirrors BOCODs against cp_dacs, with the same parameter positions.
    ''' </summary>
    Private Shared Function BODACs(ByVal Empresa As String, ByVal FaltaAssinatura As Boolean) As DataTable
        Return Tabela(BOSqlDAC & " AND d.envio IS NULL AND (NOT @p1 OR NOT coalesce(d.assinado, false)) AND " & BOEmpresa(0) & " ORDER BY cp.cliente, cp.data", Empresa, FaltaAssinatura)
    End Function

    Public Function getCartasPorteCOD() As DataTable
        ' Nothing as the company disables the company filter, so every open COD carta is returned.
        Return BOCODs(Nothing, False)
    End Function

    Public Function Ver_Cartas_Portes_CODs_Abertas(ByVal Empresa As String) As List(Of clsCliente_Carta_Porte_CODs)
        Return Mapear(Of clsCliente_Carta_Porte_CODs)(BOCODs(Empresa, False))
    End Function

    Public Function Ver_Cartas_Portes_CODs_Abertas_Exportar(ByVal Empresa As String) As DataTable
        Return BOCODs(Empresa, False)
    End Function

    Public Function Ver_Cartas_Portes_CODs_Falta_Assinatura(ByVal Empresa As String) As List(Of clsCliente_Carta_Porte_CODs)
        Return Mapear(Of clsCliente_Carta_Porte_CODs)(BOCODs(Empresa, True))
    End Function

    Public Function Ver_Cartas_Portes_CODs_Falta_Assinatura_Exportar(ByVal Empresa As String) As DataTable
        Return BOCODs(Empresa, True)
    End Function

    Public Function Ver_Cartas_Portes_CODs_Cartas(ByVal ID As Guid) As DataTable
        ' Matches cartas recorded under the batch id either as envio or as email, since the two
        ' COD registration methods below store BOEnvio's id in those columns.
        Return Tabela(BOSqlCOD & " AND (c.envio = @p0 OR c.email = @p0) ORDER BY cp.cliente, cp.data", ID)
    End Function

    Public Function Ver_Cartas_Portes_DACs_Abertas(ByVal Empresa As String) As List(Of clsCliente_Carta_Porte_DACs)
        Return Mapear(Of clsCliente_Carta_Porte_DACs)(BODACs(Empresa, False))
    End Function

    Public Function Ver_Cartas_Portes_DACs_Abertas_Exportar(ByVal Empresa As String) As DataTable
        Return BODACs(Empresa, False)
    End Function

    Public Function Ver_Cartas_Portes_DACs_Falta_Assinatura(ByVal Empresa As String) As List(Of clsCliente_Carta_Porte_DACs)
        Return Mapear(Of clsCliente_Carta_Porte_DACs)(BODACs(Empresa, True))
    End Function

    Public Function Ver_Cartas_Portes_DACs_Cartas(ByVal ID As Guid) As DataTable
        Return Tabela(BOSqlDAC & " AND d.envio = @p0 ORDER BY cp.cliente, cp.data", ID)
    End Function

    ''' <summary>
    ''' Creates a cp_envios row of the given type and stamps its id into the named column of tabela
    ''' for every carta id, all in one transaction, so a batch never exists without its members. ON
    ''' CONFLICT updates cartas already present, so a carta sent again moves to the new batch.
    ''' tabela and coluna are placed into the SQL text, not passed as parameters.
    ''' </summary>
    Private Shared Function BOEnvio(ByVal Tipo As String, ByVal tabela As String, ByVal coluna As String, ByVal IDs As IEnumerable(Of Guid)) As Guid
        Dim id As Guid
        EmTransacao(Sub()
                        ' id is assigned inside the lambda and read after EmTransacao returns; the
                        ' lambda captures the local variable.
                        id = CType(Valor("INSERT INTO cp_envios (tipo) VALUES (@p0) RETURNING id", Tipo), Guid)
                        ' @p0 is the id array, unnested into one row per carta, and @p1 is the new
                        ' batch id.
                        Executar(String.Format("INSERT INTO {0} (id, {1}) SELECT x, @p1 FROM unnest(@p0::uuid[]) x ON CONFLICT (id) DO UPDATE SET {1} = @p1", tabela, coluna), IDs.ToArray(), id)
                    End Sub)
        Return id
    End Function

    Public Function Registar_Envio_Cartas_Portes_CODs(ByVal Lista As List(Of clsCliente_Carta_Porte_CODs)) As Guid
        Return BOEnvio("COD", "cp_cods", "envio", Lista.Select(Function(x) x.ID))
    End Function

    Public Function RegistarEmailCartasPortesCODs(ByVal Lista As List(Of clsCliente_Carta_Porte_CODs)) As Guid
        Return BOEnvio("EMAIL", "cp_cods", "email", Lista.Select(Function(x) x.ID))
    End Function

    Public Function Registar_Envio_Cartas_Portes_DACs(ByVal Lista As List(Of clsCliente_Carta_Porte_DACs)) As Guid
        Return BOEnvio("DAC", "cp_dacs", "envio", Lista.Select(Function(x) x.ID))
    End Function

    Public Sub Alterar_Carta_Porte_CODs(ByVal umaCarta_Porte As clsCarta_Porte_CODs)
        ' The upsert creates the cp_cods row on the first edit and otherwise overwrites assinado
        ' and observacoes, leaving envio and email untouched.
        Executar("INSERT INTO cp_cods (id, assinado, observacoes) VALUES (@p0, @p1, @p2) ON CONFLICT (id) DO UPDATE SET assinado = @p1, observacoes = @p2",
                 umaCarta_Porte.ID, umaCarta_Porte.Assinado, umaCarta_Porte.Observacoes)
    End Sub

    Public Sub Alterar_Carta_Porte_DACs(ByVal umaCarta_Porte As clsCarta_Porte_DACs)
        ' Same upsert for cp_dacs; url is overwritten as well, so Nothing clears it.
        Executar("INSERT INTO cp_dacs (id, assinado, url, observacoes) VALUES (@p0, @p1, @p2, @p3) ON CONFLICT (id) DO UPDATE SET assinado = @p1, url = @p2, observacoes = @p3",
                 umaCarta_Porte.ID, umaCarta_Porte.Assinado, umaCarta_Porte.URL, umaCarta_Porte.Observacoes)
    End Sub

    Private Const BOSqlEntregas As String = "SELECT e.cartaporte AS id, cp.cartaporte, e.estafeta, e.data, e.estado, e.assinatura, cp.valor, cp.cobrancadinheiro, cp.cliente, cp.nomedestinatario, cp.morada1destinatario, cp.codigopostaldestinatario, cp.cidadedestinatario " &
        "FROM cp_entregas e JOIN cartas_porte cp ON cp.id = e.cartaporte WHERE e.data::date = @p0::date AND (@p1::text IS NULL OR e.estafeta = @p1)"

    Public Function ListaEntregasCOD(ByVal Estafeta As String, ByVal Data As Date) As List(Of clsEstafetasEntregasCOD)
        ' Arguments go date first and courier second to match @p0 and @p1 in BOSqlEntregas, the
        ' reverse of this method's own parameters.
        Return LerLista(Of clsEstafetasEntregasCOD)(BOSqlEntregas & " AND cp.contra_reembolso ORDER BY e.estafeta, e.data", Data, Estafeta)
    End Function

    Public Function ListaEntregasCODTodos(ByVal Data As Date) As List(Of clsEstafetasEntregasCOD)
        ' Nothing for the courier makes @p1::text IS NULL true, which lists every courier's COD
        ' deliveries for the day.
        Return ListaEntregasCOD(Nothing, Data)
    End Function

    Public Function ListaEntregasEstafeta(ByVal Estafeta As String, ByVal Data As Date) As List(Of clsEntregasEstafeta)
        Return LerLista(Of clsEntregasEstafeta)(BOSqlEntregas & " ORDER BY e.data", Data, Estafeta)
    End Function

    ' Billing
    Private Const BOSqlNotas As String = "SELECT cp.* FROM cartas_porte cp "

    Public Function Lista_Faturacao(ByVal Carta_Porte As List(Of String)) As List(Of clsCartas_Porte)
        ' Looks cartas up by their number, with no active-state filter, so cancelled ones are
        ' included.
        Return LerLista(Of clsCartas_Porte)(BOSqlNotas & "WHERE cp.cartaporte = ANY(@p0) ORDER BY cp.data", BOArr(Carta_Porte))
    End Function

    Public Function Lista_Faturacao(ByVal DataInicio As Date, ByVal DataFim As Date) As List(Of clsCartas_Porte)
        ' Both ends of BETWEEN are inclusive, and cp.data::date drops the time, so a range of 1 to
        ' 31 March includes a carta at 23:59 on 31 March.
        Return LerLista(Of clsCartas_Porte)(BOSqlNotas & "WHERE cp.data::date BETWEEN @p0::date AND @p1::date AND " & BOAtiva & " ORDER BY cp.data", DataInicio, DataFim)
    End Function

    Public Function Cartas_Porte_Faturar(ByVal Dia As Date) As List(Of String)
        ' Returns the day's active cartas with no faturada timestamp; the LEFT JOIN makes cartas
        ' with no cp_faturacao row count as unbilled.
        Return Coluna(Of String)("SELECT cp.cartaporte FROM cartas_porte cp LEFT JOIN cp_faturacao f ON f.id = cp.id WHERE cp.data::date = @p0::date AND " & BOAtiva &
                                 " AND f.faturada IS NULL ORDER BY cp.data", Dia)
    End Function

    Public Sub RegistarFaturacao(ByVal Cartas_Porte As List(Of clsCartas_Porte))
        ' The array is built before the statement runs, so an ID that is not valid GUID text makes
        ' Guid.Parse throw before anything is written. Billing a carta again refreshes faturada to
        ' now().
        Executar("INSERT INTO cp_faturacao (id, faturada) SELECT x, now() FROM unnest(@p0::uuid[]) x ON CONFLICT (id) DO UPDATE SET faturada = now()",
                 Cartas_Porte.Select(Function(c) Guid.Parse(c.ID)).ToArray())
    End Sub

    Public Function verCartasPorteAnulasFaturacao(ByVal CartasPorte As List(Of String)) As List(Of String)
        ' NOT BOAtiva keeps only the given numbers whose estado is 'anulada'.
        Return Coluna(Of String)("SELECT cp.cartaporte FROM cartas_porte cp WHERE cp.cartaporte = ANY(@p0) AND NOT " & BOAtiva, BOArr(CartasPorte))
    End Function

    Public Function ver_Cartas_Porte_Erro_Faturacao() As List(Of clsCarta_Porte_Erro_Faturacao)
        ' Lists billing errors that are flagged but not yet marked verified, oldest carta first.
        Return LerLista(Of clsCarta_Porte_Erro_Faturacao)("SELECT cp.id, cp.cartaporte, cp.cliente, cp.data, s.observacoes, s.operador FROM cp_seguimentos s JOIN cartas_porte cp ON cp.id = s.id " &
                                                          "WHERE s.erro_faturacao AND NOT s.erro_verificado ORDER BY cp.data")
    End Function

    Public Sub Registar_Cartas_Porte_Erro_Faturacao_Verificado(ByVal umaCarta_Porte As clsCarta_Porte_Erro_Faturacao)
        ' coalesce keeps the stored operador when the caller gives none.
        Executar("UPDATE cp_seguimentos SET erro_verificado = true, operador = coalesce(@p1, operador) WHERE id = @p0", umaCarta_Porte.ID, umaCarta_Porte.Operador)
    End Sub

    Public Sub RegistarPrecoManual(ByVal CartaPorte As Guid, ByVal Valor As Decimal, ByVal ValorFornecedor As Decimal, ByVal ValorTaxaCombustivel As Decimal, ByVal Operador As String)
        ' This upsert marks the price as manual and never sets or clears faturada, so a manual
        ' price does not change whether the carta counts as billed.
        Executar("INSERT INTO cp_faturacao (id, precomanual, valor, valorfornecedor, valortaxacombustivel, operador) VALUES (@p0, true, @p1, @p2, @p3, @p4) " &
                 "ON CONFLICT (id) DO UPDATE SET precomanual = true, valor = @p1, valorfornecedor = @p2, valortaxacombustivel = @p3, operador = @p4",
                 CartaPorte, Valor, ValorFornecedor, ValorTaxaCombustivel, Operador)
        Log(CartaPorte, Operador, "Preço manual: " & Valor.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    Public Sub InserirCartaorteCustoExtra(ByVal umExtra As CartaPorteExtra, ByVal Operador As String)
        ' cp_extras holds one row per carta and extra code; saving an existing pair replaces its
        ' description, value and operator.
        Executar("INSERT INTO cp_extras (cartaporte, extra, descricao, valor, operador) VALUES (@p0, @p1, @p2, @p3, @p4) " &
                 "ON CONFLICT (cartaporte, extra) DO UPDATE SET descricao = @p2, valor = @p3, operador = @p4",
                 umExtra.CartaPorte.Value, umExtra.Extra, umExtra.Descricao, umExtra.Valor, Operador)
        Log(umExtra.CartaPorte.Value, Operador, "Custo extra: " & umExtra.Descricao)
    End Sub

    Public Sub EliminarCartaPorteCustoExtra(ByVal umExtra As CartaPorteExtra, ByVal Operador As String)
        Executar("DELETE FROM cp_extras WHERE cartaporte = @p0 AND extra = @p1", umExtra.CartaPorte.Value, umExtra.Extra)
        ' The log uses the description held by the caller's object, because the deleted row is not
        ' read back.
        Log(umExtra.CartaPorte.Value, Operador, "Custo extra eliminado: " & umExtra.Descricao)
    End Sub

    Public Function getExtras() As List(Of Extras)
        ' custoadicional is aliased to extra so it fills the matching property of Extras.
        Return LerLista(Of Extras)("SELECT custoadicional AS extra, descricao FROM custos_adicionais ORDER BY custoadicional")
    End Function

    Private Shared Sub BOSeguimento(ByVal ID As String, ByVal Observacoes As String, ByVal Erro As Boolean, ByVal Manual As Boolean, ByVal Operador As String)
        Dim chave = Valor("SELECT id FROM cartas_porte cp WHERE cp.id::text = @p0 OR cp.cartaporte = @p0 LIMIT 1", ID)
        If chave Is Nothing Then Throw New Exception("Carta de porte inexistente")
        Executar("INSERT INTO cp_seguimentos (id, observacoes, erro_faturacao, acompanhamentomanual, operador) VALUES (@p0, @p1, @p2, @p3, @p4) " &
                 "ON CONFLICT (id) DO UPDATE SET observacoes = @p1, erro_faturacao = @p2, acompanhamentomanual = @p3, operador = @p4, data = now(), " &
                 "erro_verificado = cp_seguimentos.erro_verificado AND cp_seguimentos.erro_faturacao = @p2", chave, Observacoes, Erro, Manual, Operador)
    End Sub

    Public Sub AlterarObservacoes(ByVal CartaPorte As String, ByVal Observacoes As String, ByVal ErroFaturacao As Boolean, ByVal AcompanhamentoManual As Boolean, ByVal ServicoFaturacao As String, ByVal Operador As String)
        EmTransacao(Sub()
                        BOSeguimento(CartaPorte, Observacoes, ErroFaturacao, AcompanhamentoManual, Operador)
                        Executar("UPDATE cartas_porte cp SET servicofaturacao = @p1 WHERE cp.id::text = @p0 OR cp.cartaporte = @p0", CartaPorte, ServicoFaturacao)
                    End Sub)
    End Sub

    Public Sub AlterarSeguimentoObservacoes(ByVal ID As String, ByVal Observacoes As String, ByVal Erro_Faturacao As Boolean, ByVal AcompanhamentoManual As Boolean, ByVal Operador As String)
        BOSeguimento(ID, Observacoes, Erro_Faturacao, AcompanhamentoManual, Operador)
    End Sub

    Public Sub AlterarServico(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Servico As String, ByVal Utilizador As String)
        Dim id = BOIdCP(Serie, Carta_Porte)
        Executar("UPDATE cartas_porte SET servico = @p1 WHERE id = @p0", id, Servico)
        Log(id, Utilizador, "Serviço: " & Servico)
    End Sub

    Public Sub AlterarCartaPorteCliente(ByVal ID As Guid, ByVal Cliente As String, ByVal Operador As String)
        If Executar("UPDATE cartas_porte SET cliente = @p1 WHERE id = @p0", ID, Cliente) = 0 Then Throw New Exception("Carta de porte inexistente")
        Log(ID, Operador, "Cliente: " & Cliente)
    End Sub

    Public Sub AlterarCartaPorteEmpresa(ByVal alteracao As CartaPorteEmpresa, ByVal Operador As String)
        If Executar("UPDATE cartas_porte SET empresa_externa = @p1, num_carta_porte_ext = @p2, servico_ext = coalesce(@p3, servico_ext) WHERE id = @p0",
                    alteracao.CartaPorte, alteracao.Empresa_Externa, alteracao.Num_Carta_Porte_Ext, alteracao.Servico_Ext) = 0 Then Throw New Exception("Carta de porte inexistente")
        Log(alteracao.CartaPorte, Operador, "Empresa: " & alteracao.Empresa_Externa)
    End Sub

    ' Billing alerts
    Private Const BOSqlAlertas As String = "SELECT a.id, a.cartaporte, cp.cartaporte AS numerocartaporte, a.alerta, t.descricao, a.observacoes, a.data, a.operador, a.operadoraprovacao " &
        "FROM cp_alertas_faturacao a JOIN alertas_faturacao t ON t.alerta = a.alerta JOIN cartas_porte cp ON cp.id = a.cartaporte WHERE NOT a.tratado "

    Public Function getAlertasFaturacao() As List(Of AlertaFaturacao)
        Return LerLista(Of AlertaFaturacao)("SELECT * FROM alertas_faturacao ORDER BY alerta")
    End Function

    Public Sub gravarAlerta(ByVal umAlerta As CartaPorteAlertaFaturacao)
        ' The alert code is sent as a Short, so the parameter goes as a smallint.
        Executar("INSERT INTO cp_alertas_faturacao (cartaporte, alerta, observacoes, operador) VALUES (@p0, @p1, @p2, @p3)",
                 umAlerta.CartaPorte.Value, CShort(umAlerta.Alerta), umAlerta.Observacoes, umAlerta.Operador)
    End Sub

    Public Sub EliminarCartaPorteAlerta(ByVal umAlerta As CartaPorteAlertaFaturacao, ByVal Operador As String)
        ' Only untreated alerts can be deleted; the log line is written even when nothing matched.
        Executar("DELETE FROM cp_alertas_faturacao WHERE cartaporte = @p0 AND alerta = @p1 AND NOT tratado", umAlerta.CartaPorte.Value, CShort(umAlerta.Alerta))
        Log(umAlerta.CartaPorte.Value, Operador, "Alerta eliminado")
    End Sub

    Public Function getAlertaPorAprovarAdministracao() As List(Of PedidoAprovacaoAlerta)
        ' Returns alerts whose type needs administration approval and that nobody has approved
        ' yet.
        Return LerLista(Of PedidoAprovacaoAlerta)(BOSqlAlertas & "AND t.aprovacaoadministracao AND a.operadoraprovacao IS NULL ORDER BY a.data")
    End Function

    Public Function getAlertaPorTratar(ByVal Alerta As Byte) As List(Of PedidoAprovacaoAlerta)
        ' The complement of getAlertaPorAprovarAdministracao for one alert type: types that need
        ' no approval, or alerts already approved. The Byte is widened to Short for the query.
        Return LerLista(Of PedidoAprovacaoAlerta)(BOSqlAlertas & "AND a.alerta = @p0 AND (NOT t.aprovacaoadministracao OR a.operadoraprovacao IS NOT NULL) ORDER BY a.data", CShort(Alerta))
    End Function

    Public Sub RegistarAlertaTratado(ByVal umPedido As PedidoAprovacaoAlerta)
        Executar("UPDATE cp_alertas_faturacao SET tratado = true, operadortratamento = @p1, datatratamento = now() WHERE id = @p0", umPedido.ID, umPedido.Operador)
    End Sub

    Public Sub RegistarAlertaAprovarAdministracao(ByVal umPedido As PedidoAprovacaoAlerta)
        Executar("UPDATE cp_alertas_faturacao SET operadoraprovacao = @p1, dataaprovacao = now() WHERE id = @p0", umPedido.ID, umPedido.OperadorAprovacao)
    End Sub

    ' Carrier exports
    Public Function Ver_Cartas_Porte_Exportar(ByVal Empresa As String, ByVal Servicos As List(Of String)) As ComponentModel.BindingList(Of ClienteCartasPorte)
        ' Returns active cartas not yet exported whose servico is in the list, with @p0 the
        ' company and @p1 the services array; a null or empty list matches nothing. The result is
        ' wrapped in a BindingList for data binding.
        Return New ComponentModel.BindingList(Of ClienteCartasPorte)(LerLista(Of ClienteCartasPorte)(
            "SELECT cp.* FROM cartas_porte cp WHERE NOT cp.recolha_exportada AND " & BOAtiva & " AND cp.servico = ANY(@p1) AND " & BOEmpresa(0) & " ORDER BY cp.data",
            Empresa, BOArr(Servicos)))
    End Function

    Public Sub RegistarExportacao(ByVal IDs As List(Of String))
        ' IDs are compared with id::text, so they must be in the lowercase hyphenated form
        ' PostgreSQL prints for uuid.
        Executar("UPDATE cartas_porte SET recolha_exportada = true WHERE id::text = ANY(@p0)", BOArr(IDs))
    End Sub

    Public Sub AnularExportacao(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Operador As String)
        Dim id = BOIdCP(Serie, Carta_Porte)
        Executar("UPDATE cartas_porte SET recolha_exportada = false WHERE id = @p0", id)
        Log(id, Operador, "Exportação anulada")
    End Sub

    Public Sub Alterar_Carta_Porte_Empresa_Ext(ByVal Serie As String, ByVal Carta_Porte As Integer, ByVal Empresa_Externa As String, ByVal Num_Carta_Porte_Ext As String, ByVal Servico_Ext As String)
        ' Unlike AlterarCartaPorteEmpresa, this overwrites servico_ext even with Nothing and does
        ' not report a missing carta.
        Executar("UPDATE cartas_porte SET empresa_externa = @p2, num_carta_porte_ext = @p3, servico_ext = @p4 WHERE serie = @p0 AND carta_porte = @p1",
                 Serie, Carta_Porte, Empresa_Externa, Num_Carta_Porte_Ext, Servico_Ext)
    End Sub

    Private Const BOSqlExt As String = "SELECT cp.* FROM cartas_porte cp WHERE lower(cp.empresa_externa) = lower(@p0) AND "

    Public Function Lista_Cartas_Porte_N_Ext(ByVal Empresa As String, ByVal Cartas_Porte As List(Of String)) As List(Of clsCarta_Porte_Cliente)
        Return LerLista(Of clsCarta_Porte_Cliente)(BOSqlExt & "cp.num_carta_porte_ext = ANY(@p1) ORDER BY cp.data", Empresa, BOArr(Cartas_Porte))
    End Function

    Public Function Lista_Cartas_Porte_N_Ext_UPS(ByVal Cartas_Porte As List(Of String)) As List(Of clsCarta_Porte_Cliente)
        ' lower() on both sides means the company name matches in any letter case.
        Return Lista_Cartas_Porte_N_Ext("ups", Cartas_Porte)
    End Function

    Public Function Ver_Carta_Porte_N_Ext(ByVal Empresa As String, ByVal Cartas_Porte As String) As clsCarta_Porte_Cliente
        ' Returns a single carta by external number: LerFicha gives Nothing when none matches and
        ' the first row when several do.
        Return LerFicha(Of clsCarta_Porte_Cliente)(BOSqlExt & "cp.num_carta_porte_ext = @p1", Empresa, Cartas_Porte)
    End Function

    Public Function Lista_UPS() As List(Of clsCarta_Porte_UPS)
        Return LerLista(Of clsCarta_Porte_UPS)(BOSqlExt & "NOT cp.recolha_exportada AND " & BOAtiva & " ORDER BY cp.data", "ups")
    End Function

    Public Function ExistTrackingNumbers(ByVal TrackingNumbers As List(Of String)) As List(Of String)
        ' Returns which of the given external numbers already exist, each once because of
        ' DISTINCT.
        Return Coluna(Of String)("SELECT DISTINCT num_carta_porte_ext FROM cartas_porte WHERE num_carta_porte_ext = ANY(@p0)", BOArr(TrackingNumbers))
    End Function

    ''' <summary>
    ''' Imports the list in one transaction and skips any carta whose external number is already
    ''' stored, so importing the same file again adds only new cartas. Blank fields get defaults
    ''' before getNextNumber and Inserir run, and an exception from either undoes the whole import.
    ''' </summary>
    Public Sub InserirCartasPorteUPS(ByVal CartasPorte As List(Of clsCartas_Porte))
        EmTransacao(Sub()
                        For Each cp In CartasPorte
                            If Not String.IsNullOrEmpty(cp.Num_Carta_Porte_Ext) AndAlso ExistTrackingNumbers(New List(Of String) From {cp.Num_Carta_Porte_Ext}).Count > 0 Then Continue For
                            If String.IsNullOrEmpty(cp.Empresa_Externa) Then cp.Empresa_Externa = "ups"
                            ' Comparing with Nothing tests for the type's default value, so an
                            ' unset type becomes 'E'.
                            If cp.Tipo = Nothing Then cp.Tipo = "E"c
                            If cp.Tipo_Destinatario = Nothing Then cp.Tipo_Destinatario = "E"c
                            If String.IsNullOrEmpty(cp.Estado) Then cp.Estado = "Aberta"
                            getNextNumber(cp)
                            Inserir(cp)
                        Next
                    End Sub)
    End Sub

    Public Function getContasUPS() As List(Of clsContaTerceiros)
        Return LerLista(Of clsContaTerceiros)("SELECT * FROM contas_ups ORDER BY conta")
    End Function

    Public Sub AuditarVolume(ByVal auditoria As AuditoriaVolume)
        ' InserirEntidade maps the entity's properties onto the cp_auditorias_volume columns; the
        ' returned row is not used.
        InserirEntidade("cp_auditorias_volume", auditoria)
    End Sub

    Public Sub AuditarVolumes(ByVal auditoria As List(Of AuditoriaVolume))
        ' All audits run in one transaction, so one failing insert undoes the others.
        EmTransacao(Sub() auditoria.ForEach(AddressOf AuditarVolume))
    End Sub

    ' Follow-up
    Private Const BOSqlSeguimento As String = "SELECT cp.*, (SELECT max(e.data) FROM cp_estados e WHERE e.serie = cp.serie AND e.carta_porte = cp.carta_porte) AS dataestado, " &
        "s.observacoes, coalesce(s.erro_faturacao, false) AS erro_faturacao, coalesce(s.acompanhamentomanual, false) AS acompanhamentomanual " &
        "FROM cartas_porte cp LEFT JOIN cp_seguimentos s ON s.id = cp.id WHERE " & BOAtiva & " "
    ''' <summary>
    ''' A carta is pending when it is neither delivered nor still open, compared without regard to
    ''' letter case; a null estado counts as pending.
    ''' </summary>
    Private Const BOPendente As String = "AND lower(coalesce(cp.estado, '')) NOT IN ('entregue', 'aberta') "
    Private Const BOPeriodo As String = "AND (@p1::text IS NULL OR @p1 = '' OR cp.servico = @p1) AND (NOT @p2 OR cp.data::date BETWEEN @p3::date AND @p4::date) "

    Public Function Ver_CP_Seguimentos(ByVal Servico As String, ByVal Datas As Boolean, ByVal Data_Inicio As Date, ByVal Data_Fim As Date, ByVal Empresa As String) As List(Of clsCliente_Cartas_Porte)
        ' Arguments follow the placeholders, not the method signature: the company comes first for
        ' BOEmpresa(0).
        Return LerLista(Of clsCliente_Cartas_Porte)(BOSqlSeguimento & BOPendente & BOPeriodo & "AND " & BOEmpresa(0) & " ORDER BY cp.data", Empresa, Servico, Datas, Data_Inicio, Data_Fim)
    End Function

    Public Function Ver_CP_SeguimentosReclamadas(ByVal Servico As String, ByVal Datas As Boolean, ByVal Data_Inicio As Date, ByVal Data_Fim As Date, ByVal Empresa As String) As List(Of clsCliente_Cartas_Porte)
        ' Leaves out BOPendente, so delivered and open cartas also appear, but only those with a
        ' complaint filed under their number.
        Return LerLista(Of clsCliente_Cartas_Porte)(BOSqlSeguimento & BOPeriodo & "AND " & BOEmpresa(0) &
                                                    " AND EXISTS (SELECT 1 FROM reclamacoes r WHERE r.cartaporte = cp.cartaporte) ORDER BY cp.data", Empresa, Servico, Datas, Data_Inicio, Data_Fim)
    End Function

    Public Function Ver_CP_Seguimentos_Cliente(ByVal Cliente As String, ByVal Datas As Boolean, ByVal Data_Inicio As Date, ByVal Data_Fim As Date) As List(Of clsServico_Cartas_Porte)
        ' Returns one row per service. A null estado is coalesced to '' and counts as pending,
        ' while entregues needs exactly 'entregue' in any letter case, so total always equals
        ' entregues plus pendentes.
        Return LerLista(Of clsServico_Cartas_Porte)("SELECT cp.servico, count(*)::int AS total, count(*) FILTER (WHERE lower(cp.estado) = 'entregue')::int AS entregues, " &
                                                    "count(*) FILTER (WHERE lower(coalesce(cp.estado, '')) <> 'entregue')::int AS pendentes FROM cartas_porte cp WHERE cp.cliente = @p0 AND " & BOAtiva &
                                                    " AND (NOT @p1 OR cp.data::date BETWEEN @p2::date AND @p3::date) GROUP BY cp.servico ORDER BY cp.servico", Cliente, Datas, Data_Inicio, Data_Fim)
    End Function

    Public Function ListaAbertas() As List(Of clsCliente_Cartas_Porte)
        Return LerLista(Of clsCliente_Cartas_Porte)(BOSqlSeguimento & "AND lower(coalesce(cp.estado, '')) = 'aberta' ORDER BY cp.data")
    End Function

    ''' <summary>
    ''' Any estado containing 'levantamento', in any letter case, counts as awaiting collection.
    ''' </summary>
    Private Const BOEsperaLevantamento As String = "AND lower(coalesce(cp.estado, '')) LIKE '%levantamento%' "

    Public Function Ver_CP_Espera_Levantamento(ByVal Empresa As String, ByVal Servico As String) As List(Of clsCliente_Cartas_Porte)
        Return LerLista(Of clsCliente_Cartas_Porte)(BOSqlSeguimento & BOEsperaLevantamento & "AND (@p1::text IS NULL OR @p1 = '' OR cp.servico = @p1) AND " & BOEmpresa(0) & " ORDER BY cp.data", Empresa, Servico)
    End Function

    Public Function Numero_CP_Espera_Guias() As Integer
        ' Counts the same set as Ver_CP_Espera_Levantamento, without its service and company
        ' filters.
        Return CInt(Valor("SELECT count(*) FROM cartas_porte cp WHERE " & BOAtiva & " " & BOEsperaLevantamento))
    End Function

    ''' <summary>
    ''' Selects active cartas with no scan in cp_picagens; the text starts at FROM so each caller
    ''' chooses its own select list.
    ''' </summary>
    Private Const BOPorVerificar As String = "FROM cartas_porte cp WHERE " & BOAtiva & " AND NOT EXISTS (SELECT 1 FROM cp_picagens p WHERE p.cartaporte = cp.id) "

    Public Function Lista_Em_Falta_Verificar(ByVal Data_Inicio As Date, ByVal Data_Fim As Date, ByVal Empresa As String) As List(Of clsCartas_Porte)
        ' @p0 is the company, and @p1 and @p2 form the inclusive date range.
        Return LerLista(Of clsCartas_Porte)("SELECT cp.* " & BOPorVerificar & "AND cp.data::date BETWEEN @p1::date AND @p2::date AND " & BOEmpresa(0) & " ORDER BY cp.data", Empresa, Data_Inicio, Data_Fim)
    End Function

    Public Function Lista_Em_Falta_Verificar_2(ByVal Empresa As String, ByVal Filial As String, ByVal Dia As Date) As List(Of ClientesPorVerificar)
        ' Counts unscanned cartas per client for one day; a blank branch means every destination
        ' branch.
        Return LerLista(Of ClientesPorVerificar)("SELECT cp.cliente, count(*)::int AS numero " & BOPorVerificar & "AND cp.data::date = @p2::date AND (@p1::text IS NULL OR @p1 = '' OR cp.filialdestino = @p1) AND " &
                                                 BOEmpresa(0) & " GROUP BY cp.cliente ORDER BY cp.cliente", Empresa, Filial, Dia)
    End Function

    ' Insurance
    Public Function Ver_Cartas_Porte_Seguro() As List(Of CartaPorteSeguro)
        ' Returns insured active cartas not yet registered in cp_seguros.
        Return LerLista(Of CartaPorteSeguro)("SELECT cp.* FROM cartas_porte cp WHERE cp.seguro AND " & BOAtiva & " AND NOT EXISTS (SELECT 1 FROM cp_seguros s WHERE s.id = cp.id) ORDER BY cp.data")
    End Function

    Public Sub Registar_Seguro(ByVal lstCPs As List(Of CartaPorteSeguro))
        ' ON CONFLICT DO NOTHING skips ids already registered without raising an error.
        Executar("INSERT INTO cp_seguros (id) SELECT x FROM unnest(@p0::uuid[]) x ON CONFLICT DO NOTHING", lstCPs.Select(Function(c) c.ID).ToArray())
    End Sub

    ' Deliveries and proofs
    Private Shared Function BOIdNumero(ByVal Numero As String) As Guid
        Dim id = Valor("SELECT id FROM cartas_porte WHERE cartaporte = @p0 OR num_carta_porte_ext = @p0 ORDER BY data DESC LIMIT 1", Numero)
        If id Is Nothing Then Throw New Exception("Carta de porte inexistente: " & Numero)
        Return CType(id, Guid)
    End Function

    ''' <summary>
    ''' For each delivery this writes cp_entregas, optionally a digital proof, then a state change
    ''' through Alterar_Estado, all in one transaction, so an unknown number anywhere rolls back the
    ''' whole batch. A blank estado defaults to 'Entregue'.
    ''' </summary>
    Public Sub RegistarEntregas(ByVal Entregas As List(Of RegistoEntrega))
        EmTransacao(Sub()
                        For Each e In Entregas
                            Dim id = BOIdNumero(e.CartaPorte)
                            Dim estado = If(String.IsNullOrEmpty(e.Estado), "Entregue", e.Estado)
                            Executar("INSERT INTO cp_entregas (cartaporte, estafeta, data, estado, assinatura, observacoes) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                                     id, e.Estafeta, e.Data, estado, e.Assinatura, e.Observacoes)
                            If e.Imagem IsNot Nothing Then
                                ' Only deliveries carrying an image get a cp_pods row, flagged
                                ' digital so getPODsDigitais and EliminarPODsDigitais find it.
                                Executar("INSERT INTO cp_pods (cartaporte, estafeta, assinatura, imagem, digital, data) VALUES (@p0, @p1, @p2, @p3, true, @p4)", id, e.Estafeta, e.Assinatura, e.Imagem, e.Data)
                            End If
                            ' Serie and number are read again because Alterar_Estado takes those
                            ' rather than the id; Rows(0) exists because BOIdNumero has just found
                            ' this id.
                            Dim cp = Tabela("SELECT serie, carta_porte FROM cartas_porte WHERE id = @p0", id).Rows(0)
                            Alterar_Estado(CInt(cp("carta_porte")), CStr(cp("serie")), estado, e.Observacoes, e.Estafeta, e.Data)
                        Next
                    End Sub)
    End Sub

    Public Function getPODsDigitais() As List(Of PODDigital)
        Return LerLista(Of PODDigital)("SELECT p.id, cp.cartaporte, p.estafeta, p.assinatura, p.imagem, p.data FROM cp_pods p JOIN cartas_porte cp ON cp.id = p.cartaporte WHERE p.digital ORDER BY p.data")
    End Function

    Public Sub EliminarPODsDigitais(ByVal Pods As List(Of Guid))
        ' Only rows flagged digital are deleted, even if other ids are in the list.
        Executar("DELETE FROM cp_pods WHERE digital AND id = ANY(@p0)", Pods.ToArray())
    End Sub

    Public Sub Registar_Provas_Entrega(ByVal Empresa As String, ByVal Carta_Porte_Ext As String, ByVal URL As String)
        ' Matches the external number only within the named company, ignoring the company's letter
        ' case.
        Dim id = Valor("SELECT id FROM cartas_porte WHERE lower(empresa_externa) = lower(@p0) AND num_carta_porte_ext = @p1 LIMIT 1", Empresa, Carta_Porte_Ext)
        If id Is Nothing Then Throw New Exception("Carta de porte inexistente: " & Carta_Porte_Ext)
        Executar("INSERT INTO cp_pods (cartaporte, empresa, url) VALUES (@p0, @p1, @p2)", id, Empresa, URL)
    End Sub

    Public Sub Registar_Provas_Entrega_Int(ByVal Serie As String, ByVal Carta_Porte As String, ByVal Assinatura As String, ByVal URL As String)
        ' CInt throws when the number text is not an integer.
        Dim id = BOIdCP(Serie, CInt(Carta_Porte))
        Executar("INSERT INTO cp_pods (cartaporte, assinatura, url) VALUES (@p0, @p1, @p2)", id, Assinatura, URL)
    End Sub

    Public Sub RegistarPicagem(ByVal BarCode As String, ByVal Operador As String)
        ' A code may be a volume barcode, the internal number or the external number; the LEFT
        ' JOIN lets cartas with no volumes match on the last two. With no ORDER BY, LIMIT 1 takes
        ' any one match when several exist.
        Dim id = Valor("SELECT cp.id FROM cartas_porte cp LEFT JOIN cp_pacotes p ON p.serie = cp.serie AND p.carta_porte = cp.carta_porte " &
                       "WHERE p.barcode = @p0 OR cp.cartaporte = @p0 OR cp.num_carta_porte_ext = @p0 LIMIT 1", BarCode)
        If id Is Nothing Then Throw New Exception("Código de barras desconhecido: " & BarCode)
        Executar("INSERT INTO cp_picagens (cartaporte, barcode, operador) VALUES (@p0, @p1, @p2)", id, BarCode, Operador)
    End Sub

    Public Function getCartasPorteRecolhidas(ByVal Dia As Date) As RegistoPicagens
        ' Scans are grouped per carta, and only cartas whose first scan fell on the given day are
        ' kept, so a carta scanned again later is listed only under its first day. array_agg
        ' orders each carta's barcodes by scan time.
        Dim dt = Tabela("SELECT cp.id, cp.cartaporte, cp.estado, cp.data::date AS data, min(p.data)::date AS datainicial, max(p.data)::date AS datafinal, array_agg(p.barcode ORDER BY p.data) AS barcodes " &
                        "FROM cp_picagens p JOIN cartas_porte cp ON cp.id = p.cartaporte GROUP BY cp.id HAVING min(p.data)::date = @p0::date ORDER BY cp.cartaporte", Dia)
        Return New RegistoPicagens With {.Dia = Dia.Date, .CartasPorte = dt.Rows.Cast(Of DataRow).Select(Function(r)
                                                                                                                Dim c = Mapear(Of CartaPorteRecolhida)(r)
                                                                                                                ' The barcodes column arrives as a String() array
                                                                                                                ' and is copied into Volumes as a list.
                                                                                                                c.Volumes = CType(r("barcodes"), String()).ToList()
                                                                                                                Return c
                                                                                                            End Function).ToList()}
    End Function

    ' Tracking
    Private Shared Function BOEstados(ByVal Condicao As String, ParamArray p() As Object) As List(Of clsCP_Estados)
        ' Returns the state history of the cartas matched by Condicao, oldest first with id
        ' breaking ties; the condition's @pN numbers must follow the order of p.
        Return LerLista(Of clsCP_Estados)("SELECT e.* FROM cp_estados e JOIN cartas_porte cp ON cp.serie = e.serie AND cp.carta_porte = e.carta_porte WHERE " & Condicao & " ORDER BY e.data, e.id", p)
    End Function

    Private Const BOAWB As String = "(cp.cartaporte = @p0 OR cp.num_carta_porte_ext = @p0)"

    Public Function TrackingClienteReferencia(ByVal Cliente As String, ByVal Referencia As String) As List(Of clsCP_Estados)
        ' Reference goes as @p0 and client as @p1, the reverse of the method's arguments.
        Return BOEstados("cp.cliente = @p1 AND cp.referenciacliente = @p0", Referencia, Cliente)
    End Function

    Public Function TrackingClienteAWB(ByVal Cliente As String, ByVal AWB As String) As List(Of clsCP_Estados)
        Return BOEstados(BOAWB & " AND cp.cliente = @p1", AWB, Cliente)
    End Function

    Public Function TrackingAWBCodigoPostal(ByVal AWB As String, ByVal CodigoPostal As String) As List(Of clsCP_Estados)
        ' Spaces are removed from both postcodes, so '1000 100' equals '1000100'.
        Return BOEstados(BOAWB & " AND replace(cp.codigopostaldestinatario, ' ', '') = replace(@p1, ' ', '')", AWB, CodigoPostal)
    End Function

    Public Function TrackingAWB(ByVal AWB As String) As List(Of clsCP_Estados)
        Return BOEstados(BOAWB, AWB)
    End Function

    Public Function TrackingAWBReferencia(ByVal AWB As String, ByVal Referencia As String) As List(Of clsCP_Estados)
        Return BOEstados(BOAWB & " AND cp.referenciacliente = @p1", AWB, Referencia)
    End Function

    Public Function TrackingAWB(ByVal CP As String, ByVal CodigoPostal As String, ByVal Referencia As String, ByVal Cliente As String) As TrackingCartaPorte
        ' Each blank criterion is skipped, but the last clause requires a number or a reference,
        ' so a postcode or client alone never matches anything.
        Const Filtro As String = "(@p0::text IS NULL OR @p0 = '' OR " & BOAWB & ") AND (@p1::text IS NULL OR @p1 = '' OR replace(cp.codigopostaldestinatario, ' ', '') = replace(@p1, ' ', '')) " &
            "AND (@p2::text IS NULL OR @p2 = '' OR cp.referenciacliente = @p2) AND (@p3::text IS NULL OR @p3 = '' OR cp.cliente = @p3) AND (coalesce(@p0, '') <> '' OR coalesce(@p2, '') <> '')"
        ' Only the newest matching carta is taken; its states are then loaded by its id.
        Dim t = LerFicha(Of TrackingCartaPorte)("SELECT cp.* FROM cartas_porte cp WHERE " & Filtro & " ORDER BY cp.data DESC LIMIT 1", CP, CodigoPostal, Referencia, Cliente)
        If t IsNot Nothing Then t.Estados = BOEstados("cp.id = @p0", t.ID)
        Return t
    End Function

    Public Function verificaCartasPorteEstado(ByVal CartasPorte As List(Of String)) As List(Of CartaPorteEstado)
        ' Returns one row per known number, with the time of its latest state; unknown numbers are
        ' simply absent.
        Return LerLista(Of CartaPorteEstado)("SELECT cp.cartaporte, cp.estado, (SELECT max(e.data) FROM cp_estados e WHERE e.serie = cp.serie AND e.carta_porte = cp.carta_porte) AS data " &
                                             "FROM cartas_porte cp WHERE cp.cartaporte = ANY(@p0) ORDER BY cp.cartaporte", BOArr(CartasPorte))
    End Function

    Public Function getClienteReferenciaCartasPorte(ByVal cliente As String, ByVal Referencias As List(Of String)) As List(Of CartaPorteReferencia)
        Return LerLista(Of CartaPorteReferencia)("SELECT cp.id, cp.cartaporte, cp.referenciacliente AS referencia FROM cartas_porte cp WHERE cp.cliente = @p0 AND cp.referenciacliente = ANY(@p1) ORDER BY cp.data",
                                                 cliente, BOArr(Referencias))
    End Function

    Public Function ListaAtualizacaoEstados(ByVal cliente As String, ByVal Data As Date) As List(Of clsCP_Estados)
        ' Returns every state of the client's cartas from Data onwards, including that instant.
        Return BOEstados("cp.cliente = @p0 AND e.data >= @p1", cliente, Data)
    End Function

    Public Function ListaAtualizacaoPODs(ByVal cliente As String, ByVal Data As Date) As List(Of ItemURL)
        ' Proofs without a URL are left out.
        Return LerLista(Of ItemURL)("SELECT cp.id, cp.cartaporte, cp.referenciacliente, p.url, p.data FROM cp_pods p JOIN cartas_porte cp ON cp.id = p.cartaporte " &
                                    "WHERE cp.cliente = @p0 AND p.data >= @p1 AND p.url IS NOT NULL ORDER BY p.data", cliente, Data)
    End Function

    Public Function ListaAtualizacaoDACs(ByVal cliente As String, ByVal Data As Date) As List(Of ItemURL)
        Return LerLista(Of ItemURL)("SELECT cp.id, cp.cartaporte, cp.referenciacliente, d.url, d.data FROM cp_dacs d JOIN cartas_porte cp ON cp.id = d.id " &
                                    "WHERE cp.cliente = @p0 AND d.data >= @p1 AND d.url IS NOT NULL ORDER BY d.data", cliente, Data)
    End Function

    ' Notifications
    Public Function ListaPorNotificar(ByVal Cliente As String) As List(Of NotificacaoTracking)
        ' The LATERAL join picks each carta's latest state, with the highest id winning on equal
        ' times, and keeps it only if the carta was never notified or the state is newer than
        ' data_notificacao.
        Return LerLista(Of NotificacaoTracking)("SELECT cp.id, cp.cartaporte, cp.referenciacliente, cp.nomedestinatario, cp.emaildestinatario, e.estado, e.data " &
                                                "FROM cartas_porte cp JOIN LATERAL (SELECT * FROM cp_estados x WHERE x.serie = cp.serie AND x.carta_porte = cp.carta_porte ORDER BY x.data DESC, x.id DESC LIMIT 1) e ON true " &
                                                "WHERE cp.cliente = @p0 AND (cp.data_notificacao IS NULL OR e.data > cp.data_notificacao) ORDER BY e.data", Cliente)
    End Function

    Public Sub RegistarNotificacao(ByVal AWBs As List(Of Guid))
        ' Stores the latest state's time rather than now(), matching the comparison in
        ' ListaPorNotificar, so only a state newer than that time makes the carta due again.
        Executar("UPDATE cartas_porte cp SET data_notificacao = (SELECT max(e.data) FROM cp_estados e WHERE e.serie = cp.serie AND e.carta_porte = cp.carta_porte) WHERE cp.id = ANY(@p0)", AWBs.ToArray())
    End Sub

End Class
