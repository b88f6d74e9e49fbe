''' <summary>
''' Persists complaints, their attachments and the complaint type list. Gravar picks between Inserir
''' and Alterar by whether a row with the complaint's ID exists. Inserir also fills in the number
''' and date that come back from the new row. Fechar and Reabrir toggle the open flag in the
''' database and on the passed object together, while Alterar leaves that flag and the closing
''' fields alone.
''' </summary>
Public Class Reclamacoes
    Inherits dalBase

    Public Shared Function GetInstance() As Reclamacoes
        Return New Reclamacoes()
    End Function

    Public Function getTiposReclamacao() As List(Of TipoReclamacao)
        Return LerLista(Of TipoReclamacao)("SELECT * FROM tipos_reclamacao ORDER BY tipo")
    End Function

    Public Function getTipoReclamacao(ByVal Tipo As Short) As TipoReclamacao
        Return LerFicha(Of TipoReclamacao)("SELECT * FROM tipos_reclamacao WHERE tipo = @p0", Tipo)
    End Function

    Public Sub Gravar(ByVal umaReclamacao As Reclamacao)
        ' OrElse skips the lookup when the ID is empty, so a new complaint never costs a query.
        If umaReclamacao.ID = Guid.Empty OrElse Valor("SELECT 1 FROM reclamacoes WHERE id = @p0", umaReclamacao.ID) Is Nothing Then
            Inserir(umaReclamacao)
        Else
            Alterar(umaReclamacao)
        End If
    End Sub

    Public Sub Fechar(ByVal umaReclamacao As Reclamacao)
        ' The closing date is set by the server and is not copied back to the object; only Aberta
        ' is updated locally.
        Executar("UPDATE reclamacoes SET aberta = false, datafecho = now(), observacoesfecho = @p1 WHERE id = @p0", umaReclamacao.ID, umaReclamacao.ObservacoesFecho)
        umaReclamacao.Aberta = False
    End Sub

    Public Sub Inserir(ByVal umaReclamacao As Reclamacao)
        If umaReclamacao.ID = Guid.Empty Then umaReclamacao.ID = Guid.NewGuid()
        umaReclamacao.Aberta = True
        Dim linha = InserirEntidade("reclamacoes", umaReclamacao)
        ' Numero and Data are not set here; they are read from the row that the insert returns.
        umaReclamacao.Numero = linha("numero").ToString()
        umaReclamacao.Data = CDate(linha("data"))
    End Sub

    Public Sub Alterar(ByVal umaReclamacao As Reclamacao)
        ' Only these five columns change, so the number, date, open flag and closing data survive
        ' an edit.
        Executar("UPDATE reclamacoes SET cartaporte = @p1, tipoid = @p2, tipoembalagemid = @p3, descricao = @p4, operador = @p5 WHERE id = @p0",
                 umaReclamacao.ID, umaReclamacao.CartaPorte, umaReclamacao.TipoId, umaReclamacao.TipoEmbalagemId, umaReclamacao.Descricao, umaReclamacao.Operador)
    End Sub

    Public Sub EliminarAnexo(ByVal umAnexo As ReclamacaoAnexo)
        Executar("DELETE FROM reclamacoes_anexos WHERE anexo = @p0", umAnexo.Anexo)
    End Sub

    Public Sub InserirAnexo(ByVal umAnexo As ReclamacaoAnexo)
        ' The attachment's key is taken from the inserted row and overwrites whatever the object
        ' held.
        umAnexo.Anexo = CType(InserirEntidade("reclamacoes_anexos", umAnexo)("anexo"), Guid)
    End Sub

    Public Function ListaAbertas() As DataTable
        Return Tabela("SELECT * FROM reclamacoes WHERE aberta ORDER BY data")
    End Function

    Public Function ListaHistorico(ByVal DataInicio As Date, ByVal DataFim As Date) As DataTable
        ' The end day is inclusive: data is compared below DataFim's date plus one day.
        Return Tabela("SELECT * FROM reclamacoes WHERE data >= @p0::date AND data < @p1::date + 1 ORDER BY data", DataInicio, DataFim)
    End Function

    Public Sub Reabrir(ByVal umaReclamacao As Reclamacao)
        ' Reopening clears the closing date but keeps observacoesfecho from the earlier close.
        Executar("UPDATE reclamacoes SET aberta = true, datafecho = NULL WHERE id = @p0", umaReclamacao.ID)
        umaReclamacao.Aberta = True
    End Sub

End Class
