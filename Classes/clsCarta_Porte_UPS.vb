Partial Public Class clsCarta_Porte_UPS
    Public Property ID As Guid
    ''' <summary>
    ''' Carta_Porte is an Integer kept next to Serie, while CartaPorte is the text form of the key.
    ''' </summary>
    Public Property Carta_Porte As Integer
    Public Property Serie As String
    Public Property CartaPorte As String
    Public Property Num_Carta_Porte_Ext As String
    Public Property Cliente As String
    Public Property Data As Date
    Public Property NomeDestinatario As String
    Public Property PaisDestinatario As String
    ''' <summary>
    ''' Pacotes holds the packages as clsCP_Pacotes items.
    ''' </summary>
    Public Property Pacotes As List(Of clsCP_Pacotes)
End Class
