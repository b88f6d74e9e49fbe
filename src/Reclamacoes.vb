' Manages complaints and their attachment files on top of DAL.Reclamacoes: it reads types and
' lists, writes complaint records, and closes and reopens them. Attachments are the only part that
' touches the file system. InserirAnexo copies the source file into a per-complaint folder under
' the configured PastaAnexos before recording it, and EliminarAnexo removes the record before
' deleting the file. Fechar, Reabrir and both attachment methods reject Nothing arguments up
' front, while Gravar, Inserir and Alterar forward to the data layer as given.
Imports System.IO
Imports Classes

Public Class Reclamacoes

#Region "Validação"
    Overloads Shared Function Valida(umaReclamacao As Classes.Reclamacao) As Boolean
        Dim msg As String = ""
        If umaReclamacao Is Nothing Then Throw New Exception("Reclamação inválida.")
        If msg <> "" Then Throw New Exception(msg)
        Return True
    End Function
#End Region

    Public Overloads Shared Function getTiposReclamacao() As Generic.List(Of Classes.TipoReclamacao)
        Return DAL.Reclamacoes.GetInstance.getTiposReclamacao
    End Function
    Public Overloads Shared Function getTipoReclamacao(Tipo As Short) As Classes.TipoReclamacao
        Return DAL.Reclamacoes.GetInstance.getTipoReclamacao(Tipo)
    End Function

    Overloads Shared Sub Gravar(umaReclamacao As Classes.Reclamacao)
        Call DAL.Reclamacoes.GetInstance.Gravar(umaReclamacao)
    End Sub
    ''' <summary>
    ''' Closing requires non-empty closing remarks. Both checks run before the DAL call, so nothing
    ''' is written when the remarks are missing.
    ''' </summary>
    Public Overloads Shared Sub Fechar(umaReclamacao As Classes.Reclamacao)

        If umaReclamacao Is Nothing Then Throw New Exception("Reclamação inválida")
        If String.IsNullOrEmpty(umaReclamacao.ObservacoesFecho) Then Throw New Exception("Tem de especificar a descrição do fecho")

        Call DAL.Reclamacoes.GetInstance.Fechar(umaReclamacao)

    End Sub
    Overloads Shared Sub Inserir(umaReclamacao As Classes.Reclamacao)
        Call DAL.Reclamacoes.GetInstance.Inserir(umaReclamacao)
    End Sub
    Overloads Shared Sub Alterar(umaReclamacao As Classes.Reclamacao)
        Call DAL.Reclamacoes.GetInstance.Alterar(umaReclamacao)
    End Sub

    ''' <summary>
    ''' The record is removed first, so if that call throws, the file stays on disk. Any failure
    ''' when deleting the file afterwards is swallowed, and the operation counts as done once the
    ''' data layer succeeds.
    ''' </summary>
    Overloads Shared Sub EliminarAnexo(umAnexo As Classes.ReclamacaoAnexo)

        If umAnexo Is Nothing Then Throw New Exception("Anexo inválido")
        If Not umAnexo.Anexo.HasValue Then Throw New Exception("ID do anexo inválido")
        If String.IsNullOrEmpty(umAnexo.Operador) Then Throw New Exception("Operador inválido")

        Call DAL.Reclamacoes.GetInstance.EliminarAnexo(umAnexo)
        Try
            Call IO.File.Delete(umAnexo.Caminho)
        Catch ex As Exception
            ' Falhou a eliminação do ficheiro, mas vamos ignorar
        End Try

    End Sub

    ''' <summary>
    ''' On entry, Caminho must point at the source file; on exit it holds the stored copy's path.
    ''' For a source named fatura.pdf, Nome becomes fatura.pdf and Caminho becomes a new GUID plus
    ''' .pdf inside the Numero subfolder of PastaAnexos. Same-named uploads therefore never
    ''' overwrite each other, and the source is copied, not moved.
    ''' </summary>
    Overloads Shared Sub InserirAnexo(umAnexo As Classes.ReclamacaoAnexo)

        If umAnexo Is Nothing Then Throw New Exception("Anexo inválido")
        If Not umAnexo.Reclamacao.HasValue Then Throw New Exception("Reclamação inválida")
        If Not IO.File.Exists(umAnexo.Caminho) Then Throw New Exception("O ficheiro original não foi encontrado")
        If String.IsNullOrEmpty(umAnexo.Operador) Then Throw New Exception("Operador inválido")

        If Not IO.Directory.Exists(BLL.bllConfiguracao.Parametros.PastaAnexos) Then Throw New Exception("A pasta dos anexos não foi encontrada")

        Dim PastaReclamacao As String = Path.Combine(BLL.bllConfiguracao.Parametros.PastaAnexos, umAnexo.Numero)
        ' The per-complaint subfolder is created on the first attachment for that Numero. Later
        ' attachments reuse it.
        If Not IO.Directory.Exists(PastaReclamacao) Then IO.Directory.CreateDirectory(PastaReclamacao)

        Dim tmp As New IO.FileInfo(umAnexo.Caminho)
        umAnexo.Nome = tmp.Name
        umAnexo.Caminho = Path.Combine(PastaReclamacao, Guid.NewGuid.ToString & tmp.Extension)

        tmp.CopyTo(umAnexo.Caminho)

        Call DAL.Reclamacoes.GetInstance.InserirAnexo(umAnexo)

    End Sub

    Public Overloads Shared Function ListaAbertas() As DataTable
        Return DAL.Reclamacoes.GetInstance.ListaAbertas
    End Function

    Public Overloads Shared Function ListaHistorico(DataInicio As Date, DataFim As Date) As DataTable
        Return DAL.Reclamacoes.GetInstance.ListaHistorico(DataInicio, DataFim)
    End Function

    Public Overloads Shared Sub Reabrir(umaReclamacao As Classes.Reclamacao)
        If umaReclamacao Is Nothing Then Throw New Exception("Reclamação inválida")
        Call DAL.Reclamacoes.GetInstance.Reabrir(umaReclamacao)
    End Sub

End Class
