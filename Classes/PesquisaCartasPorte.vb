Partial Public Class PesquisaCartasPorte
    Public Property Cliente As String
    Public Property CartaPorte As String
    Public Property Referencia As String
    Public Property NomeDestinatario As String
    Public Property Estado As String
    ''' <summary>
    ''' DataInicio and DataFim are nullable, so each bound can be left as Nothing.
    ''' </summary>
    Public Property DataInicio As Date?
    Public Property DataFim As Date?
End Class
