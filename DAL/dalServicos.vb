''' <summary>
''' Service data and price tables: service rows, zones with their countries, package weight
''' brackets, per-client prices, and quotations built from them. Client tables share their database
''' tables with the general one and are told apart by cliente, where '' marks the general table. A
''' client's own rows apply only when cliente_servico_precos has a row for that service and client.
''' Writes that span several tables run inside EmTransacao. Cotar combines ZonaPais, the price
''' brackets, the fuel rate and ExtrasCotacao into one CotacaoValor per service.
''' </summary>
Public Class dalServicos
    Inherits dalBase

    ' The service's zone for the country @p0: the client's (@p1) own first, else the general one ('').
    Private Const ZonaPais As String = " JOIN LATERAL (SELECT zp.zona FROM zonas_paises zp WHERE zp.servico = s.servico AND zp.pais = @p0 AND zp.cliente IN (@p1, '') ORDER BY zp.cliente DESC LIMIT 1) z ON true"

    Public Shared Function GetInstance() As dalServicos
        Return New dalServicos()
    End Function

    Public Sub Inserir(umServico As clsServicos)
        InserirEntidade("servicos", umServico)
    End Sub

    Public Sub Alterar(umServico As clsServicos)
        AlterarEntidade("servicos", umServico, "Servico")
    End Sub

    Public Sub Eliminar(Servico As String)
        Executar("DELETE FROM servicos WHERE servico = @p0", Servico)
    End Sub

    Public Function Ficha(Servico As String) As clsServicos
        Return LerFicha(Of clsServicos)("SELECT * FROM servicos WHERE servico = @p0", Servico)
    End Function

    Public Function Lista() As List(Of clsServicos)
        Return LerLista(Of clsServicos)("SELECT * FROM servicos ORDER BY servico")
    End Function

    Public Function Lista(Empresa As String) As List(Of clsServicos)
        Return LerLista(Of clsServicos)("SELECT * FROM servicos WHERE empresa = @p0 ORDER BY servico", Empresa)
    End Function

    Public Function Lista_2() As List(Of clsServicos)
        Return LerLista(Of clsServicos)("SELECT * FROM servicos ORDER BY descricao, servico")
    End Function

    Public Function Lista(Pagina As Short, Tamanho As Short, Campo_Ordenacao As String, Ordem As Boolean, Pesquisa_Campo As String, Pesquisa_Texto As String, Pesquisa_Condicao As String) As clsJQLista
        ' Paging, sorting and search come from dalJQLista on the servicos table, with servico as
        ' the tie-breaking key.
        Return dalJQLista.GetInstance().Lista("servicos", "servico", Pagina, Tamanho, Campo_Ordenacao, Ordem, Pesquisa_Campo, Pesquisa_Texto, Pesquisa_Condicao)
    End Function

    Public Function ListaAtivos() As List(Of clsServicos)
        Return LerLista(Of clsServicos)("SELECT * FROM servicos WHERE ativo ORDER BY servico")
    End Function

    Public Function ListaAtivosETiposDeVolumes() As List(Of clsServicos)
        Dim l = ListaAtivos()
        For Each s In l
            ' Only the general ('') extra volume types are loaded, with one query per active
            ' service.
            s.TiposVolumesExtras = LerServicoCliente(Of ServicoTipoVolumeExtra)("servico_tipos_volume_extra", s.Servico, "")
        Next
        Return l
    End Function

    Public Function Pesquisa_Nome(Servico As String) As clsSimples
        Return LerFicha(Of clsSimples)("SELECT servico AS codigo, descricao FROM servicos WHERE servico = @p0", Servico)
    End Function

    Public Function getServicosTaxas() As List(Of clsSimples)
        Return LerLista(Of clsSimples)("SELECT servico AS codigo, descricao FROM servicos WHERE ativo ORDER BY servico")
    End Function

    Public Function getModosFaturacao() As List(Of ModoFaturacao)
        Return LerLista(Of ModoFaturacao)("SELECT * FROM modos_faturacao ORDER BY codigo")
    End Function

    Public Function getCustosAdicionais() As List(Of ServicoCustoAdicional)
        Return LerLista(Of ServicoCustoAdicional)("SELECT * FROM custos_adicionais ORDER BY custoadicional")
    End Function

    Public Function getVolumetriaServico(codigo As String, servico As String) As List(Of clsVolumetriaServico)
        ' The conversion is the client's cliente_servico_precos value when set, else the
        ' service's. An empty or Nothing servico lists every service, otherwise just that one; @p0
        ' is echoed back as each row's cliente.
        Return LerLista(Of clsVolumetriaServico)("SELECT @p0::text AS cliente, s.servico, COALESCE(h.conversao, s.conversao) AS conversao FROM servicos s LEFT JOIN cliente_servico_precos h ON h.servico = s.servico AND h.cliente = @p0 WHERE COALESCE(@p1, '') IN ('', s.servico) ORDER BY s.servico", codigo, servico)
    End Function

    Public Sub UpdateValorVolumetria(valor As Decimal, carta_porte As String, peso As Decimal)
        ' Parameter order differs from the SQL text: @p0 is valor, @p1 the carta_porte key and @p2
        ' the weight.
        Executar("UPDATE cartas_porte SET volumetria = @p0, total_kgs = @p2 WHERE cartaporte = @p1", valor, carta_porte, peso)
    End Sub

    ' The weight is shared evenly among the note's parcels.
    Public Sub UpdateValorPesoCPPacotes(serie As String, carta_porte As String, peso As Decimal)
        ' Example: peso 10 over three parcels of the note sets each one to round(10/3, 3) = 3.333.
        ' carta_porte is cast to int in SQL, so non-numeric text fails there.
        Executar("UPDATE cp_pacotes SET peso = round(@p2 / (SELECT count(*) FROM cp_pacotes WHERE serie = @p0 AND carta_porte = @p1::int), 3) WHERE serie = @p0 AND carta_porte = @p1::int", serie, carta_porte, peso)
    End Sub

    Public Function Servico_Pais(Pais As String, Cliente As String) As DataTable
        ' tabelageral is true when the client has no cliente_servico_precos row for the service; a
        ' Nothing client is sent as ''.
        Return Tabela("SELECT s.servico, s.descricao, z.zona, NOT EXISTS (SELECT 1 FROM cliente_servico_precos h WHERE h.servico = s.servico AND h.cliente = @p1) AS tabelageral FROM servicos s" & ZonaPais & " WHERE s.ativo ORDER BY s.servico", Pais, If(Cliente, ""))
    End Function

    Public Function ServicosPaisCodigoPostal(PaisOrigem As String, PaisDestino As String, Cliente As String, CodigoPostalOrigem As String, CodigoPostalDestino As String, ServicoAtual As String) As List(Of clsServicos)
        ' ServicoAtual is listed even when inactive or without a zone for the destination, so a
        ' choice already made still appears. Other services must be active and have a zone for
        ' PaisDestino, either for the client or in general.
        Return LerLista(Of clsServicos)("SELECT s.* FROM servicos s WHERE s.servico = @p2 OR (s.ativo AND EXISTS (SELECT 1 FROM zonas_paises zp WHERE zp.servico = s.servico AND zp.pais = @p0 AND zp.cliente IN (@p1, ''))) ORDER BY s.servico", PaisDestino, If(Cliente, ""), ServicoAtual)
    End Function

    Public Function getServicoClientesZonas(servico As String) As List(Of clsZona_Clientes)
        Return LerLista(Of clsZona_Clientes)("SELECT * FROM zona_clientes WHERE servico = @p0 ORDER BY cliente, zona", servico)
    End Function

    ' Countries go to zonas_paises (general, cliente ''), weights to pesos; saving a known key replaces it.
    Public Sub GravarServicoZona(r As ServicoZona)
        EmTransacao(Sub()
            ' A known key first drops the old zone row with its general countries, so saving under
            ' a new zone name does not leave the old zone behind.
            If r.ServicoZona > 0 Then deleteServicoZona(r.ServicoZona)
            ' The upsert on (servico, zona) returns the id of the new or existing row, which is
            ' written back to r.
            r.ServicoZona = CLng(Valor("INSERT INTO servico_zonas (servico, zona, tipo) VALUES (@p0, @p1, @p2) ON CONFLICT (servico, zona) DO UPDATE SET tipo = EXCLUDED.tipo RETURNING servicozona", r.Servico, r.Zona, r.Tipo))
            Executar("DELETE FROM zonas_paises WHERE servico = @p0 AND zona = @p1 AND cliente = ''", r.Servico, r.Zona)
            For Each p In r.Paises
                ' The conflict key has no zona, so a country already in another zone of this
                ' service moves to this one.
                Executar("INSERT INTO zonas_paises (servico, pais, zona) VALUES (@p0, @p1, @p2) ON CONFLICT (servico, pais, cliente) DO UPDATE SET zona = EXCLUDED.zona", r.Servico, p.Pais, r.Zona)
            Next
        End Sub)
    End Sub

    Public Sub deleteServicoZona(ServicoZona As Long)
        ' One statement deletes the zone row and, through the CTE's RETURNING, the general country
        ' rows of the same service and zone; client rows in zonas_paises are kept. An unknown id
        ' deletes nothing.
        Executar("WITH sz AS (DELETE FROM servico_zonas WHERE servicozona = @p0 RETURNING *) DELETE FROM zonas_paises zp USING sz WHERE zp.servico = sz.servico AND zp.zona = sz.zona AND zp.cliente = ''", ServicoZona)
    End Sub

    Public Sub GravarServicoPacotePesos(r As ServicoPacotesPesos)
        EmTransacao(Sub()
            If r.ServicoPacote > 0 Then deleteServicoPacote(r.ServicoPacote)
            ' The no-op update of pacote on conflict makes RETURNING yield the existing row's id
            ' as well; DO NOTHING would return no row.
            r.ServicoPacote = CLng(Valor("INSERT INTO servico_pacotes_pesos (servico, pacote) VALUES (@p0, @p1) ON CONFLICT (servico, pacote) DO UPDATE SET pacote = EXCLUDED.pacote RETURNING servicopacote", r.Servico, r.Pacote))
            Executar("DELETE FROM pesos WHERE servico = @p0 AND pacote = @p1", r.Servico, r.Pacote)
            For Each p In r.Pesos
                ' The brackets are replaced wholesale, and DO NOTHING drops weights repeated in
                ' r.Pesos.
                Executar("INSERT INTO pesos (servico, pacote, peso) VALUES (@p0, @p1, @p2) ON CONFLICT DO NOTHING", r.Servico, r.Pacote, p)
            Next
        End Sub)
    End Sub

    Public Sub deleteServicoPacote(ServicoPacote As Long)
        Executar("WITH sp AS (DELETE FROM servico_pacotes_pesos WHERE servicopacote = @p0 RETURNING *) DELETE FROM pesos p USING sp WHERE p.servico = sp.servico AND p.pacote = sp.pacote", ServicoPacote)
    End Sub

    Public Sub GravarServicoTipoVolumeExtra(r As ServicoTipoVolumeExtra)
        ' A Nothing client is stored as '', which makes it a general row.
        Executar("INSERT INTO servico_tipos_volume_extra (servico, cliente, pacote, valor) VALUES (@p0, @p1, @p2, @p3) ON CONFLICT (servico, cliente, pacote) DO UPDATE SET valor = EXCLUDED.valor", r.Servico, If(r.Cliente, ""), r.Pacote, r.Valor)
    End Sub

    Public Sub EliminarServicoTipoVolumeExtra(r As ServicoTipoVolumeExtra)
        Executar("DELETE FROM servico_tipos_volume_extra WHERE servico = @p0 AND cliente = @p1 AND pacote = @p2", r.Servico, If(r.Cliente, ""), r.Pacote)
    End Sub

    ''' <summary>
    ''' tabela and ordem go into the SQL as text, so only the fixed table and column names used in
    ''' this class are passed.
    ''' </summary>
    Private Shared Function LerServicoCliente(Of T As New)(tabela As String, Servico As String, Cliente As String, Optional ordem As String = "pacote") As List(Of T)
        Return LerLista(Of T)("SELECT * FROM " & tabela & " WHERE servico = @p0 AND cliente = @p1 ORDER BY " & ordem, Servico, Cliente)
    End Function

    ' The table in use: the client's own where it has one (a row in cliente_servico_precos), else the general one ('').
    Public Function getServicoPesosECustosAdicionais(Servico As String, Cliente As String) As ClienteServicoPrecos
        ' t is the client's code when cliente_servico_precos has its row, else ''. Example: client
        ' C1 with no row gives t '', so every price list below comes from the general table while
        ' r.Cliente still says C1.
        Dim t = If(CStr(Valor("SELECT cliente FROM cliente_servico_precos WHERE servico = @p0 AND cliente = @p1", Servico, If(Cliente, ""))), "")
        ' The LEFT JOIN keeps the service when table t has no header, leaving the header fields
        ' empty; Nothing is returned only when the service itself does not exist.
        Dim r = LerFicha(Of ClienteServicoPrecos)("SELECT s.servico, s.descricao, h.modofaturacao, h.desconto, h.conversao FROM servicos s LEFT JOIN cliente_servico_precos h ON h.servico = s.servico AND h.cliente = @p1 WHERE s.servico = @p0", Servico, t)
        If r Is Nothing Then Return Nothing
        r.Cliente = If(Cliente, "")
        r.TabelaGeral = (t = "")
        r.Zonas = LerLista(Of ServicoZona)("SELECT * FROM servico_zonas WHERE servico = @p0 ORDER BY zona", Servico)
        For Each z In r.Zonas
            ' Zones, their countries and the weight brackets are shared by all clients, so they
            ' are read without t, and countries come only from general rows.
            z.Paises = LerLista(Of clsPaises)("SELECT pais FROM zonas_paises WHERE servico = @p0 AND zona = @p1 AND cliente = '' ORDER BY pais", Servico, z.Zona)
        Next
        r.PacotesPesos = LerLista(Of ServicoPacotesPesos)("SELECT * FROM servico_pacotes_pesos WHERE servico = @p0 ORDER BY pacote", Servico)
        For Each p In r.PacotesPesos
            p.Pesos = Coluna(Of Decimal)("SELECT peso FROM pesos WHERE servico = @p0 AND pacote = @p1 ORDER BY peso", Servico, p.Pacote)
        Next
        r.Precos = LerServicoCliente(Of clsZonas_Precos)("zonas_precos", Servico, t, "zona, pacote, peso")
        r.PrecosKG = LerServicoCliente(Of clsZona_Preco_KG)("zona_preco_kg", Servico, t, "zona, pacote")
        ' Every additional cost is listed, with 0 where table t has no value for it.
        r.CustosAdicionais = LerLista(Of ServicoCustoAdicional)("SELECT c.*, COALESCE(v.valor, 0) AS valor FROM custos_adicionais c LEFT JOIN servico_custos_adicionais v ON v.custoadicional = c.custoadicional AND v.servico = @p0 AND v.cliente = @p1 ORDER BY 1", Servico, t)
        r.TiposVolumesExtras = LerServicoCliente(Of ServicoTipoVolumeExtra)("servico_tipos_volume_extra", Servico, t)
        Return r
    End Function

    Public Sub gravarServicoClientePesosECustosAdicionaisPrecos(r As ClienteServicoPrecos, Operador As String)
        Dim s = r.Servico, c = If(r.Cliente, "")
        ' Each table is replaced for this service and client; a Nothing collection leaves its
        ' table as it is, while an empty one clears it. The header row is rebuilt from r's billing
        ' mode, discount and conversion plus Operador.
        EmTransacao(Sub()
            Substituir("cliente_servico_precos", s, c, {New With {.Servico = s, .Cliente = c, r.ModoFaturacao, r.Desconto, r.Conversao, Operador}})
            Substituir("zonas_precos", s, c, r.Precos?.Select(Function(p) New With {.Servico = s, .Cliente = c, p.Zona, p.Pacote, p.Peso, p.Preco}))
            Substituir("zona_preco_kg", s, c, r.PrecosKG?.Select(Function(p) New With {.Servico = s, .Cliente = c, p.Zona, p.Pacote, p.Preco}))
            Substituir("servico_custos_adicionais", s, c, r.CustosAdicionais?.Select(Function(p) New With {.Servico = s, .Cliente = c, p.CustoAdicional, p.Valor, Operador}))
            Substituir("servico_tipos_volume_extra", s, c, r.TiposVolumesExtras?.Select(Function(p) New With {.Servico = s, .Cliente = c, p.Pacote, p.Valor}))
        End Sub)
    End Sub

    ''' <summary>
    ''' Deletes every row of the table for the service and client, then inserts the given rows;
    ''' Nothing leaves the table unchanged.
    ''' </summary>
    Private Shared Sub Substituir(tabela As String, s As String, c As String, linhas As IEnumerable(Of Object))
        If linhas Is Nothing Then Return
        Executar("DELETE FROM " & tabela & " WHERE servico = @p0 AND cliente = @p1", s, c)
        For Each l In linhas
            InserirEntidade(tabela, l)
        Next
    End Sub

    Friend Shared Sub ApagarTabela(Cliente As String, Servico As String)
        EmTransacao(Sub()
            For Each t In {"zonas_precos", "zona_preco_kg", "servico_custos_adicionais", "servico_tipos_volume_extra", "cliente_servico_precos"}
                ' Passing an empty sequence makes Substituir only delete, so the pair's rows are
                ' removed from all five tables, cliente_servico_precos last.
                Substituir(t, Servico, If(Cliente, ""), {})
            Next
        End Sub)
    End Sub

    Public Sub AlterarCustoAdicionalValorTodosClientes(Servico As String, CustoAdicional As String, Valor As Decimal, Operador As String)
        ' Writes the value for every client that has a cliente_servico_precos row for the service,
        ' inserting or overwriting both value and operator.
        Executar("INSERT INTO servico_custos_adicionais (servico, cliente, custoadicional, valor, operador) SELECT @p0, cliente, @p1, @p2, @p3 FROM cliente_servico_precos WHERE servico = @p0 ON CONFLICT (servico, cliente, custoadicional) DO UPDATE SET valor = EXCLUDED.valor, operador = EXCLUDED.operador", Servico, CustoAdicional, Valor, Operador)
    End Sub

    ' Prices of the service's zones of type I take PercentagemImportacao, the others PercentagemExportacao.
    Public Sub CopiarTabelas(ClienteOrigem As String, ClienteDestino As String, Servicos As List(Of String), EliminarTabelas As Boolean, PercentagemImportacao As Decimal, PercentagemExportacao As Decimal, TiposVolumesExtras As Boolean, CustosAdicionais As Boolean, Pesos As Boolean, PesosAdicionais As Boolean, Desconto As Boolean)
        Dim o = If(ClienteOrigem, ""), d = If(ClienteDestino, "")
        Dim preco = "round(preco * (1 + (CASE WHEN (SELECT sz.tipo FROM servico_zonas sz WHERE sz.servico = t.servico AND sz.zona = t.zona) = 'I' THEN @p3 ELSE @p4 END) / 100), 2)"
        Dim copia = Sub(s As String, tabela As String, chave As String, coluna As String, valor As String)
                        ' Copies the origin rows of service s into the destination, overwriting
                        ' only the value column on matching keys. Destination rows whose keys the
                        ' origin lacks stay unless EliminarTabelas cleared them. Both percentages
                        ' are always bound as @p3 and @p4, even when valor does not use them.
                        Executar(String.Format("INSERT INTO {0} (servico, cliente, {1}, {2}) SELECT servico, @p1, {1}, {3} FROM {0} t WHERE cliente = @p0 AND servico = @p2 ON CONFLICT (servico, cliente, {1}) DO UPDATE SET {2} = EXCLUDED.{2}", tabela, chave, coluna, valor), o, d, s, PercentagemImportacao, PercentagemExportacao)
                    End Sub
        For Each s In Servicos
            EmTransacao(Sub()
                If EliminarTabelas Then ApagarTabela(d, s)
                ' The header row is created first, so from then on the destination's own tables
                ' are chosen over the general ones.
                Executar("INSERT INTO cliente_servico_precos (cliente, servico) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", d, s)
                ' Billing mode and conversion are always copied, the discount only when Desconto
                ' is True; with no origin header the update matches nothing.
                Executar("UPDATE cliente_servico_precos c SET modofaturacao = t.modofaturacao, conversao = t.conversao, desconto = CASE WHEN @p3 THEN t.desconto ELSE c.desconto END FROM cliente_servico_precos t WHERE t.cliente = @p0 AND t.servico = @p2 AND c.cliente = @p1 AND c.servico = @p2", o, d, s, Desconto)
                If Pesos Then copia(s, "zonas_precos", "zona, pacote, peso", "preco", preco)
                If PesosAdicionais Then copia(s, "zona_preco_kg", "zona, pacote", "preco", preco)
                If CustosAdicionais Then copia(s, "servico_custos_adicionais", "custoadicional", "valor", "valor")
                If TiposVolumesExtras Then copia(s, "servico_tipos_volume_extra", "pacote", "valor", "valor")
            End Sub)
        Next
    End Sub

    Public Function getEmpresaClienteTabelaPrecos(Cliente As String, Servicos As List(Of String), Tipo As String) As List(Of EmpresaClienteServicoPrecos)
        ' Bracket prices and per-kilo prices are merged, the per-kilo ones with a NULL peso. Each
        ' service takes the client's table when it has a header row, else the general one. An
        ' empty or Nothing Tipo keeps every zone type, while a given Tipo also drops zones that
        ' have no servico_zonas row.
        Return LerLista(Of EmpresaClienteServicoPrecos)("WITH t AS (SELECT servico, zona, cliente, pacote, peso, preco FROM zonas_precos UNION ALL SELECT servico, zona, cliente, pacote, NULL, preco FROM zona_preco_kg) " &
            "SELECT s.empresa, @p0::text AS cliente, t.servico, t.zona, sz.tipo, t.pacote, t.peso, t.preco FROM t JOIN servicos s ON s.servico = t.servico LEFT JOIN servico_zonas sz ON sz.servico = t.servico AND sz.zona = t.zona " &
            "WHERE t.servico = ANY(@p1) AND t.cliente = (SELECT COALESCE(max(h.cliente), '') FROM cliente_servico_precos h WHERE h.servico = t.servico AND h.cliente = @p0) AND COALESCE(@p2, '') IN ('', sz.tipo) ORDER BY 3, 4, 6, 7",
            If(Cliente, ""), Servicos.ToArray(), Tipo)
    End Function

    Public Function ver_Precos(Cliente As String, Pais As String, Tipo_Pacote As String, Peso As Decimal, comprimento As Decimal, largura As Decimal, altura As Decimal, Volumes As Integer) As DataTable
        ' The table gets one column per CotacaoValor property except Extras, and null values go in
        ' as DBNull. Cotar gets no Pedido here, so no extras are priced.
        Dim props = GetType(CotacaoValor).GetProperties().Where(Function(p) p.Name <> "Extras").ToList()
        Dim dt As New DataTable()
        props.ForEach(Sub(p) dt.Columns.Add(p.Name, p.PropertyType))
        For Each c In Cotar(Cliente, Pais, Tipo_Pacote, Peso, comprimento, largura, altura, Volumes, Nothing)
            dt.Rows.Add(props.Select(Function(p) If(p.GetValue(c), DBNull.Value)).ToArray())
        Next
        Return dt
    End Function

    ' The price rule (ver_Precos and PedirCotacao): each active service with a zone for the destination country
    ' (ZonaPais) is priced from the client's own table where it has one, else the general table; a volume's
    ' chargeable weight is the larger of its real weight and its volume times the table's conversion (else the
    ' service's); mode V prices each volume, any other the total; the price is the first weight bracket at or
    ' above that weight (past the last, plus the per-kilo price for each kilo more), less the table's discount;
    ' the fuel surcharge is the service's rate of the month (dated its first day, else the latest before); the extra costs
    ' the table has for the options asked for (COD and insurance as a percentage of their amount) add to the total.
    Friend Shared Function Cotar(Cliente As String, Pais As String, Pacote As String, Peso As Decimal, C As Decimal, L As Decimal, A As Decimal, Volumes As Integer, Pedido As PedidoCotacao) As List(Of CotacaoValor)
        Volumes = Math.Max(Volumes, 1)
        Dim lista As New List(Of CotacaoValor)
        ' One row per active service that has a zone for Pais. With no table header the mode falls
        ' back to 'P', the discount to 0 and the conversion to the service's own.
        For Each s As DataRow In Tabela("SELECT s.servico, z.zona, COALESCE(h.cliente, '') AS tabela, COALESCE(h.modofaturacao, 'P') AS modo, COALESCE(h.desconto, 0) AS desconto, COALESCE(h.conversao, s.conversao) AS conversao, " &
                "COALESCE((SELECT t.taxa FROM taxas_combustivel t WHERE t.servico = s.servico AND t.data <= date_trunc('month', current_date) ORDER BY t.data DESC LIMIT 1), 0) AS taxa FROM servicos s" & ZonaPais &
                " LEFT JOIN LATERAL (SELECT * FROM cliente_servico_precos c WHERE c.servico = s.servico AND c.cliente IN (@p1, '') ORDER BY c.cliente DESC LIMIT 1) h ON true WHERE s.ativo ORDER BY 1", Pais, If(Cliente, "")).Rows
            Dim servico = CStr(s("servico")), zona = CStr(s("zona")), t = CStr(s("tabela"))
            ' TabelaGeral holds "*" when the general table was used and "" for a client table.
            Dim cot As New CotacaoValor With {.Servico = servico, .ModoFaturacao = s("modo"), .TabelaGeral = If(t = "", "*", ""), .Extras = New List(Of Extras)}
            lista.Add(cot)
            ' Example with brackets 1, 5 and 10 at prices 5, 8 and 12 and a per-kilo price of 1.5:
            ' w 3 takes the 5 bracket and costs 8, while w 12.3 is past the last bracket and costs
            ' 12 + ceil(2.3) * 1.5 = 16.50. With no bracket reached and no zona_preco_kg row the
            ' result is Nothing.
            Dim preco = Function(w As Decimal) Valor("SELECT COALESCE((SELECT preco FROM zonas_precos WHERE servico = @p0 AND zona = @p1 AND cliente = @p2 AND pacote = @p3 AND peso >= @p4 ORDER BY peso LIMIT 1), " &
                "(SELECT p.preco + ceil(@p4 - p.peso) * k.preco FROM zonas_precos p JOIN zona_preco_kg k USING (servico, zona, cliente, pacote) WHERE servico = @p0 AND zona = @p1 AND cliente = @p2 AND pacote = @p3 ORDER BY p.peso DESC LIMIT 1))", servico, zona, t, Pacote, w)
            ' Example: C * L * A = 0.024 with conversao 200 gives 4.8, which beats a real weight
            ' of 3.
            Dim pesoVolume = Math.Max(Peso, C * L * A * CDec(s("conversao")))
            ' Example with two volumes of 4.8: mode V prices 4.8 and multiplies by 2 below, while
            ' any other mode prices 9.6 once.
            Dim v = If(s("modo") = "V", preco(pesoVolume), preco(pesoVolume * Volumes))
            ' A service with no price stays in the list with only Erros filled in.
            If v Is Nothing Then
                cot.Erros = "Sem preço para " & (pesoVolume * Volumes) & " kg na zona " & zona
                Continue For
            End If
            ' Example: v 16.50 with desconto 10 gives 14.85; a fuel rate of 12 then adds 1.78.
            cot.Valor = Math.Round(CDec(v) * If(s("modo") = "V", Volumes, 1) * (1 - CDec(s("desconto")) / 100), 2)
            cot.TaxaCombustivel = Math.Round(cot.Valor * CDec(s("taxa")) / 100, 2)
            cot.ValorFinal = cot.Valor + cot.TaxaCombustivel
            cot.Extras = ExtrasCotacao(servico, t, Pedido)
            cot.ValorTotal = cot.ValorFinal + cot.Extras.Sum(Function(e) e.ValorFinal)
        Next
        Return lista
    End Function

    ''' <summary>
    ''' Each of the six options is kept only when its flag in p is set and table t has a
    ''' servico_custos_adicionais value for it. A percentage extra charges its value as a percentage
    ''' of the base, so 2 on a SEGURO amount of 500 gives 10.00. The other four options carry a base
    ''' of 0, so only a flat value charges them anything. No PedidoCotacao means no extras.
    ''' </summary>
    Private Shared Function ExtrasCotacao(Servico As String, t As String, p As PedidoCotacao) As List(Of Extras)
        If p Is Nothing Then Return New List(Of Extras)
        Return LerLista(Of Extras)("SELECT c.custoadicional AS extra, c.descricao, v.valor, CASE WHEN c.percentagem THEN round(v.valor * b.base / 100, 2) ELSE v.valor END AS valorfinal " &
            "FROM (VALUES ('COD', @p2, @p3), ('SEGURO', @p4, @p5), ('DAC', @p6, 0), ('PARTICULARES', @p7, 0), ('ENTREGA_SABADO', @p8, 0), ('SAIDA_SABADO', @p9, 0)) b(extra, pedido, base) " &
            "JOIN custos_adicionais c ON c.custoadicional = b.extra JOIN servico_custos_adicionais v ON v.custoadicional = b.extra AND v.servico = @p0 AND v.cliente = @p1 WHERE b.pedido ORDER BY 1",
            Servico, t, p.COD, p.CODValor, p.Seguro, p.SeguroValor, p.DAC, p.EntregaParticulares, p.EntregaSabado, p.SaidaSabado)
    End Function

End Class
