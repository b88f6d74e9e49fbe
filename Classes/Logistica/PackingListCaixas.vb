Namespace Logistica
Partial Public Class PackingListCaixas
    Public Property PackingList As String
    ''' <summary>
    ''' Box counts per Localizador through clsLocalizadorNCaixas; the list is Nothing until
    ''' assigned.
    ''' </summary>
    Public Property Localizadores As List(Of clsLocalizadorNCaixas)
End Class
End Namespace
