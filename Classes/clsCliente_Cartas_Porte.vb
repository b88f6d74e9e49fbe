Partial Public Class clsCliente_Cartas_Porte
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property Cliente As String
    Public Property Data As Date
    Public Property Servico As String
    Public Property Estado As String
    ''' <summary>
    ''' DataEstado is nullable, unlike Data, so a row can carry an Estado with no date for it.
    ''' </summary>
    Public Property DataEstado As Date?
    Public Property NomeDestinatario As String
    Public Property CidadeDestinatario As String
    Public Property PaisDestinatario As String
    Public Property Num_Carta_Porte_Ext As String
    Public Property Observacoes As String
    ''' <summary>
    ''' Erro_Faturacao and AcompanhamentoManual are plain flags that default to False.
    ''' </summary>
    Public Property Erro_Faturacao As Boolean
    Public Property AcompanhamentoManual As Boolean
End Class
