Namespace Logistica
Partial Public Class PackingListCaixa
    Public Property PackingList As String
    Public Property Cliente As String
    Public Property Data As Date
    ''' <summary>
    ''' DataFinalizado is nullable and can be Nothing, while Data reads Date.MinValue if never
    ''' assigned.
    ''' </summary>
    Public Property DataFinalizado As Date?
    Public Property NCaixas As Integer
End Class
End Namespace
