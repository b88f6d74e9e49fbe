Partial Public Class Reclamacao
    Public Property ID As Guid
    Public Property Numero As String
    Public Property CartaPorte As String
    ''' <summary>
    ''' TipoId and TipoEmbalagemId are strings kept beside the Tipo and TipoEmbalagem objects;
    ''' TipoReclamacao.Tipo itself is a Short.
    ''' </summary>
    Public Property TipoId As String
    Public Property TipoEmbalagemId As String
    Public Property Descricao As String
    ''' <summary>
    ''' Aberta is a plain Boolean defaulting to False.
    ''' </summary>
    Public Property Aberta As Boolean
    ''' <summary>
    ''' Data and DataFecho are nullable and can be Nothing.
    ''' </summary>
    Public Property Data As Date?
    Public Property DataFecho As Date?
    Public Property ObservacoesFecho As String
    Public Property Operador As String
    Public Property Tipo As TipoReclamacao
    Public Property TipoEmbalagem As clsTipos_Pacote
End Class
