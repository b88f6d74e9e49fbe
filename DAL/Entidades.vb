''' <summary>
''' Stores and reads entidades, whose tipo moves from Registo (InserirRegisto) to Potencial
''' (ConverterRegisto) to Cliente (ConverterCliente). Gravar and Ler mirror each other: the same
''' entidades row supplies both the Entidade and its clsCliente account columns, services and
''' collection days go through dalUtilizadores under the owner kind "entidade", and the Sede address
''' lives in entidades_moradas. Multi-step writes are grouped in one EmTransacao call.
''' ConverterCliente copies an entity, its Sede address, services and collection days into
''' utilizadores and related tables, then marks the entity as Cliente and stamps its open conversion
''' requests.
''' </summary>
Public Class Entidades
    Inherits dalBase

    Public Shared Function GetInstance() As Entidades
        Return New Entidades()
    End Function

    ''' <summary>
    ''' Saves in a fixed order: the entidades row first so the ID exists, then the account columns,
    ''' the lists and the Sede address, all keyed by that ID.
    ''' </summary>
    Public Sub Gravar(ByVal umaEntidade As Entidade)
        EmTransacao(Sub()
                        ' OrElse skips the update when there is no ID; an entity with no ID, or
                        ' one whose update touched no row (AlterarEntidade returned 0), is
                        ' inserted, and the id column of the insert's result is written back to
                        ' umaEntidade so the later steps use it.
                        If Not umaEntidade.ID.HasValue OrElse AlterarEntidade("entidades", umaEntidade, "id") = 0 Then
                            umaEntidade.ID = CType(InserirEntidade("entidades", umaEntidade)("id"), Guid)
                        End If
                        ' When ContasExternas is Nothing this UPDATE does not run, so the account
                        ' columns are not touched here.
                        Dim c = umaEntidade.ContasExternas
                        If c IsNot Nothing Then
                            ' @p0 is the ID and @p1 to @p9 follow the SET list in order; these are
                            ' the same columns Ler maps back into clsCliente.
                            Executar("UPDATE entidades SET envialiaagencia = @p1, envialiacodigocliente = @p2, upsconta = @p3, upsuser = @p4, upspass = @p5, " &
                                     "upspagamentoportes = @p6, upspagamentoportesconta = @p7, upspagamentodespesasalfandegarias = @p8, " &
                                     "upspagamentodespesasalfandegariasconta = @p9 WHERE id = @p0", umaEntidade.ID, c.EnvialiaAgencia, c.EnvialiaCodigoCliente,
                                     c.UPSConta, c.UPSUser, c.UPSPass, c.UPSPagamentoPortes, c.UPSPagamentoPortesConta, c.UPSPagamentoDespesasAlfandegarias,
                                     c.UPSPagamentoDespesasAlfandegariasConta)
                        End If
                        ' ConverterCliente later copies the clientes_servicos and dias_recolha
                        ' rows keyed by entidade.
                        dalUtilizadores.GravarListas("entidade", umaEntidade.ID, umaEntidade.Servicos, umaEntidade.DiasRecolha)
                        ' The address goes last because GravarSede needs the final ID.
                        GravarSede(umaEntidade)
                    End Sub)
    End Sub

    ''' <summary>
    ''' Without a Morada nothing is written, so a stored Sede address stays as it was. The ID is
    ''' copied in first because GravarMorada upserts on (entidade, tipo), and an empty Tipo becomes
    ''' "Sede", the type that Ler and ConverterCliente look up.
    ''' </summary>
    Private Sub GravarSede(ByVal umaEntidade As Entidade)
        If umaEntidade.Morada Is Nothing Then Return
        umaEntidade.Morada.Entidade = umaEntidade.ID
        If String.IsNullOrEmpty(umaEntidade.Morada.Tipo) Then umaEntidade.Morada.Tipo = "Sede"
        GravarMorada(umaEntidade.Morada)
    End Sub

    ''' <summary>
    ''' The result of the delete is not checked, so an unknown id raises no error.
    ''' </summary>
    Public Sub Eliminar(ByVal Entidade As Guid, ByVal Operador As String)
        Executar("DELETE FROM entidades WHERE id = @p0", Entidade)
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row has this id.
    ''' </summary>
    Public Function Ficha(ByVal Entidade As Guid) As Entidade
        Return Ler("SELECT * FROM entidades WHERE id = @p0", Entidade)
    End Function

    ''' <summary>
    ''' Returns Nothing when no row has this codigo.
    ''' </summary>
    Public Function Ficha(ByVal Codigo As String) As Entidade
        Return Ler("SELECT * FROM entidades WHERE codigo = @p0", Codigo)
    End Function

    ''' <summary>
    ''' Builds a full Entidade from the first row the query returns, or Nothing for no row;
    ''' services, collection days and the Sede address are each loaded by a query of their own.
    ''' </summary>
    Private Function Ler(ByVal sql As String, ByVal chave As Object) As Entidade
        Dim dt = Tabela(sql, chave)
        If dt.Rows.Count = 0 Then Return Nothing
        Dim e = Mapear(Of Entidade)(dt.Rows(0))
        ' The account columns sit on the entidades row, so the same row is mapped again into
        ' clsCliente, which gives the columns Gravar's second UPDATE writes.
        e.ContasExternas = Mapear(Of clsCliente)(dt.Rows(0))
        e.Servicos = dalUtilizadores.LerServicos("entidade", e.ID)
        e.DiasRecolha = dalUtilizadores.LerDiasRecolha("entidade", e.ID)
        ' With no Sede address stored, Morada stays Nothing.
        e.Morada = getMorada(New EntidadeMorada With {.Entidade = e.ID, .Tipo = "Sede"})
        Return e
    End Function

    Public Function Lista(ByVal Tipo As TiposEntidade?) As List(Of Entidade)
        ' The ::int cast lets a null Tipo still give the parameter a type; a null @p0 then matches
        ' every row. Example: Lista(Nothing) returns all entities sorted by nome, and
        ' Lista(TiposEntidade.Cliente) returns only clients.
        Return LerLista(Of Entidade)("SELECT * FROM entidades WHERE @p0::int IS NULL OR tipo = @p0 ORDER BY nome", Tipo)
    End Function

    ''' <summary>
    ''' The LEFT JOIN keeps entities that have no reunioes: count(r.id) counts only matched rows, so
    ''' such an entity shows 0 and a null ultimareuniao. GROUP BY e.id alone lets the other e
    ''' columns be selected, which PostgreSQL accepts when id is the primary key.
    ''' </summary>
    Private Const SqlLista As String = "SELECT e.id, e.codigo, e.nome, e.tipo, e.areanegocio, e.situacao, count(r.id) AS reunioes, max(r.data) AS ultimareuniao " &
        "FROM entidades e LEFT JOIN reunioes r ON r.entidade = e.id WHERE @p0::int IS NULL OR e.tipo = @p0 GROUP BY e.id ORDER BY e.nome"

    Public Function ListaExtra(ByVal Tipo As TiposEntidade?) As List(Of EntidadeLista)
        Return LerLista(Of EntidadeLista)(SqlLista, Tipo)
    End Function

    ''' <summary>
    ''' The same query, with the type fixed to Cliente.
    ''' </summary>
    Public Function ListaEntidadesApoioCliente() As List(Of EntidadeLista)
        Return LerLista(Of EntidadeLista)(SqlLista, TiposEntidade.Cliente)
    End Function

    ''' <summary>
    ''' All lookup lists share listas_entidades and are told apart by the lista column; values come
    ''' back sorted.
    ''' </summary>
    Private Function Valores(ByVal lista As String) As List(Of String)
        Return Coluna(Of String)("SELECT valor FROM listas_entidades WHERE lista = @p0 ORDER BY valor", lista)
    End Function

    Public Function AreasNegocio() As List(Of String)
        Return Valores("AreaNegocio")
    End Function

    Public Function getListaSituacoes() As List(Of String)
        Return Valores("Situacao")
    End Function

    Public Function getMetodosEntrada() As List(Of MetodoEntrada)
        ' Each value fills only Descricao.
        Return Valores("MetodoEntrada").Select(Function(v) New MetodoEntrada With {.Descricao = v}).ToList()
    End Function

    ''' <summary>
    ''' Only Entidade and Tipo of the argument are used, as the key; returns Nothing when that
    ''' address type is not stored. The row is mapped twice, first to EntidadeMorada and then to
    ''' clsMorada.
    ''' </summary>
    Public Function getMorada(ByVal umaMorada As EntidadeMorada) As EntidadeMorada
        Dim dt = Tabela("SELECT * FROM entidades_moradas WHERE entidade = @p0 AND tipo = @p1", umaMorada.Entidade, umaMorada.Tipo)
        If dt.Rows.Count = 0 Then Return Nothing
        Dim m = Mapear(Of EntidadeMorada)(dt.Rows(0))
        ' The tipo column holds text such as "Sede", while clsMorada.Tipo is Integer?, so the
        ' column is removed before the second Mapear so it cannot be carried into that property.
        dt.Columns.Remove("tipo")
        m.Morada = Mapear(Of clsMorada)(dt.Rows(0))
        Return m
    End Function

    ''' <summary>
    ''' Upsert on (entidade, tipo): saving the same type again overwrites the address, so an entity
    ''' holds at most one address per type. A null Morada is replaced by an empty clsMorada, so
    ''' every address field is written as Nothing.
    ''' </summary>
    Public Sub GravarMorada(ByVal umaMorada As EntidadeMorada)
        Dim m = If(umaMorada.Morada, New clsMorada)
        Executar("INSERT INTO entidades_moradas (entidade, tipo, descricao, nome, contacto, morada1, morada2, codigopostal, cidade, estado, pais, telefone, email) " &
                 "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12) ON CONFLICT (entidade, tipo) DO UPDATE SET " &
                 "descricao = @p2, nome = @p3, contacto = @p4, morada1 = @p5, morada2 = @p6, codigopostal = @p7, cidade = @p8, estado = @p9, pais = @p10, telefone = @p11, email = @p12",
                 umaMorada.Entidade, umaMorada.Tipo, umaMorada.Descricao, m.Nome, m.Contacto, m.Morada1, m.Morada2, m.CodigoPostal, m.Cidade, m.Estado, m.Pais, m.Telefone, m.Email)
    End Sub

    Public Sub EliminarMorada(ByVal umaMorada As EntidadeMorada)
        Executar("DELETE FROM entidades_moradas WHERE entidade = @p0 AND tipo = @p1", umaMorada.Entidade, umaMorada.Tipo)
    End Sub

    ''' <summary>
    ''' The generated id is read from the id column of InserirEntidade's result into umAnexo.ID.
    ''' </summary>
    Public Sub InserirAnexo(ByVal umAnexo As EntidadeAnexo)
        umAnexo.ID = CType(InserirEntidade("entidades_anexos", umAnexo)("id"), Guid)
    End Sub

    Public Sub EliminarAnexo(ByVal umAnexo As EntidadeAnexo)
        ' Matches by id or by caminho, so every attachment row with the same path is deleted as
        ' well, whatever its id.
        Executar("DELETE FROM entidades_anexos WHERE id = @p0 OR caminho = @p1", umAnexo.ID, umAnexo.Caminho)
    End Sub

    ''' <summary>
    ''' Forces a new Registo: Tipo is set and ID cleared, so Gravar inserts even when the caller
    ''' passed an existing ID. The True result carries no failure information.
    ''' </summary>
    Public Function InserirRegisto(ByVal Registo As Entidade) As Boolean
        Registo.Tipo = TiposEntidade.Registo
        Registo.ID = Nothing
        Gravar(Registo)
        Return True
    End Function

    Public Sub ConverterRegisto(ByVal ID As Guid, ByVal CodigoEntidade As String, ByVal Filial As String)
        If Executar("UPDATE entidades SET codigo = @p1, filial = @p2, tipo = @p3 WHERE id = @p0 AND tipo = @p4",
                    ID, CodigoEntidade, Filial, TiposEntidade.Potencial, TiposEntidade.Registo) = 0 Then Throw New Exception("Registo inválido")
    End Sub

    ''' <summary>
    ''' The order matters: the utilizadores row comes first, and an unknown entity id stops the
    ''' whole call there; then services and collection days are copied under the new username; last,
    ''' the entity becomes Cliente and its open conversion requests are stamped.
    ''' </summary>
    Public Sub ConverterCliente(ByVal Entidade As Guid, ByVal CodigoCliente As String, ByVal Operador As String)
        EmTransacao(Sub()
                        ' INSERT ... SELECT copies the entity's own columns and its Sede address;
                        ' the LEFT JOIN keeps an entity without a Sede, whose address columns are
                        ' then inserted as null. The column list and the SELECT list pair by
                        ' position, so contaterceiros takes upspagamentoportesconta.
                        If Executar("INSERT INTO utilizadores (username, nome, morada, codigo_postal, localidade, pais, telefone, contacto, email, filial, entidade, " &
                                    "particular, agenciaenvialia, codigoclienteenvialia, ups_conta, ups_user, ups_pass, contaterceiros, pagamentodespesasalfandegarias, " &
                                    "pagamentodespesasalfandegariasconta, pagamentoportes, operador) SELECT @p1, e.nome, m.morada1, m.codigopostal, m.cidade, m.pais, m.telefone, m.contacto, " &
                                    "m.email, e.filial, e.id, e.particular, e.envialiaagencia, e.envialiacodigocliente, e.upsconta, e.upsuser, e.upspass, e.upspagamentoportesconta, " &
                                    "e.upspagamentodespesasalfandegarias, e.upspagamentodespesasalfandegariasconta, e.upspagamentoportes, @p2 FROM entidades e " &
                                    "LEFT JOIN entidades_moradas m ON m.entidade = e.id AND m.tipo = 'Sede' WHERE e.id = @p0", Entidade, CodigoCliente, Operador) = 0 Then
                            ' No inserted row means no entidades row has this id.
                            Throw New Exception("Entidade inválida")
                        End If
                        ' Copies the rows keyed by entidade into new rows keyed by utilizador; the
                        ' entity's own rows remain.
                        Executar("INSERT INTO clientes_servicos (utilizador, servico, empresa) SELECT @p1, servico, empresa FROM clientes_servicos WHERE entidade = @p0", Entidade, CodigoCliente)
                        Executar("INSERT INTO dias_recolha (utilizador, dia, datainicial, datafinal, datainicial2, datafinal2) " &
                                 "SELECT @p1, dia, datainicial, datafinal, datainicial2, datafinal2 FROM dias_recolha WHERE entidade = @p0", Entidade, CodigoCliente)
                        ' The previous tipo is not checked here, so a Registo or a Potencial
                        ' becomes Cliente directly.
                        Executar("UPDATE entidades SET tipo = @p1, operador = @p2 WHERE id = @p0", Entidade, TiposEntidade.Cliente, Operador)
                        ' Stamps every open request of the entity; requests already converted keep
                        ' their stamp.
                        Executar("UPDATE entidades_pedidos_conversao SET convertido = now(), operador_conversao = @p1 WHERE entidade = @p0 AND convertido IS NULL", Entidade, Operador)
                    End Sub)
    End Sub

    Public Sub PedidoConversaoCliente(ByVal Entidade As Guid, ByVal Operador As String)
        ' Each call adds a new request row; the insert does not look for an open request that
        ' already exists.
        Executar("INSERT INTO entidades_pedidos_conversao (entidade, operador) VALUES (@p0, @p1)", Entidade, Operador)
    End Sub

    Public Function ExistePedidoConversaoCliente() As Boolean
        ' True while any request of any entity is still unconverted.
        Return CBool(Valor("SELECT EXISTS (SELECT 1 FROM entidades_pedidos_conversao WHERE convertido IS NULL)"))
    End Function

    Public Function ListaPedidoConversaoCliente() As DataTable
        ' Open requests only, oldest first, each with the entity's codigo and nome.
        Return Tabela("SELECT p.entidade, e.codigo, e.nome, p.operador, p.data FROM entidades_pedidos_conversao p JOIN entidades e ON e.id = p.entidade " &
                      "WHERE p.convertido IS NULL ORDER BY p.data")
    End Function
End Class
