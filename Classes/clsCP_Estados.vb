Partial Public Class clsCP_Estados
    Public Property ID As Long
    ''' <summary>
    ''' Carta_Porte is an Integer paired with Serie, as in clsCP_Pacotes and CartaPorteHistorico.
    ''' </summary>
    Public Property Carta_Porte As Integer
    Public Property Serie As String
    Public Property Estado As String
    Public Property Data As Date
    Public Property Observacoes As String
    ''' <summary>
    ''' Observacoes and Operador are plain strings recorded with each state.
    ''' </summary>
    Public Property Operador As String
End Class
