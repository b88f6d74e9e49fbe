''' <summary>
''' Builds one page of any table for a grid, with an optional search on one column and a sort, from
''' names that arrive as text. Table and column names reach the SQL only after being checked against
''' the table's columns and quoted; the search text and the paging values are bound as parameters.
''' Operadores maps each grid condition code to a SQL template. The row count is taken first,
''' because it decides how the requested page is clamped before the page query runs.
''' </summary>
Public Class dalJQLista
    Inherits dalBase

    ''' <summary>
    ''' {0} is the quoted column and {1} its database type. The comparison codes cast the search
    ''' text to the column's type, while the pattern codes compare the column as text with ILIKE and
    ''' so ignore case.
    ''' </summary>
    Private Shared ReadOnly Operadores As New Dictionary(Of String, String) From {
        {"eq", "{0} = CAST(@p0 AS {1})"}, {"ne", "{0} <> CAST(@p0 AS {1})"}, {"lt", "{0} < CAST(@p0 AS {1})"},
        {"le", "{0} <= CAST(@p0 AS {1})"}, {"gt", "{0} > CAST(@p0 AS {1})"}, {"ge", "{0} >= CAST(@p0 AS {1})"},
        {"bw", "{0}::text ILIKE @p0 || '%'"}, {"bn", "{0}::text NOT ILIKE @p0 || '%'"},
        {"ew", "{0}::text ILIKE '%' || @p0"}, {"en", "{0}::text NOT ILIKE '%' || @p0"},
        {"cn", "{0}::text ILIKE '%' || @p0 || '%'"}, {"nc", "{0}::text NOT ILIKE '%' || @p0 || '%'"}}

    Public Shared Function GetInstance() As dalJQLista
        Return New dalJQLista()
    End Function

    ''' <summary>
    ''' A page of the table: Ordem True sorts ascending; the page asked for is kept within 1 and the
    ''' last page. Names are checked against the catalogue; the search text goes in as a parameter.
    ''' </summary>
    Public Function Lista(ByVal Tabela As String, ByVal Chave As String, ByVal Pagina As Short, ByVal Tamanho As Short, ByVal Campo_Ordenacao As String, ByVal Ordem As Boolean, ByVal Pesquisa_Campo As String, ByVal Pesquisa_Texto As String, ByVal Pesquisa_Condicao As String) As clsJQLista
        If Tamanho < 1 Then Throw New ArgumentException("Tamanho de página inválido.")
        Dim colunasTabela = If(String.IsNullOrEmpty(Tabela), New List(Of String), Colunas(Tabela))
        If colunasTabela.Count = 0 Then Throw New ArgumentException("Tabela inválida: " & Tabela)
        ' Lower-cases and double-quotes a column name once it is found in the table's column list,
        ' and throws ArgumentException otherwise.
        Dim nome = Function(campo As String)
                       If Not colunasTabela.Contains(campo.ToLowerInvariant()) Then Throw New ArgumentException("Campo inválido: " & campo)
                       Return """" & campo.ToLowerInvariant() & """"
                   End Function
        Dim sqlTabela = " FROM """ & Tabela.ToLowerInvariant() & """"
        Dim parametros As New List(Of Object)
        If Not String.IsNullOrEmpty(Pesquisa_Campo) Then
            Dim formato As String = Nothing
            If Pesquisa_Condicao Is Nothing OrElse Not Operadores.TryGetValue(Pesquisa_Condicao.ToLowerInvariant(), formato) Then Throw New ArgumentException("Condição de pesquisa inválida: " & Pesquisa_Condicao)
            Dim texto = If(Pesquisa_Texto, "")
            ' Backslash is escaped first, then % and _, so ILIKE, whose escape character is
            ' backslash, matches the text literally; for example 50% becomes 50\%.
            If formato.Contains("ILIKE") Then texto = texto.Replace("\", "\\").Replace("%", "\%").Replace("_", "\_")
            ' The column's type name comes from pg_attribute and fills {1}, so eq on a numeric
            ' column becomes CAST(@p0 AS numeric).
            Dim tipo = Valor("SELECT atttypid::regtype::text FROM pg_attribute WHERE attrelid = @p0::regclass AND attname = @p1", Tabela.ToLowerInvariant(), Pesquisa_Campo.ToLowerInvariant())
            sqlTabela &= " WHERE " & String.Format(formato, nome(Pesquisa_Campo), tipo)
            parametros.Add(texto)
        End If
        Dim ordenacao As New List(Of String)
        If Not String.IsNullOrEmpty(Campo_Ordenacao) Then ordenacao.Add(nome(Campo_Ordenacao) & If(Ordem, " ASC", " DESC"))
        ' Chave goes last as a tie-breaker, so rows with equal sort values keep a fixed order from
        ' page to page.
        If Not String.IsNullOrEmpty(Chave) Then ordenacao.Add(nome(Chave))

        Dim resultado As New clsJQLista With {.Registos = CInt(Valor("SELECT count(*)" & sqlTabela, parametros.ToArray()))}
        ' Example: 45 rows at 10 per page give Total 5; Pagina 9 is clamped to 5 and Pagina 0 to
        ' 1. With no rows Total is 0 and Pagina still becomes 1, so the offset stays 0.
        resultado.Total = CInt(Math.Ceiling(resultado.Registos / Tamanho))
        resultado.Pagina = Math.Max(1, Math.Min(Pagina, resultado.Total))
        ' LIMIT and OFFSET take the next free placeholders: @p1 and @p2 after a search parameter,
        ' @p0 and @p1 without one.
        Dim n = parametros.Count
        parametros.Add(CInt(Tamanho))
        parametros.Add((resultado.Pagina - 1) * Tamanho)
        resultado.Linhas = dalBase.Tabela("SELECT *" & sqlTabela & If(ordenacao.Count > 0, " ORDER BY " & String.Join(", ", ordenacao), "") &
                                  " LIMIT @p" & n & " OFFSET @p" & (n + 1), parametros.ToArray())
        Return resultado
    End Function
End Class
