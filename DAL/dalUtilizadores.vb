Partial Public Class dalUtilizadores
    Inherits dalBase

    ''' <summary>
    ''' Builds a new instance on every call instead of handing out a cached one.
    ''' </summary>
    Public Shared Function GetInstance() As dalUtilizadores
        Return New dalUtilizadores()
    End Function

    ''' <summary>
    ''' Produces the stored form of a password: SHA-1 over its UTF-16 (Encoding.Unicode) bytes,
    ''' written by BitConverter as uppercase hex pairs joined by hyphens, so the 20 digest bytes
    ''' become a 59-character string. Login, Alterar_Password, Reset_Password and
    ''' RegistarPedidoCliente all go through it, so stored and compared values match.
    ''' </summary>
    Private Shared Function Hash(ByVal password As String) As String
        Using sha = Security.Cryptography.SHA1.Create()
            Return BitConverter.ToString(sha.ComputeHash(Text.Encoding.Unicode.GetBytes(password)))
        End Using
    End Function

    ''' <summary>
    ''' Rewrites one owner's services and collection days; dono names the owner column and chave is
    ''' its value. A list left as Nothing keeps its existing rows, while an empty list deletes them
    ''' and inserts nothing.
    ''' </summary>
    Friend Shared Sub GravarListas(ByVal dono As String, ByVal chave As Object, ByVal servicos As List(Of clsClienteServico), ByVal dias As List(Of UtilizadorDiaRecolha))
        If servicos IsNot Nothing Then
            ' Deleting before inserting makes the stored set end up as exactly the list passed in.
            Executar("DELETE FROM clientes_servicos WHERE " & dono & " = @p0", chave)
            servicos.ForEach(Sub(s) Executar("INSERT INTO clientes_servicos (" & dono & ", servico, empresa) VALUES (@p0, @p1, @p2)", chave, s.Servico, s.Empresa))
        End If
        If dias IsNot Nothing Then
            Executar("DELETE FROM dias_recolha WHERE " & dono & " = @p0", chave)
            ' Both collection windows of a day (DataInicial/DataFinal and DataInicial2/DataFinal2)
            ' are kept on a single row.
            dias.ForEach(Sub(d) Executar("INSERT INTO dias_recolha (" & dono & ", dia, datainicial, datafinal, datainicial2, datafinal2) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                                         chave, d.Dia, d.DataInicial, d.DataFinal, d.DataInicial2, d.DataFinal2))
        End If
    End Sub

    ''' <summary>
    ''' Reads back what GravarListas wrote for the same dono column and key, ordered by service.
    ''' </summary>
    Friend Shared Function LerServicos(ByVal dono As String, ByVal chave As Object) As List(Of clsClienteServico)
        Return LerLista(Of clsClienteServico)("SELECT * FROM clientes_servicos WHERE " & dono & " = @p0 ORDER BY servico", chave)
    End Function

    ''' <summary>
    ''' Same dono and key convention as LerServicos, ordered by dia.
    ''' </summary>
    Friend Shared Function LerDiasRecolha(ByVal dono As String, ByVal chave As Object) As List(Of UtilizadorDiaRecolha)
        Return LerLista(Of UtilizadorDiaRecolha)("SELECT * FROM dias_recolha WHERE " & dono & " = @p0 ORDER BY dia", chave)
    End Function

    ''' <summary>
    ''' Rewrites every child collection of a user, keyed by Username. As in GravarListas, a Nothing
    ''' collection is left untouched and an empty one is cleared.
    ''' </summary>
    Private Sub GravarFilhos(ByVal u As clsUtilizadores)
        GravarListas("utilizador", u.Username, u.Servicos, u.DiasRecolha)
        If u.ContasTerceiros IsNot Nothing Then
            Executar("DELETE FROM contas_terceiros WHERE utilizador = @p0", u.Username)
            u.ContasTerceiros.ForEach(Sub(c) Executar("INSERT INTO contas_terceiros (utilizador, conta, codigopostal, pais) VALUES (@p0, @p1, @p2, @p3)",
                                                      u.Username, c.Conta, c.CodigoPostal, c.Pais))
        End If
        If u.Permissoes IsNot Nothing Then
            Executar("DELETE FROM utilizadores_permissoes WHERE utilizador = @p0", u.Username)
            ' Unlike the other child inserts, this one carries ON CONFLICT DO NOTHING, so a row
            ' that clashes with a unique constraint is skipped instead of aborting the save.
            u.Permissoes.ForEach(Sub(p) Executar("INSERT INTO utilizadores_permissoes (utilizador, permissao) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", u.Username, p.Permissao))
        End If
    End Sub

    ''' <summary>
    ''' The user row has to exist before its children are written, so InserirEntidade runs first,
    ''' inside the same EmTransacao block as GravarFilhos.
    ''' </summary>
    Public Sub Inserir(ByVal umUtilizador As clsUtilizadores)
        EmTransacao(Sub()
                        InserirEntidade("utilizadores", umUtilizador)
                        GravarFilhos(umUtilizador)
                    End Sub)
    End Sub

    ''' <summary>
    ''' AlterarEntidade updates the row by username. A second update then stamps operador and
    ''' data_alteracao with the database's now(), and only after that are the child collections
    ''' rewritten.
    ''' </summary>
    Public Sub Alterar(ByVal umUtilizador As clsUtilizadores, ByVal Operador As String)
        EmTransacao(Sub()
                        AlterarEntidade("utilizadores", umUtilizador, "username")
                        Executar("UPDATE utilizadores SET operador = @p1, data_alteracao = now() WHERE username = @p0", umUtilizador.Username, Operador)
                        GravarFilhos(umUtilizador)
                    End Sub)
    End Sub

    ''' <summary>
    ''' Deletes the user row by username in a single statement, outside any EmTransacao block.
    ''' </summary>
    Public Sub Eliminar(ByVal Username As String)
        Executar("DELETE FROM utilizadores WHERE username = @p0", Username)
    End Sub

    Public Function Lista() As List(Of clsUtilizadores)
        Return LerLista(Of clsUtilizadores)("SELECT * FROM utilizadores ORDER BY username")
    End Function

    ''' <summary>
    ''' Loads only the user row. The child collections stay unloaded; FichaCompleta adds them.
    ''' </summary>
    Public Function Ficha(ByVal Username As String) As clsUtilizadores
        Return LerFicha(Of clsUtilizadores)("SELECT * FROM utilizadores WHERE username = @p0", Username)
    End Function

    ''' <summary>
    ''' Returns Nothing when Ficha finds no user. Otherwise it attaches services, collection days,
    ''' third-party accounts and permissions, with permissions resolved to full permissoes_sistema
    ''' rows through the join.
    ''' </summary>
    Public Function FichaCompleta(ByVal Username As String) As clsUtilizadores
        Dim u = Ficha(Username)
        If u Is Nothing Then Return Nothing
        u.Servicos = LerServicos("utilizador", Username)
        u.DiasRecolha = LerDiasRecolha("utilizador", Username)
        u.ContasTerceiros = LerLista(Of clsContaTerceiros)("SELECT * FROM contas_terceiros WHERE utilizador = @p0 ORDER BY conta", Username)
        u.Permissoes = LerLista(Of PermissaoSistema)("SELECT p.* FROM utilizadores_permissoes u JOIN permissoes_sistema p ON p.permissao = u.permissao " &
                                                     "WHERE u.utilizador = @p0 ORDER BY p.permissao", Username)
        Return u
    End Function

    Public Function Login(ByVal Utilizador As String, ByVal Password As String, ByVal Aplicacao As String, ByVal Versao As String) As clsUtilizadores
        ' An empty or Nothing password is refused before any query runs. Otherwise the hash of the
        ' given password must equal the stored one for that username, and a failed check returns
        ' Nothing without logging.
        If String.IsNullOrEmpty(Password) OrElse Valor("SELECT 1 FROM utilizadores WHERE username = @p0 AND password = @p1", Utilizador, Hash(Password)) Is Nothing Then Return Nothing
        ' Only a successful check reaches this line: it records the application and version in
        ' utilizadores_logins, then the fully loaded user is returned.
        Executar("INSERT INTO utilizadores_logins (utilizador, aplicacao, versao) VALUES (@p0, @p1, @p2)", Utilizador, Aplicacao, Versao)
        Return FichaCompleta(Utilizador)
    End Function

    ''' <summary>
    ''' The old hash sits in the WHERE clause, so a wrong old password updates no row; the caller
    ''' reads success from the count Executar returns.
    ''' </summary>
    Public Function Alterar_Password(ByVal Utilizador As String, ByVal Password_Antiga As String, ByVal Password_Nova As String) As Integer
        Return Executar("UPDATE utilizadores SET password = @p2 WHERE username = @p0 AND password = @p1", Utilizador, Hash(Password_Antiga), Hash(Password_Nova))
    End Function

    ''' <summary>
    ''' Same update as Alterar_Password, but without checking the old password.
    ''' </summary>
    Public Function Reset_Password(ByVal Utilizador As String, ByVal Password_Nova As String) As Integer
        Return Executar("UPDATE utilizadores SET password = @p1 WHERE username = @p0", Utilizador, Hash(Password_Nova))
    End Function

    ''' <summary>
    ''' Turns a pending registo_clientes row into a user with the given code and branch. The
    ''' password is the first 8 of the 32 hex digits of a new GUID; only its hash is stored, and the
    ''' plain text is returned to the caller.
    ''' </summary>
    Public Function RegistarPedidoCliente(ByVal IDRegisto As String, ByVal codigo As String, ByVal Filial As String) As String
        Dim password = Guid.NewGuid().ToString("N").Substring(0, 8)
        EmTransacao(Sub()
                        ' The INSERT ... SELECT copies nome, email and telefone from the
                        ' registration. A zero count means no registration has that id, and the
                        ' exception leaves the lambda before the delete runs.
                        If Executar("INSERT INTO utilizadores (username, nome, email, telefone, filial, password) " &
                                    "SELECT @p1, nome, email, telefone, @p2, @p3 FROM registo_clientes WHERE id = @p0", IDRegisto, codigo, Filial, Hash(password)) = 0 Then
                            Throw New Exception("Registo inválido")
                        End If
                        ' The registration is removed only after the user row has been created
                        ' from it.
                        Executar("DELETE FROM registo_clientes WHERE id = @p0", IDRegisto)
                    End Sub)
        Return password
    End Function

    ''' <summary>
    ''' Overwrites the contact fields from the given object and stamps ficha_validada with the
    ''' database's now().
    ''' </summary>
    Public Sub ValidarFicha(ByVal Ficha As clsUtilizadores)
        Executar("UPDATE utilizadores SET nome = @p1, contacto = @p2, telefone = @p3, morada = @p4, pais = @p5, codigo_postal = @p6, localidade = @p7, " &
                        "email = @p8, ficha_validada = now() WHERE username = @p0", Ficha.Username, Ficha.Nome, Ficha.Contacto, Ficha.Telefone, Ficha.Morada,
                        Ficha.Pais, Ficha.Codigo_Postal, Ficha.Localidade, Ficha.Email)
    End Sub

    ''' <summary>
    ''' Stamps operador and data_alteracao along with the notes, as Alterar does.
    ''' </summary>
    Public Sub GravarNotas(ByVal Codigo As String, ByVal Notas As String, ByVal Operador As String)
        Executar("UPDATE utilizadores SET notas = @p1, operador = @p2, data_alteracao = now() WHERE username = @p0", Codigo, Notas, Operador)
    End Sub

    ''' <summary>
    ''' Same operador and data_alteracao stamping, applied to the collection cut-off time.
    ''' </summary>
    Public Sub AlterarUtilizadorHoraLimiteRecolha(ByVal Utilizador As String, ByVal HoraLimiteRecolha As Date, ByVal Operador As String)
        Executar("UPDATE utilizadores SET horalimiterecolha = @p1, operador = @p2, data_alteracao = now() WHERE username = @p0", Utilizador, HoraLimiteRecolha, Operador)
    End Sub

    ''' <summary>
    ''' Copies every address of Origem to Destino. The column list comes from information_schema for
    ''' public.enderecos in ordinal order, leaving out cliente and any column with a default so
    ''' those get fresh values; for example, columns cliente, id (with default), nome and morada
    ''' give "nome, morada".
    ''' </summary>
    Public Sub CopiarAgenda(ByVal Origem As String, ByVal Destino As String)
        Dim cols = String.Join(", ", Coluna(Of String)("SELECT column_name FROM information_schema.columns WHERE table_schema = 'public' AND table_name = 'enderecos' " &
                                                       "AND column_default IS NULL AND column_name <> 'cliente' ORDER BY ordinal_position"))
        ' {0} appears in both the insert list and the select list, so the two keep the same order.
        ' cliente is set to @p1 (Destino), while the filter uses @p0 (Origem).
        Executar(String.Format("INSERT INTO enderecos (cliente, {0}) SELECT @p1, {0} FROM enderecos WHERE cliente = @p0", cols), Origem, Destino)
    End Sub

    Public Function verSeAcessoNegadoCE(ByVal Utilizador As String) As Boolean
        ' When Valor returns Nothing, the If falls back to False before CBool.
        Return CBool(If(Valor("SELECT acessonegadoce FROM utilizadores WHERE username = @p0", Utilizador), False))
    End Function

    ''' <summary>
    ''' Shared projection for the clsSimples lookups: username becomes codigo and nome becomes
    ''' descricao, and callers append the WHERE and ORDER BY.
    ''' </summary>
    Private Const SqlSimples As String = "SELECT username AS codigo, nome AS descricao FROM utilizadores "

    Public Function Pesquisa_Nome(ByVal Username As String) As clsSimples
        Return LerFicha(Of clsSimples)(SqlSimples & "WHERE username = @p0", Username)
    End Function

    Public Function Pesquisa_Nome_Conta_Faturacao(ByVal Conta_Faturacao As String) As clsSimples
        ' Several users can share a conta_faturacao; the ORDER BY fixes which of them comes first.
        Return LerFicha(Of clsSimples)(SqlSimples & "WHERE conta_faturacao = @p0 ORDER BY username", Conta_Faturacao)
    End Function

    Public Function listaClientesSimples() As List(Of clsSimples)
        ' A null cargo marks the client rows here; rows that have a cargo are listed through
        ' ListaSimplesCargo.
        Return LerLista(Of clsSimples)(SqlSimples & "WHERE cargo IS NULL ORDER BY username")
    End Function

    Public Function PesquisaClientesNome(ByVal nome As String) As List(Of clsSimples)
        ' Case-insensitive substring match through ILIKE, with the search text joined to the %
        ' signs inside SQL.
        Return LerLista(Of clsSimples)(SqlSimples & "WHERE cargo IS NULL AND nome ILIKE '%' || @p0 || '%' ORDER BY nome", nome)
    End Function

    Public Function ListaSimplesCargo(ByVal Cargo As String, ByVal Filial As String) As List(Of clsSimples)
        ' Passing Nothing as Filial makes @p1::text IS NULL true and lists that cargo across all
        ' branches; the cast gives the parameter a type in that test.
        Return LerLista(Of clsSimples)(SqlSimples & "WHERE cargo = @p0 AND (@p1::text IS NULL OR filial = @p1) ORDER BY nome", Cargo, Filial)
    End Function

    Public Function ListaClientesFilia(ByVal Filial As String) As List(Of String)
        ' Client usernames only (null cargo) of one branch, returned as plain strings.
        Return Coluna(Of String)("SELECT username FROM utilizadores WHERE cargo IS NULL AND filial = @p0 ORDER BY username", Filial)
    End Function

    Public Function getFaturacaoConsolidadeUsers() As List(Of String)
        ' faturacaoconsolidada serves directly as the boolean condition.
        Return Coluna(Of String)("SELECT username FROM utilizadores WHERE faturacaoconsolidada ORDER BY username")
    End Function

    ''' <summary>
    ''' Both end days are included: ::date drops any time part and the upper bound is the day after
    ''' DataFinal. For example, DataInicial and DataFinal on the same day cover that day from
    ''' midnight up to the next midnight.
    ''' </summary>
    Private Const SqlHistorico As String = "SELECT carta_porte, serie, cartaporte, data, estado, servico, nomedestinatario, cidadedestinatario, paisdestinatario, " &
        "total_pacotes, total_kgs FROM cartas_porte WHERE cliente = @p0 AND data >= @p1::date AND data < @p2::date + 1 ORDER BY data"

    ''' <summary>
    ''' Same query as getHistoricoCartasPorte2; this one returns the raw DataTable, while that one
    ''' maps rows to CartaPorteHistorico.
    ''' </summary>
    Public Function getHistoricoCartasPorte(ByVal Cliente As String, ByVal DataInicial As Date, ByVal DataFinal As Date) As DataTable
        Return Tabela(SqlHistorico, Cliente, DataInicial, DataFinal)
    End Function

    Public Function getHistoricoCartasPorte2(ByVal Cliente As String, ByVal DataInicial As Date, ByVal DataFinal As Date) As List(Of CartaPorteHistorico)
        Return LerLista(Of CartaPorteHistorico)(SqlHistorico, Cliente, DataInicial, DataFinal)
    End Function

    Public Function getHistoricoRecolhas(ByVal Cliente As String, ByVal DataInicial As Date, ByVal DataFinal As Date) As DataTable
        ' Same whole-day inclusive range as SqlHistorico, applied to datarecolhapedida.
        Return Tabela("SELECT * FROM recolhas WHERE cliente = @p0 AND datarecolhapedida >= @p1::date AND datarecolhapedida < @p2::date + 1 ORDER BY datarecolhapedida",
                      Cliente, DataInicial, DataFinal)
    End Function

    Public Function getCarregarAvisoExtendAreaUtilizador(ByVal Codigo_Postal As String, ByVal PaisOrigem As String, ByVal Localidade As String) As List(Of String)
        ' A warning with a null localidade applies to the whole postal code in that country.
        ' Otherwise localidade must match case-insensitively, with upper applied to both sides.
        ' Every matching warning is returned.
        Return Coluna(Of String)("SELECT aviso FROM avisos_area_extendida WHERE codigo_postal = @p0 AND pais = @p1 AND (localidade IS NULL OR upper(localidade) = upper(@p2))",
                                 Codigo_Postal, PaisOrigem, Localidade)
    End Function

    Private Const SqlTermos As String = "SELECT t.* FROM termos t WHERE t.ativo AND (@p1::text IS NULL OR t.tipo = @p1) " &
        "AND NOT EXISTS (SELECT 1 FROM termos_aceites a WHERE a.termo = t.id AND a.cliente = @p0) ORDER BY t.data DESC, t.id DESC"

    Private Sub Aceitar(ByVal Cliente As String, ByVal Tipo As String, ByVal Versao As String)
        ' Accepts every active row of the tipo (all types if Nothing), limited to one versao when
        ' Versao is given. ON CONFLICT DO NOTHING keeps a repeat acceptance from failing on rows
        ' that clash with a unique key.
        Executar("INSERT INTO termos_aceites (cliente, termo) SELECT @p0, id FROM termos WHERE ativo AND (@p1::text IS NULL OR tipo = @p1) " &
                 "AND (@p2::text IS NULL OR versao = @p2) ON CONFLICT DO NOTHING", Cliente, Tipo, Versao)
    End Sub

    Public Function getTermosAtivos(ByVal Cliente As String) As Termo
        ' Reads a Termo-type row through SqlTermos, whose ordering puts the newest unaccepted one
        ' first.
        Return LerFicha(Of Termo)(SqlTermos, Cliente, "Termo")
    End Function

    Public Sub AceitarTermos(ByVal Cliente As String)
        ' Versao is Nothing, so every active Termo is accepted, not only the one shown.
        Aceitar(Cliente, "Termo", Nothing)
    End Sub

    Public Function getAlertaAtivo(ByVal Cliente As String) As Alerta
        ' Same query as getTermosAtivos, restricted to the Alerta type.
        Return LerFicha(Of Alerta)(SqlTermos, Cliente, "Alerta")
    End Function

    Public Sub AceitarAlerta(ByVal Cliente As String)
        ' Accepts every active Alerta, since no version is given.
        Aceitar(Cliente, "Alerta", Nothing)
    End Sub

    Public Function getTermosEAlertaAtivos(ByVal Cliente As String) As List(Of TermoEAlerta)
        ' Nothing for the type lists unaccepted terms and alerts together.
        Return LerLista(Of TermoEAlerta)(SqlTermos, Cliente, Nothing)
    End Function

    Public Sub AceitarTermoEAlerta(ByVal Cliente As String, ByVal Versao As String)
        ' The type is left open and Versao picks which active rows are accepted. Nothing for
        ' Versao would accept every active term and alert.
        Aceitar(Cliente, Nothing, Versao)
    End Sub

    Public Sub RegistoResposta(ByVal Cliente As String, ByVal Resposta As String)
        ' Each call appends a new answer row, and earlier answers stay.
        Executar("INSERT INTO respostas_inquerito (cliente, resposta) VALUES (@p0, @p1)", Cliente, Resposta)
    End Sub

    Public Function GetSeClienteResposta(ByVal Cliente As String) As List(Of RespostaInquerito)
        ' Returns all of the client's answers in data order.
        Return LerLista(Of RespostaInquerito)("SELECT * FROM respostas_inquerito WHERE cliente = @p0 ORDER BY data", Cliente)
    End Function

    Public Function getPermissoesSistema() As List(Of PermissaoSistema)
        ' The full permission catalogue, the same table FichaCompleta joins against a user's
        ' granted set.
        Return LerLista(Of PermissaoSistema)("SELECT * FROM permissoes_sistema ORDER BY permissao")
    End Function
End Class
