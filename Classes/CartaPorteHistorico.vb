Partial Public Class CartaPorteHistorico
    ''' <summary>
    ''' Carta_Porte is an Integer paired with Serie, as in clsCP_Estados and clsCP_Pacotes, rather
    ''' than the String most other types use.
    ''' </summary>
    Public Property Carta_Porte As Integer
    Public Property Serie As String
    Public Property Data As Date
    Public Property Servico As String
    Public Property NomeDestinatario As String
    Public Property Estado As String
End Class
