Partial Public Class ClienteCartasPorte
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property Cliente As String
    Public Property Data As Date
    Public Property Servico As String
    Public Property NomeDestinatario As String
    ''' <summary>
    ''' City and country of the recipient, which TrackingCartaPorte also carries.
    ''' </summary>
    Public Property CidadeDestinatario As String
    Public Property PaisDestinatario As String
    ''' <summary>
    ''' Total_Pacotes is an Integer count and Total_Kgs a Decimal weight; both read 0 when unset.
    ''' </summary>
    Public Property Total_Pacotes As Integer
    Public Property Total_Kgs As Decimal
End Class
