Namespace Logistica
Partial Public Class clsCaixa
    Public Property Caixa As Guid
    Public Property Barcode As String
    Public Property Cliente As String
    Public Property Localizador As String
    Public Property PackingList As String
    Public Property PedidoCliente As String
    ''' <summary>
    ''' An object of clsPosicao_Logistica rather than the String used by EntradaCaixa.Posicao.
    ''' </summary>
    Public Property Posicao_Logistica As clsPosicao_Logistica
    Public Property Data As Date
    ''' <summary>
    ''' DataPicagem, Pedido_Expedicao and DataSaida are nullable and can be Nothing, while Data is
    ''' non-nullable and reads Date.MinValue if never set.
    ''' </summary>
    Public Property DataPicagem As Date?
    Public Property Pedido_Expedicao As Guid?
    Public Property Carta_Porte As String
    Public Property DataSaida As Date?
End Class
End Namespace
