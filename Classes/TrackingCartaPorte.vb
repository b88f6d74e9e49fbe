Partial Public Class TrackingCartaPorte
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property ReferenciaCliente As String
    Public Property Data As Date
    Public Property Estado As String
    Public Property NomeDestinatario As String
    Public Property CidadeDestinatario As String
    Public Property PaisDestinatario As String
    ''' <summary>
    ''' List of clsCP_Estados, Nothing until assigned; each item keeps Carta_Porte as an Integer
    ''' with Serie, while this type holds CartaPorte as a String.
    ''' </summary>
    Public Property Estados As List(Of clsCP_Estados)
End Class
