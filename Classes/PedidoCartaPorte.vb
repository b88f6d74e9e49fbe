Partial Public Class PedidoCartaPorte
    ''' <summary>
    ''' Nullable, so it can be Nothing when no Pedido value is set.
    ''' </summary>
    Public Property Pedido As Long?
    Public Property CartaPorte As String
    Public Property Cliente As String
    Public Property Servico As String
    ''' <summary>
    ''' Sender and recipient addresses are separate clsMorada objects.
    ''' </summary>
    Public Property MoradaRemetente As clsMorada
    Public Property MoradaDestinatario As clsMorada
    Public Property COD As Decimal
    Public Property PesoTotal As Decimal
    ''' <summary>
    ''' NCaixas is a Short, so it holds at most 32767, while PesoTotal and Altura are Decimals.
    ''' </summary>
    Public Property NCaixas As Short
    Public Property Altura As Decimal
    Public Property DescricaoVolumes As String
    Public Property TipoPacote As String
    Public Property Referencia As String
    Public Property DAC As Boolean
    Public Property Observacoes As String
    ''' <summary>
    ''' Erro is a String held on the request itself.
    ''' </summary>
    Public Property Erro As String
End Class
