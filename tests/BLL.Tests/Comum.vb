' The tests share one database and the BLL's shared caches: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Helpers shared by the tests: unique keys, and the mails in the pickup folder.
''' </summary>
Public Module Comum

    Public Const PastaMail As String = "/tmp/transportes-mail"

    ''' <summary>A short key of the test's own: the prefix and a unique suffix.</summary>
    Public Function Chave(ByVal prefixo As String, Optional ByVal tamanho As Integer = 6) As String
        Return prefixo & Guid.NewGuid().ToString("N").Substring(0, tamanho).ToUpper()
    End Function

    ''' <summary>The text of every mail in the pickup folder that contains the given text.</summary>
    Public Function Mails(ByVal contem As String) As List(Of String)
        If Not IO.Directory.Exists(PastaMail) Then Return New List(Of String)
        Return IO.Directory.GetFiles(PastaMail, "*.eml").Select(Function(f) IO.File.ReadAllText(f)).Where(Function(t) t.Contains(contem)).ToList()
    End Function

    ''' <summary>The PDF's text, as the report stand-in writes it (uncompressed).</summary>
    Public Function TextoPDF(ByVal pdf As Classes.EtiquetaPDFReturn) As String
        Assert.NotNull(pdf)
        Dim texto = Text.Encoding.GetEncoding(28591).GetString(pdf.PDF)
        Assert.StartsWith("%PDF", texto)
        Return texto
    End Function

    ''' <summary>The message of the exception the action throws.</summary>
    Public Function Erro(ByVal acao As Action) As String
        Return Assert.ThrowsAny(Of Exception)(acao).Message
    End Function

    ''' <summary>Plain SQL for rows other systems feed, or rows no BLL member reads back: the first cell.</summary>
    Public Function Sql(ByVal texto As String, ParamArray v() As Object) As Object
        Using c As New Npgsql.NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("Transportes").ConnectionString)
            c.Open()
            Dim cmd As New Npgsql.NpgsqlCommand(texto, c)
            For i = 0 To v.Length - 1 : cmd.Parameters.AddWithValue("p" & i, v(i)) : Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

End Module
