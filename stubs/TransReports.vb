' Stand-in for the report renderer (TransReports), which is not rebuilt here: each member turns the
' data it is given into a small uncompressed PDF of plain text lines, one line a value.
Imports System.Collections
Imports System.Reflection
Imports System.Text

Namespace TransReports

    Public Class Gerar

        Public Shared Function GerarEtiquetaPDF(ByVal Dados As DataTable, ByVal Formato As Object, ByVal Posicao As Short) As List(Of EtiquetaPDFReturn)
            ' One label a row (a parcel of the note).
            Return Dados.Rows.Cast(Of DataRow).Select(Function(r, i) Documento("Etiqueta " & (i + 1), r, Formato, Posicao)).ToList()
        End Function

        Public Shared Function GerarEtiquetaPDFResumo(ByVal Dados As DataTable) As EtiquetaPDFReturn
            Return Documento("Resumo", Dados)
        End Function

        Public Shared Function GerarFechoDia(ByVal Dados As DataTable, ByVal Dia As Date, ByVal Cliente As Object, ByVal Centro As Object) As EtiquetaPDFReturn
            Return Documento("Fecho do dia", Dia, Cliente, Centro, Dados)
        End Function

        Public Shared Function GerarGuiaEsperaLevantamento(ByVal Dados As DataTable) As EtiquetaPDFReturn
            Return Documento("Guia", Dados)
        End Function

        Public Shared Function GerarGuiaEntregasCOD(ByVal Estafeta As String, ByVal Data As Date, ByVal Lista As Object) As EtiquetaPDFReturn
            Return Documento("Guia de entregas COD", Estafeta, Data, Lista)
        End Function

        Public Shared Function GerarGuiaEntregasCODTodos(ByVal Data As Date, ByVal Lista As Object) As EtiquetaPDFReturn
            Return Documento("Guia de entregas COD", Data, Lista)
        End Function

        Public Shared Function ImprimirReclamacao(ByVal CartaPorte As Object) As EtiquetaPDFReturn
            Return Documento("Reclamação", CartaPorte)
        End Function

        Public Shared Function GerarAceitacaoTermosEAlertas(ByVal Registo As Object) As EtiquetaPDFReturn
            Return Documento("Aceitação de termos e alertas", Registo)
        End Function

        Public Shared Function ImprimirTabela(ByVal Tabelas As Object, ByVal Tipo As String, ByVal Agrupar As Boolean) As EtiquetaPDFReturn
            Return Documento("Tabela de preços", Tipo, Tabelas)
        End Function

        Public Shared Function GerarGuiaEstafetaRecolhas(ByVal Nome As String, ByVal Dia As Date, ByVal Recolhas As Object) As EtiquetaPDFReturn
            Return Documento("Guia de recolhas", Nome, Dia, Recolhas)
        End Function

        Public Shared Function GerarCTTFecho(ByVal Sessao As Object, ByVal Remetente As Object, ByVal Centro As Object) As List(Of EtiquetaPDFReturn)
            Return New List(Of EtiquetaPDFReturn) From {Documento("Fecho CTT", Sessao, Remetente, Centro)}
        End Function

        Public Shared Function ImprimirSessao(ByVal Sessao As Object) As EtiquetaPDFReturn
            Return Documento("Sessão de picagem", Sessao)
        End Function

        Public Shared Function GerarEtiquetaLogisticaPDF(ByVal Caixas As Object) As EtiquetaPDFReturn
            Return Documento("Etiquetas de caixas", Caixas)
        End Function

        Public Shared Function GerarEtiquetaLogisticaPackingListPDF(ByVal Dados As Object) As EtiquetaPDFReturn
            Return Documento("Packing list", Dados)
        End Function

        Public Shared Function GerarEtiquetaEntradaCaixaPDF(ByVal PackingList As String) As EtiquetaPDFReturn
            Return Documento("Entrada de caixas", PackingList)
        End Function

        Public Shared Function GerarPedidoExpedicaoReportPDF(ByVal Dados As Object) As EtiquetaPDFReturn
            Return Documento("Pedido de expedição", Dados)
        End Function

        ''' <summary>The title and every value given, as text lines of a PDF.</summary>
        Private Shared Function Documento(ByVal Titulo As String, ParamArray Dados() As Object) As EtiquetaPDFReturn
            Dim linhas As New List(Of String) From {Titulo}
            For Each dado In Dados
                Escrever(dado, linhas, 0)
            Next
            Return New EtiquetaPDFReturn With {.Nome = Titulo & ".pdf", .PDF = PDF(linhas)}
        End Function

        Private Shared Sub Escrever(ByVal dado As Object, ByVal linhas As List(Of String), ByVal nivel As Integer)
            If dado Is Nothing OrElse nivel > 2 Then Return
            Dim margem = New String(" "c, nivel * 2)
            If TypeOf dado Is DataSet Then
                For Each t As DataTable In CType(dado, DataSet).Tables
                    Escrever(t, linhas, nivel)
                Next
            ElseIf TypeOf dado Is DataTable Then
                For Each r As DataRow In CType(dado, DataTable).Rows
                    Escrever(r, linhas, nivel)
                Next
            ElseIf TypeOf dado Is DataRow Then
                Dim r = CType(dado, DataRow)
                linhas.AddRange(r.Table.Columns.Cast(Of DataColumn).Select(Function(c) margem & c.ColumnName & ": " & r(c).ToString()))
            ElseIf Simples(dado.GetType()) Then
                linhas.Add(margem & dado.ToString())
            ElseIf TypeOf dado Is IEnumerable Then
                For Each item In CType(dado, IEnumerable)
                    Escrever(item, linhas, nivel)
                Next
            Else
                For Each prop In dado.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                    If prop.GetIndexParameters().Length > 0 Then Continue For
                    Dim valor = prop.GetValue(dado)
                    If valor Is Nothing Then Continue For
                    If Simples(valor.GetType()) Then
                        linhas.Add(margem & prop.Name & ": " & valor.ToString())
                    Else
                        linhas.Add(margem & prop.Name & ":")
                        Escrever(valor, linhas, nivel + 1)
                    End If
                Next
            End If
        End Sub

        Private Shared Function Simples(ByVal tipo As Type) As Boolean
            Return tipo.IsPrimitive OrElse tipo.IsEnum OrElse tipo Is GetType(String) OrElse tipo Is GetType(Decimal) OrElse
                tipo Is GetType(Date) OrElse tipo Is GetType(Guid) OrElse tipo Is GetType(TimeSpan)
        End Function

        ''' <summary>A PDF 1.4 file of the lines, 60 a page, in Helvetica.</summary>
        Private Shared Function PDF(ByVal linhas As List(Of String)) As Byte()
            Dim paginas = Enumerable.Range(0, Math.Max(1, CInt(Math.Ceiling(linhas.Count / 60)))).Select(Function(p) linhas.Skip(p * 60).Take(60).ToList()).ToList()
            Dim objetos As New List(Of String)
            objetos.Add("<< /Type /Catalog /Pages 2 0 R >>")
            objetos.Add("<< /Type /Pages /Kids [" & String.Join(" ", paginas.Select(Function(p, i) (4 + i * 2) & " 0 R")) & "] /Count " & paginas.Count & " >>")
            objetos.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
            For Each pagina In paginas
                Dim conteudo As New StringBuilder("BT /F1 9 Tf 12 TL 36 806 Td")
                For Each linha In pagina
                    conteudo.Append(" (").Append(linha.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)").Replace(vbCr, " ").Replace(vbLf, " ")).Append(") Tj T*")
                Next
                conteudo.Append(" ET")
                objetos.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (objetos.Count + 2) & " 0 R >>")
                objetos.Add("<< /Length " & Latin1.GetByteCount(conteudo.ToString()) & " >>" & vbLf & "stream" & vbLf & conteudo.ToString() & vbLf & "endstream")
            Next
            Dim ficheiro As New StringBuilder("%PDF-1.4" & vbLf)
            Dim posicoes As New List(Of Integer)
            For i = 0 To objetos.Count - 1
                posicoes.Add(Latin1.GetByteCount(ficheiro.ToString()))
                ficheiro.Append(i + 1).Append(" 0 obj" & vbLf).Append(objetos(i)).Append(vbLf & "endobj" & vbLf)
            Next
            Dim xref = Latin1.GetByteCount(ficheiro.ToString())
            ficheiro.Append("xref" & vbLf & "0 " & (objetos.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each p In posicoes
                ficheiro.Append(p.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            ficheiro.Append("trailer" & vbLf & "<< /Size " & (objetos.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            Return Latin1.GetBytes(ficheiro.ToString())
        End Function

        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    End Class

End Namespace
