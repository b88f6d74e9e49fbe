Imports System.Configuration
Imports System.Reflection
Imports Npgsql

''' <summary>
''' The shared base of the data classes: a connection from the host's "Transportes" setting,
''' commands with parameters (@p0, @p1, ... in the order given), DataTables, and rows mapped to
''' entities by column name.
''' </summary>
Public MustInherit Class dalBase

    <ThreadStatic> Private Shared transacao As NpgsqlTransaction
    Private Shared ReadOnly colunasTabela As New Concurrent.ConcurrentDictionary(Of String, List(Of String))

    Protected Shared Function Ligacao() As NpgsqlConnection
        Dim ligacaoNova As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Transportes").ConnectionString)
        ligacaoNova.Open()
        Return ligacaoNova
    End Function

    ''' <summary>
    ''' Runs the action in one transaction: every command inside it is undone if the action throws.
    ''' </summary>
    Protected Shared Sub EmTransacao(ByVal accao As Action)
        If transacao IsNot Nothing Then
            accao()
            Return
        End If
        Using ligacaoTransacao = Ligacao()
            transacao = ligacaoTransacao.BeginTransaction()
            Try
                accao()
                transacao.Commit()
            Finally
                transacao = Nothing
            End Try
        End Using
    End Sub

    Private Shared Function Executa(Of T)(ByVal sql As String, ByVal parametros() As Object, ByVal trabalho As Func(Of NpgsqlCommand, T)) As T
        Dim propria As NpgsqlConnection = Nothing
        Try
            Dim cmd As NpgsqlCommand
            If transacao IsNot Nothing Then
                cmd = New NpgsqlCommand(sql, transacao.Connection, transacao)
            Else
                propria = Ligacao()
                cmd = New NpgsqlCommand(sql, propria)
            End If
            Using cmd
                For i = 0 To parametros.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, ValorParametro(parametros(i)))
                Next
                Return trabalho(cmd)
            End Using
        Finally
            If propria IsNot Nothing Then propria.Dispose()
        End Try
    End Function

    Private Shared Function ValorParametro(ByVal valor As Object) As Object
        If valor Is Nothing Then Return DBNull.Value
        If TypeOf valor Is [Enum] Then Return Convert.ToInt32(valor)
        If TypeOf valor Is Char Then Return valor.ToString()
        Return valor
    End Function

    Protected Shared Function Tabela(ByVal sql As String, ParamArray parametros() As Object) As DataTable
        Return Executa(sql, parametros, Function(cmd)
                                            Dim dt As New DataTable()
                                            Using leitor = cmd.ExecuteReader()
                                                dt.Load(leitor)
                                            End Using
                                            Return dt
                                        End Function)
    End Function

    ''' <summary>Runs a command and returns the rows it touched.</summary>
    Protected Shared Function Executar(ByVal sql As String, ParamArray parametros() As Object) As Integer
        Return Executa(sql, parametros, Function(cmd) cmd.ExecuteNonQuery())
    End Function

    ''' <summary>The first column of the first row, or Nothing.</summary>
    Protected Shared Function Valor(ByVal sql As String, ParamArray parametros() As Object) As Object
        Dim resultado = Executa(sql, parametros, Function(cmd) cmd.ExecuteScalar())
        Return If(resultado Is DBNull.Value, Nothing, resultado)
    End Function

    Protected Shared Function LerLista(Of T As New)(ByVal sql As String, ParamArray parametros() As Object) As List(Of T)
        Return Mapear(Of T)(Tabela(sql, parametros))
    End Function

    ''' <summary>The first row as an entity, or Nothing when there is none.</summary>
    Protected Shared Function LerFicha(Of T As New)(ByVal sql As String, ParamArray parametros() As Object) As T
        Return LerLista(Of T)(sql, parametros).FirstOrDefault()
    End Function

    ''' <summary>The first column of every row.</summary>
    Protected Shared Function Coluna(Of T)(ByVal sql As String, ParamArray parametros() As Object) As List(Of T)
        Return Tabela(sql, parametros).Rows.Cast(Of DataRow).Select(Function(r) CType(Converter(r(0), GetType(T)), T)).ToList()
    End Function

    ''' <summary>
    ''' Fills a new entity from a row: each writable property takes the column of the same name,
    ''' compared without case.
    ''' </summary>
    Public Shared Function Mapear(Of T As New)(ByVal linha As DataRow) As T
        Dim entidade As New T()
        For Each prop In GetType(T).GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            If Not prop.CanWrite OrElse prop.GetIndexParameters().Length > 0 OrElse Not linha.Table.Columns.Contains(prop.Name) Then Continue For
            prop.SetValue(entidade, Converter(linha(prop.Name), prop.PropertyType))
        Next
        Return entidade
    End Function

    ''' <summary>Every row of the table as an entity.</summary>
    Public Shared Function Mapear(Of T As New)(ByVal dt As DataTable) As List(Of T)
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) Mapear(Of T)(r)).ToList()
    End Function

    Public Shared Function Converter(ByVal valor As Object, ByVal tipo As Type) As Object
        Dim base = If(Nullable.GetUnderlyingType(tipo), tipo)
        If valor Is Nothing OrElse valor Is DBNull.Value Then
            Return If(tipo.IsValueType AndAlso Nullable.GetUnderlyingType(tipo) Is Nothing, Activator.CreateInstance(tipo), Nothing)
        End If
        If base.IsInstanceOfType(valor) Then Return valor
        If base.IsEnum Then
            If TypeOf valor Is String Then Return [Enum].Parse(base, CStr(valor), True)
            Return [Enum].ToObject(base, Convert.ToInt32(valor))
        End If
        If base Is GetType(Guid) Then Return Guid.Parse(valor.ToString())
        If base Is GetType(Char) Then Return If(valor.ToString().Length > 0, valor.ToString()(0), Nothing)
        If base Is GetType(String) Then Return valor.ToString()
        If base Is GetType(TimeSpan) AndAlso TypeOf valor Is Date Then Return CDate(valor).TimeOfDay
        Return Convert.ChangeType(valor, base, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The columns of a table, from the database's catalogue (lower case).</summary>
    Protected Shared Function Colunas(ByVal nomeTabela As String) As List(Of String)
        Return colunasTabela.GetOrAdd(nomeTabela.ToLowerInvariant(), Function(t) Coluna(Of String)(
            "SELECT column_name FROM information_schema.columns WHERE table_schema = 'public' AND table_name = @p0 ORDER BY ordinal_position", t))
    End Function

    Private Shared Function ValoresEntidade(ByVal nomeTabela As String, ByVal entidade As Object) As Dictionary(Of String, Object)
        Dim cols = Colunas(nomeTabela)
        Dim valores As New Dictionary(Of String, Object)
        For Each prop In entidade.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            Dim nome = prop.Name.ToLowerInvariant()
            If prop.GetIndexParameters().Length = 0 AndAlso cols.Contains(nome) AndAlso Not valores.ContainsKey(nome) Then
                valores(nome) = prop.GetValue(entidade)
            End If
        Next
        Return valores
    End Function

    ''' <summary>
    ''' Inserts the entity into the table: every property named like a column, except those left
    ''' as Nothing (so the column's default applies). Returns the stored row.
    ''' </summary>
    Protected Shared Function InserirEntidade(ByVal nomeTabela As String, ByVal entidade As Object) As DataRow
        Dim valores = ValoresEntidade(nomeTabela, entidade).Where(Function(v) v.Value IsNot Nothing).ToList()
        Dim sql = String.Format("INSERT INTO {0} ({1}) VALUES ({2}) RETURNING *", nomeTabela,
                                String.Join(", ", valores.Select(Function(v) v.Key)),
                                String.Join(", ", valores.Select(Function(v, i) "@p" & i)))
        If valores.Count = 0 Then sql = String.Format("INSERT INTO {0} DEFAULT VALUES RETURNING *", nomeTabela)
        Return Tabela(sql, valores.Select(Function(v) v.Value).ToArray()).Rows(0)
    End Function

    ''' <summary>
    ''' Updates the row whose key columns hold the entity's key values with every other property
    ''' named like a column. Returns the rows changed.
    ''' </summary>
    Protected Shared Function AlterarEntidade(ByVal nomeTabela As String, ByVal entidade As Object, ParamArray chaves() As String) As Integer
        Dim valores = ValoresEntidade(nomeTabela, entidade)
        Dim chavesMin = chaves.Select(Function(c) c.ToLowerInvariant()).ToList()
        Dim campos = valores.Where(Function(v) Not chavesMin.Contains(v.Key)).ToList()
        Dim parametros = campos.Select(Function(v) v.Value).Concat(chavesMin.Select(Function(c) valores(c))).ToArray()
        Dim sql = String.Format("UPDATE {0} SET {1} WHERE {2}", nomeTabela,
                                String.Join(", ", campos.Select(Function(v, i) v.Key & " = @p" & i)),
                                String.Join(" AND ", chavesMin.Select(Function(c, i) c & " = @p" & (campos.Count + i))))
        Return Executar(sql, parametros)
    End Function

End Class
