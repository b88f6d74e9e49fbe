Imports System.Reflection

Partial Public Class dalCartas_Porte
    Inherits dalBase

    ''' <summary>
    ''' Series prefix for every number allocated here. It keys the counter row in the series table
    ''' and is put in front of the counter value to form the printed number, so counter 42 gives
    ''' "CP42".
    ''' </summary>
    Private Const SerieCartaPorte As String = "CP"
    ''' <summary>
    ''' Column list shared by the label, summary and delivery queries. It has no FROM, so each
    ''' caller appends its own FROM and joins; the delivery query first adds extra columns.
    ''' </summary>
    Private Const Etiqueta As String = "SELECT c.id, c.cartaporte, c.num_carta_porte_ext, c.empresa_externa, c.servico, c.data, c.cliente, c.nomeremetente, c.morada1remetente, c.codigopostalremetente, c.cidaderemetente, c.paisremetente, " &
        "c.nomedestinatario, c.para, c.morada1destinatario, c.morada2destinatario, c.codigopostaldestinatario, c.cidadedestinatario, c.paisdestinatario, c.telefonedestinatario, c.referenciacliente, c.valor, c.filialdestino, c.total_pacotes, c.total_kgs"
    ''' <summary>
    ''' Builds one row per package. The inner join on series and number drops notes with no
    ''' packages. The left join keeps packages that have no stored label, and their etiqueta_ext
    ''' comes back null. It ends in WHERE, so callers append only conditions and ORDER BY.
    ''' </summary>
    Private Const EtiquetaPacotes As String = Etiqueta & ", p.id_pacote, p.peso, p.barcode, e.carta_porte_ext AS etiqueta_ext FROM cartas_porte c JOIN cp_pacotes p ON p.serie = c.serie AND p.carta_porte = c.carta_porte " &
        "LEFT JOIN etiquetas e ON e.carta_porte = c.id AND e.pacote = p.id_pacote WHERE "
    ''' <summary>
    ''' Lighter column set for history and open-note lists. It ends in WHERE, so callers append the
    ''' filter and ORDER BY.
    ''' </summary>
    Private Const Historicos As String = "SELECT id, cartaporte, data, estado, cliente, servico, nomedestinatario, cidadedestinatario, paisdestinatario, referenciacliente, total_pacotes, total_kgs, num_carta_porte_ext FROM cartas_porte WHERE "

    ''' <summary>
    ''' Returns a new instance on every call, and the class keeps no instance state between calls.
    ''' </summary>
    Public Shared Function GetInstance() As dalCartas_Porte
        Return New dalCartas_Porte()
    End Function

    ''' <summary>
    ''' Appends an audit row keyed by the note's uuid. ID is turned into text and cast to uuid in
    ''' SQL, so a Guid, a string or a value read back from the database are all accepted. Text that
    ''' is not a valid uuid fails in the database.
    ''' </summary>
    Private Shared Sub Log(ByVal ID As Object, ByVal Operador As String, ByVal Descricao As String)
        Executar("INSERT INTO cartas_porte_logs (carta_porte, operador, descricao) VALUES (@p0::uuid, @p1, @p2)", ID.ToString(), Operador, Descricao)
    End Sub

    ''' <summary>
    ''' Sets the current state on the main row, then appends a history row to cp_estados. When no
    ''' row matches the series and number, it throws before any history is written. It opens no
    ''' transaction itself; every caller here wraps it in EmTransacao so both writes are grouped.
    ''' </summary>
    Private Shared Sub Estado(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal umEstado As String, ByVal Observacoes As String, ByVal Operador As String, ByVal Data As Date)
        If Executar("UPDATE cartas_porte SET estado = @p2 WHERE carta_porte = @p0 AND serie = @p1", Carta_Porte, Serie, umEstado) = 0 Then Throw New Exception("A carta de porte não foi encontrada.")
        dalCP_Estados.GetInstance().Inserir(New clsCP_Estados With {.Carta_Porte = Carta_Porte, .Serie = Serie, .Estado = umEstado, .Observacoes = Observacoes, .Operador = Operador, .Data = Data})
    End Sub

    ''' <summary>
    ''' Attaches the package list. Nothing passes straight through, so it can wrap a LerFicha result
    ''' that found no row.
    ''' </summary>
    Private Shared Function ComPacotes(ByVal umaCarta_Porte As clsCartas_Porte) As clsCartas_Porte
        If umaCarta_Porte IsNot Nothing Then umaCarta_Porte.Pacotes = dalCP_Pacotes.GetInstance().Lista(umaCarta_Porte.Carta_Porte, umaCarta_Porte.Serie)
        Return umaCarta_Porte
    End Function

    ''' <summary>
    ''' Replaces packages wholesale rather than comparing them. It deletes the stored packages, then
    ''' inserts the in-memory list, stamping each one with the parent's number and series so the
    ''' keys match the delete. Pacotes must not be Nothing; Inserir defaults it and Alterar checks
    ''' it first.
    ''' </summary>
    Private Shared Sub InserirPacotes(ByVal umaCarta_Porte As clsCartas_Porte)
        Executar("DELETE FROM cp_pacotes WHERE carta_porte = @p0 AND serie = @p1", umaCarta_Porte.Carta_Porte, umaCarta_Porte.Serie)
        For Each p In umaCarta_Porte.Pacotes
            p.Carta_Porte = umaCarta_Porte.Carta_Porte
            p.Serie = umaCarta_Porte.Serie
            InserirEntidade("cp_pacotes", p)
        Next
    End Sub

    ''' <summary>
    ''' Duplicate-number check. It is skipped when Serie is empty. If a row already has the same
    ''' series and number, it throws unless that row's id text equals the object's ID, so
    ''' re-checking an already saved note passes.
    ''' </summary>
    Public Sub Validar(ByVal umaCarta_Porte As clsCartas_Porte)
        If String.IsNullOrEmpty(umaCarta_Porte.Serie) Then Return
        Dim existente = Valor("SELECT id::text FROM cartas_porte WHERE serie = @p0 AND carta_porte = @p1", umaCarta_Porte.Serie, umaCarta_Porte.Carta_Porte)
        If existente IsNot Nothing AndAlso CStr(existente) <> umaCarta_Porte.ID Then Throw New Exception("A carta de porte " & umaCarta_Porte.Serie & umaCarta_Porte.Carta_Porte & " já existe.")
    End Sub

    ''' <summary>
    ''' Allocates the next number. The insert creates the counter row at 0 the first time and does
    ''' nothing afterwards. The UPDATE … RETURNING then increments and reads the counter in one
    ''' statement, so concurrent callers each get a different value. For example, counter 41 becomes
    ''' 42 and the note gets Serie "CP", number 42 and CartaPorte "CP42".
    ''' </summary>
    Public Sub getNextNumber(ByVal umaCarta_Porte As clsCartas_Porte)
        Executar("INSERT INTO series (serie, descricao, numero) VALUES (@p0, 'Cartas de porte', 0) ON CONFLICT (serie) DO NOTHING", SerieCartaPorte)
        umaCarta_Porte.Carta_Porte = CInt(Valor("UPDATE series SET numero = numero + 1 WHERE serie = @p0 RETURNING numero", SerieCartaPorte))
        umaCarta_Porte.Serie = SerieCartaPorte
        umaCarta_Porte.CartaPorte = umaCarta_Porte.Serie & umaCarta_Porte.Carta_Porte
    End Sub

    ''' <summary>
    ''' Preview only: it reads the counter without incrementing it, so the shown value can differ
    ''' from what getNextNumber later assigns. A missing counter row counts as 0 and gives "CP1".
    ''' </summary>
    Public Function ProximoNumero() As String
        Return SerieCartaPorte & (CInt(If(Valor("SELECT numero FROM series WHERE serie = @p0", SerieCartaPorte), 0)) + 1)
    End Function

    ''' <summary>
    ''' Picks the destination branch from the internal postcode table. When several rows share the
    ''' postcode, the descending ORDER BY on a boolean puts the row whose locality matches the
    ''' destination city (case-insensitive) first. With no such row, any row for that postcode is
    ''' taken.
    ''' </summary>
    Public Sub getFilial(ByVal umaCarta_Porte As clsCartas_Porte)
        umaCarta_Porte.FilialDestino = CStr(Valor("SELECT filial FROM codigos_postais_internos WHERE codigopostal = @p0 ORDER BY upper(localidade) = upper(@p1) DESC LIMIT 1",
                                                  umaCarta_Porte.CodigoPostalDestinatario, umaCarta_Porte.CidadeDestinatario))
    End Sub

    ''' <summary>
    ''' Creation runs inside one EmTransacao call, in this order: numbering, duplicate check,
    ''' defaults, main row, packages, then the first state entry.
    ''' </summary>
    Public Sub Inserir(ByVal umaCarta_Porte As clsCartas_Porte)
        EmTransacao(Sub()
                        ' Only a note without a series gets an allocated number. A note arriving
                        ' with series and number keeps them and relies on Validar for uniqueness.
                        If String.IsNullOrEmpty(umaCarta_Porte.Serie) Then getNextNumber(umaCarta_Porte)
                        Validar(umaCarta_Porte)
                        ' The printed number defaults to series plus number, so "CP" and 42 give
                        ' "CP42".
                        If String.IsNullOrEmpty(umaCarta_Porte.CartaPorte) Then umaCarta_Porte.CartaPorte = umaCarta_Porte.Serie & umaCarta_Porte.Carta_Porte
                        ' InserirPacotes loops over Pacotes, so an empty list is needed here; it
                        ' still clears any package rows left under this series and number.
                        If umaCarta_Porte.Pacotes Is Nothing Then umaCarta_Porte.Pacotes = New List(Of clsCP_Pacotes)
                        ' Date.MinValue is the default of an unset Date, so an unset date becomes
                        ' the current time.
                        If umaCarta_Porte.Data = Date.MinValue Then umaCarta_Porte.Data = Now
                        If String.IsNullOrEmpty(umaCarta_Porte.Estado) Then umaCarta_Porte.Estado = "Aberta"
                        ' ID is cleared, then set as text from the "id" column of the record
                        ' InserirEntidade returns. Log and Ficha(ID) later use that text form.
                        umaCarta_Porte.ID = Nothing
                        umaCarta_Porte.ID = InserirEntidade("cartas_porte", umaCarta_Porte)("id").ToString()
                        InserirPacotes(umaCarta_Porte)
                        ' The first history entry copies the note's initial state and date, with
                        ' the creating user as operator, so the state history starts at creation.
                        dalCP_Estados.GetInstance().Inserir(New clsCP_Estados With {.Carta_Porte = umaCarta_Porte.Carta_Porte, .Serie = umaCarta_Porte.Serie, .Estado = umaCarta_Porte.Estado, .Operador = umaCarta_Porte.Utilizador, .Data = umaCarta_Porte.Data})
                    End Sub)
    End Sub

    ''' <summary>
    ''' Updates by series and number, building the SET list by reflection. It takes each public
    ''' instance property whose lowercased name is a cartas_porte column, leaving out id, serie,
    ''' carta_porte and data, which never change here. The matching assumes the column names come
    ''' back lowercase.
    ''' </summary>
    Public Sub Alterar(ByVal umaCarta_Porte As clsCartas_Porte, ByVal Operador As String)
        Dim chaves = {"id", "serie", "carta_porte", "data"}
        Dim cols = Colunas("cartas_porte")
        Dim props = GetType(clsCartas_Porte).GetProperties(BindingFlags.Public Or BindingFlags.Instance).
            Where(Function(p) cols.Contains(p.Name.ToLowerInvariant()) AndAlso Not chaves.Contains(p.Name.ToLowerInvariant())).ToList()
        Dim valores = props.Select(Function(p) p.GetValue(umaCarta_Porte)).Concat({umaCarta_Porte.Serie, umaCarta_Porte.Carta_Porte}).ToArray()
        ' Placeholder indexes follow the property order, and the two WHERE values come last. With
        ' 20 updatable properties, SET uses @p0..@p19 and WHERE uses @p20 for serie and @p21 for
        ' carta_porte.
        Dim sql = "UPDATE cartas_porte SET " & String.Join(", ", props.Select(Function(p, i) p.Name.ToLowerInvariant() & " = @p" & i)) &
            " WHERE serie = @p" & props.Count & " AND carta_porte = @p" & (props.Count + 1) & " RETURNING id"
        EmTransacao(Sub()
                        ' RETURNING id makes Valor give the row's id, or Nothing when no row
                        ' matched, which is reported as not found.
                        Dim id = Valor(sql, valores)
                        If id Is Nothing Then Throw New Exception("A carta de porte não foi encontrada.")
                        umaCarta_Porte.ID = id.ToString()
                        ' Packages are replaced only when a list was supplied. Nothing leaves the
                        ' stored packages as they are, while an empty list deletes them all.
                        If umaCarta_Porte.Pacotes IsNot Nothing Then InserirPacotes(umaCarta_Porte)
                        Log(id, Operador, "Alterada")
                    End Sub)
    End Sub

    Public Sub Alterar_Correos(ByVal Serie As String, ByVal Carta_Porte As String, ByVal BarCode As String, ByVal Id_Pacote As Integer)
        ' Sets the barcode on one package. The number arrives as text and goes through CInt, so
        ' non-numeric text throws before the query runs; the package id is sent as a Short.
        Executar("UPDATE cp_pacotes SET barcode = @p2 WHERE serie = @p0 AND carta_porte = @p1 AND id_pacote = @p3", Serie, CInt(Carta_Porte), BarCode, CShort(Id_Pacote))
    End Sub

    ''' <summary>
    ''' Upserts one label per (carta_porte, pacote); saving again overwrites the label, external
    ''' number and type instead of failing on the conflict. The whole batch shares one transaction.
    ''' Elsewhere etiquetas.carta_porte is joined to cartas_porte.id, so Carta_Porte here carries
    ''' the note's id, not its number.
    ''' </summary>
    Public Sub Inserir_Etiquetas(ByVal Etiquetas As List(Of clsEtiqueta))
        EmTransacao(Sub()
                        For Each e In Etiquetas
                            Executar("INSERT INTO etiquetas (carta_porte, pacote, etiqueta, carta_porte_ext, tipo) VALUES (@p0, @p1, @p2, @p3, @p4) " &
                                     "ON CONFLICT (carta_porte, pacote) DO UPDATE SET etiqueta = @p2, carta_porte_ext = @p3, tipo = @p4", e.Carta_Porte, e.Pacote, e.Etiqueta, e.Carta_Porte_Ext, e.Tipo)
                        Next
                    End Sub)
    End Sub

    ''' <summary>
    ''' Deletes the children before the parent: labels (reached through the note's id), packages,
    ''' state history, then the note itself. Rows in cartas_porte_logs are kept. A note that doesn't
    ''' exist makes every delete a no-op, without an error.
    ''' </summary>
    Public Sub Eliminar(ByVal Carta_Porte As Integer, ByVal Serie As String)
        EmTransacao(Sub()
                        Executar("DELETE FROM etiquetas WHERE carta_porte IN (SELECT id FROM cartas_porte WHERE carta_porte = @p0 AND serie = @p1)", Carta_Porte, Serie)
                        Executar("DELETE FROM cp_pacotes WHERE carta_porte = @p0 AND serie = @p1", Carta_Porte, Serie)
                        Executar("DELETE FROM cp_estados WHERE carta_porte = @p0 AND serie = @p1", Carta_Porte, Serie)
                        Executar("DELETE FROM cartas_porte WHERE carta_porte = @p0 AND serie = @p1", Carta_Porte, Serie)
                    End Sub)
    End Sub

    Public Sub Anular(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Cliente As String, ByVal Operador As String)
        ' A null Cliente switches off the customer check; the ::text cast gives the null parameter
        ' a type. The lookup runs before the transaction, and Estado throws again if the row has
        ' vanished in between.
        Dim id = Valor("SELECT id FROM cartas_porte WHERE carta_porte = @p0 AND serie = @p1 AND (@p2::text IS NULL OR cliente = @p2)", Carta_Porte, Serie, Cliente)
        If id Is Nothing Then Throw New Exception("A carta de porte não foi encontrada.")
        EmTransacao(Sub()
                        Estado(Carta_Porte, Serie, "Anulada", Nothing, Operador, Now)
                        Log(id, Operador, "Anulada")
                    End Sub)
    End Sub

    ''' <summary>
    ''' Customer-side cancellation. It looks up by id when one is given, otherwise by printed
    ''' number, always restricted to that customer. Only 'Aberta' notes can be cancelled, and the
    ''' customer name is recorded as operator in both the history and the log.
    ''' </summary>
    Public Sub AnularCPCliente(ByVal ID As Guid?, ByVal Numero As String, ByVal Cliente As String)
        ' When ID has no value, the id comparison is null, so the OR falls through to the
        ' printed-number test.
        Dim umaCarta_Porte = LerFicha(Of clsCartas_Porte)("SELECT * FROM cartas_porte WHERE cliente = @p0 AND (id = @p1::uuid OR (@p1::uuid IS NULL AND cartaporte = @p2))", Cliente, ID, Numero)
        If umaCarta_Porte Is Nothing Then Throw New Exception("A carta de porte não foi encontrada.")
        If umaCarta_Porte.Estado <> "Aberta" Then Throw New Exception("A carta de porte não pode ser anulada.")
        EmTransacao(Sub()
                        Estado(umaCarta_Porte.Carta_Porte, umaCarta_Porte.Serie, "Anulada", "Anulada pelo cliente", Cliente, Now)
                        Log(umaCarta_Porte.ID, Cliente, "Anulada pelo cliente")
                    End Sub)
    End Sub

    ''' <summary>
    ''' Only records a request: it stamps pedido_anulacao and logs, while the state stays unchanged.
    ''' A note that is already cancelled or belongs to another customer is reported as not found.
    ''' </summary>
    Public Sub PedidoAnulacaoCartaPorteCliente(ByVal CartaPorte As Guid, ByVal Cliente As String)
        If Executar("UPDATE cartas_porte SET pedido_anulacao = now() WHERE id = @p0 AND cliente = @p1 AND estado <> 'Anulada'", CartaPorte, Cliente) = 0 Then Throw New Exception("A carta de porte não foi encontrada.")
        Log(CartaPorte, Cliente, "Pedido de anulação")
    End Sub

    Public Sub Alterar_Estado(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal umEstado As String, ByVal Observacoes As String, ByVal Operador As String, ByVal Data As Date)
        ' The caller supplies the operator and date for the history row.
        EmTransacao(Sub() Estado(Carta_Porte, Serie, umEstado, Observacoes, Operador, Data))
    End Sub

    ''' <summary>
    ''' The state change is gated by Validacao, which must equal the note's destination postcode;
    ''' otherwise it throws before any write. No operator is recorded, and the date is the current
    ''' time.
    ''' </summary>
    Public Sub Alterar_Estado(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Validacao As String, ByVal umEstado As String, ByVal Observacoes As String)
        If Valor("SELECT 1 FROM cartas_porte WHERE carta_porte = @p0 AND serie = @p1 AND codigopostaldestinatario = @p2", Carta_Porte, Serie, Validacao) Is Nothing Then Throw New Exception("Carta de porte ou validação inválida.")
        EmTransacao(Sub() Estado(Carta_Porte, Serie, umEstado, Observacoes, Nothing, Now))
    End Sub

    ''' <summary>
    ''' Same as the first overload, but stamped with the current time and with an optional operator.
    ''' </summary>
    Public Sub AlterarEstado(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal umEstado As String, ByVal Observacoes As String, Optional ByVal Operador As String = Nothing)
        EmTransacao(Sub() Estado(Carta_Porte, Serie, umEstado, Observacoes, Operador, Now))
    End Sub

    ''' <summary>
    ''' All notes, newest first, without packages loaded.
    ''' </summary>
    Public Function Lista() As List(Of clsCartas_Porte)
        Return LerLista(Of clsCartas_Porte)("SELECT * FROM cartas_porte ORDER BY data DESC")
    End Function

    Public Function Lista(ByVal Barcodes As List(Of String)) As List(Of clsCartas_Porte)
        Return LerLista(Of clsCartas_Porte)("SELECT * FROM cartas_porte c WHERE c.cartaporte = ANY(@p0) OR c.num_carta_porte_ext = ANY(@p0) OR EXISTS " &
            "(SELECT 1 FROM cp_pacotes p WHERE p.serie = c.serie AND p.carta_porte = c.carta_porte AND p.barcode = ANY(@p0)) ORDER BY c.data", CObj(Barcodes.ToArray())).Select(AddressOf ComPacotes).ToList()
    End Function

    ''' <summary>
    ''' Packages are attached; the result is Nothing when no row matches.
    ''' </summary>
    Public Function Ficha(ByVal Carta_Porte As Integer, ByVal Serie As String) As clsCartas_Porte
        Return ComPacotes(LerFicha(Of clsCartas_Porte)("SELECT * FROM cartas_porte WHERE carta_porte = @p0 AND serie = @p1", Carta_Porte, Serie))
    End Function

    ''' <summary>
    ''' Compares the id as text, so ID must be in the uuid text form PostgreSQL prints (lowercase,
    ''' hyphenated).
    ''' </summary>
    Public Function Ficha(ByVal ID As String) As clsCartas_Porte
        Return ComPacotes(LerFicha(Of clsCartas_Porte)("SELECT * FROM cartas_porte WHERE id::text = @p0", ID))
    End Function

    ''' <summary>
    ''' Accepts either the printed or the external number. If two rows match, the printed-number
    ''' match wins; packages are not loaded.
    ''' </summary>
    Public Function Ficha2(ByVal Carta_Porte As String) As clsCartas_Porte
        Return LerFicha(Of clsCartas_Porte)("SELECT * FROM cartas_porte WHERE cartaporte = @p0 OR num_carta_porte_ext = @p0 ORDER BY cartaporte = @p0 DESC LIMIT 1", Carta_Porte)
    End Function

    Public Function FichaNumero(ByVal CartaPorte As String) As clsCartas_Porte
        Return ComReclamacao(ComPacotes(LerFicha(Of clsCartas_Porte)("SELECT * FROM cartas_porte WHERE cartaporte = @p0", CartaPorte)))
    End Function

    Public Function PesquisaNumeroCartaPorteExt(ByVal Numero_Carta_Porte_Ext As String, ByVal Empresa As String) As clsCartas_Porte
        ' The external company name is compared case-insensitively.
        Return ComPacotes(LerFicha(Of clsCartas_Porte)("SELECT * FROM cartas_porte WHERE num_carta_porte_ext = @p0 AND upper(empresa_externa) = upper(@p1)", Numero_Carta_Porte_Ext, Empresa))
    End Function

    ''' <summary>
    ''' Optional filters: Vazio turns empty text into null, and a null parameter switches its
    ''' condition off. The recipient filter is a case-insensitive substring match. The end bound is
    ''' midnight of the next day, so DataFim includes its whole day.
    ''' </summary>
    Public Function Pesquisa(ByVal p As PesquisaCartasPorte) As List(Of clsCartas_Porte)
        Return LerLista(Of clsCartas_Porte)("SELECT * FROM cartas_porte WHERE (@p0::text IS NULL OR cliente = @p0) AND (@p1::text IS NULL OR cartaporte = @p1 OR num_carta_porte_ext = @p1) " &
            "AND (@p2::text IS NULL OR referenciacliente = @p2) AND (@p3::text IS NULL OR nomedestinatario ILIKE '%' || @p3 || '%') AND (@p4::text IS NULL OR estado = @p4) " &
            "AND (@p5::timestamp IS NULL OR data >= @p5::date) AND (@p6::timestamp IS NULL OR data < @p6::date + 1) ORDER BY data DESC",
            Vazio(p.Cliente), Vazio(p.CartaPorte), Vazio(p.Referencia), Vazio(p.NomeDestinatario), Vazio(p.Estado), p.DataInicio, p.DataFim)
    End Function

    ''' <summary>
    ''' Empty and Nothing both become Nothing, so the SQL IS NULL test disables that filter.
    ''' </summary>
    Private Shared Function Vazio(ByVal s As String) As String
        Return If(String.IsNullOrEmpty(s), Nothing, s)
    End Function

    ''' <summary>
    ''' Returns the id as text, restricted to the customer, or Nothing when there is no match.
    ''' </summary>
    Public Function getCartaPorteID(ByVal Cliente As String, ByVal CartaPorte As String) As String
        Return CStr(Valor("SELECT id::text FROM cartas_porte WHERE cliente = @p0 AND cartaporte = @p1", Cliente, CartaPorte))
    End Function

    ''' <summary>
    ''' When the same code matches both columns on different rows, LIMIT 1 returns whichever row
    ''' comes first.
    ''' </summary>
    Public Function Ver_Filial_AWB(ByVal CartaPorte As String) As Object
        Return Valor("SELECT filialdestino FROM cartas_porte WHERE cartaporte = @p0 OR num_carta_porte_ext = @p0 LIMIT 1", CartaPorte)
    End Function

    Public Function Numero_CP_Abertas(ByVal Cliente As String) As Integer
        Return CInt(Valor("SELECT count(*) FROM cartas_porte WHERE cliente = @p0 AND estado = 'Aberta'", Cliente))
    End Function

    Public Function Abertas(ByVal Cliente As String) As DataTable
        ' Open notes for one customer, oldest first.
        Return Tabela(Historicos & "cliente = @p0 AND estado = 'Aberta' ORDER BY data", Cliente)
    End Function

    Public Function Historico(ByVal DataInicio As Date, ByVal DataFim As Date) As DataTable
        ' Both days are included: the ::date cast drops the time, and the end bound is the next
        ' midnight.
        Return Tabela(Historicos & "data >= @p0::date AND data < @p1::date + 1 ORDER BY data", DataInicio, DataFim)
    End Function

    Public Function Historico(ByVal Cliente As String, ByVal DataInicio As Date, ByVal DataFim As Date) As DataTable
        ' The dates stay at @p0 and @p1, so the customer is @p2 even though it appears first in
        ' the text.
        Return Tabela(Historicos & "cliente = @p2 AND data >= @p0::date AND data < @p1::date + 1 ORDER BY data", DataInicio, DataFim, Cliente)
    End Function

    Public Function Historico(ByVal Cliente As String, ByVal DataInicio As Date, ByVal DataFim As Date, ByVal Pagina As Short, ByVal Numero_Registos As Short) As DataTable
        ' Pagina is 1-based, and greatest turns 0 or negative pages into the first page. Pagina 3
        ' with 20 records gives OFFSET 40 LIMIT 20.
        Return Tabela(Historicos & "cliente = @p2 AND data >= @p0::date AND data < @p1::date + 1 ORDER BY data LIMIT @p4 OFFSET greatest(@p3 - 1, 0) * @p4",
                      DataInicio, DataFim, Cliente, CInt(Pagina), CInt(Numero_Registos))
    End Function

    Public Function getCartaPorteLogs(ByVal Serie As String, ByVal Carta_Porte As Integer) As List(Of CartaPorteLog)
        ' Reaches the logs through the note's id and returns them in insertion order of the log
        ' id.
        Return LerLista(Of CartaPorteLog)("SELECT l.* FROM cartas_porte_logs l JOIN cartas_porte c ON c.id = l.carta_porte WHERE c.serie = @p0 AND c.carta_porte = @p1 ORDER BY l.id", Serie, Carta_Porte)
    End Function

    Public Function getCartaPorteLogs(ByVal ID As Guid) As List(Of CartaPorteLog)
        Return LerLista(Of CartaPorteLog)("SELECT * FROM cartas_porte_logs WHERE carta_porte = @p0 ORDER BY id", ID)
    End Function

    ''' <summary>
    ''' Closes every open note of the customer in one UPDATE, stamping the time and operator.
    ''' RETURNING yields the number and series of each closed note, and a 'Fechada' history row is
    ''' written for each. With no open notes nothing is written.
    ''' </summary>
    Public Sub Fechar_Dia(ByVal Cliente As String, ByVal Operador As String)
        EmTransacao(Sub()
                        For Each r As DataRow In Tabela("UPDATE cartas_porte SET estado = 'Fechada', fecho_dia = now(), operador_fecho = @p1 WHERE cliente = @p0 AND estado = 'Aberta' RETURNING carta_porte, serie", Cliente, Operador).Rows
                            dalCP_Estados.GetInstance().Inserir(New clsCP_Estados With {.Carta_Porte = CInt(r(0)), .Serie = CStr(r(1)), .Estado = "Fechada", .Operador = Operador, .Data = Now})
                        Next
                    End Sub)
    End Sub

    Public Function Fecho_Dia(ByVal Cliente As String, ByVal Dia As Date) As DataTable
        ' Lists the notes Fechar_Dia closed on the given day, using the fecho_dia stamp.
        Return Tabela(Historicos & "cliente = @p0 AND fecho_dia >= @p1::date AND fecho_dia < @p1::date + 1 ORDER BY cartaporte", Cliente, Dia)
    End Function

    Public Function Carta_Porte_Etiqueta(ByVal Carta_Porte As Integer, ByVal Serie As String) As DataTable
        ' One row per package; a note with no packages returns no rows.
        Return Tabela(EtiquetaPacotes & "c.carta_porte = @p0 AND c.serie = @p1 ORDER BY p.id_pacote", Carta_Porte, Serie)
    End Function

    Public Function Carta_Porte_Etiqueta(ByVal Cliente As String, ByVal Carta_Porte As Integer, ByVal Serie As String) As DataTable
        ' Same as above, but restricted to one customer.
        Return Tabela(EtiquetaPacotes & "c.carta_porte = @p0 AND c.serie = @p1 AND c.cliente = @p2 ORDER BY p.id_pacote", Carta_Porte, Serie, Cliente)
    End Function

    Public Function Carta_Porte_Etiqueta_ID(ByVal ID As String) As DataTable
        ' Matches the id as text, with the same format rule as Ficha(ID).
        Return Tabela(EtiquetaPacotes & "c.id::text = @p0 ORDER BY p.id_pacote", ID)
    End Function

    Public Function Carta_Porte_Etiqueta_ID(ByVal Cliente As String, ByVal ID As String) As DataTable
        Return Tabela(EtiquetaPacotes & "c.id::text = @p0 AND c.cliente = @p1 ORDER BY p.id_pacote", ID, Cliente)
    End Function

    Public Function Carta_Porte_Etiqueta_Resumo(ByVal ID As String) As DataTable
        ' One row per note, without package columns.
        Return Tabela(Etiqueta & " FROM cartas_porte c WHERE c.id::text = @p0", ID)
    End Function

    Public Function Carta_Porte_Etiqueta_Resumo(ByVal Carta_Porte As Integer, ByVal Serie As String) As DataTable
        Return Tabela(Etiqueta & " FROM cartas_porte c WHERE c.carta_porte = @p0 AND c.serie = @p1", Carta_Porte, Serie)
    End Function

    Public Function Ver_Cartas_Porte_Guia(ByVal CPs As List(Of String)) As DataTable
        ' The array is passed as a single parameter, as in Lista; numbers not found are simply
        ' absent.
        Return Tabela(Etiqueta & " FROM cartas_porte c WHERE c.cartaporte = ANY(@p0) ORDER BY c.cartaporte", CObj(CPs.ToArray()))
    End Function

    Public Function getEstafetaEntregas(ByVal Estafeta As String) As DataTable
        ' A null date switches off the day filter, so deliveries from every day are returned.
        Return getEstafetaEntregasTodasDia(Estafeta, Nothing)
    End Function

    Public Function getEstafetaEntregasTodasDia(ByVal Estafeta As String, ByVal Data As Date?) As DataTable
        ' Joins deliveries to notes by the note id. The delivery date and state are aliased so
        ' they don't clash with the note's data column.
        Return Tabela(Etiqueta & ", e.estafeta, e.data AS data_entrega, e.estado AS estado_entrega FROM cp_entregas e JOIN cartas_porte c ON c.id = e.cartaporte " &
                      "WHERE e.estafeta = @p0 AND (@p1::date IS NULL OR e.data::date = @p1::date) ORDER BY e.data", Estafeta, Data)
    End Function

    ''' <summary>
    ''' Extended-area notices: exact postcode, case-insensitive country, and a locality that is
    ''' either null in the table (covering the whole postcode) or equal to the given one.
    ''' </summary>
    Private Shared Function AvisosZona(ByVal CodigoPostal As String, ByVal Localidade As String, ByVal Pais As String) As List(Of String)
        Return Coluna(Of String)("SELECT aviso FROM avisos_area_extendida WHERE upper(pais) = upper(@p2) AND codigo_postal = @p0 AND (localidade IS NULL OR upper(localidade) = upper(@p1))",
                                 CodigoPostal, Localidade, Pais)
    End Function

    Public Function getSeZonaExtentidaUPS(ByVal CodigoPostalDestino As String, ByVal LocalidadeDestino As String, ByVal PaisDestino As String) As Boolean
        ' True when at least one extended-area notice exists for the address.
        Return AvisosZona(CodigoPostalDestino, LocalidadeDestino, PaisDestino).Count > 0
    End Function

    Public Function getCartasPorteAvisosRedur(ByVal CodigoPostalDestino As String, ByVal PaisDestino As String) As List(Of String)
        ' Prefix match: a table postcode "12" matches destination "1234". Rows sort by postcode
        ' text, so "12" comes before "123".
        Return Coluna(Of String)("SELECT aviso FROM avisos_redur WHERE upper(pais) = upper(@p1) AND @p0 LIKE codigo_postal || '%' ORDER BY codigo_postal", CodigoPostalDestino, PaisDestino)
    End Function

    Public Function getCartasPorteAvisosExtras(ByVal Cliente As String, ByVal Servico As String, ByVal CodigoPostalOrigem As String, ByVal LocalidadeOrigem As String, ByVal PaisOrigem As String,
                                               ByVal CodigoPostalDestino As String, ByVal LocalidadeDestino As String, ByVal PaisDestino As String, ByVal TipoPacote As String) As List(Of String)
        ' Merges the origin and destination notices, each prefixed with its side. Only the six
        ' address arguments reach the queries.
        Return AvisosZona(CodigoPostalOrigem, LocalidadeOrigem, PaisOrigem).Select(Function(a) "Origem: " & a).
            Concat(AvisosZona(CodigoPostalDestino, LocalidadeDestino, PaisDestino).Select(Function(a) "Destino: " & a)).ToList()
    End Function
End Class
