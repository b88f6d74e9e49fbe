Partial Public Class PedidoCotacao
    ''' <summary>
    ''' Names and postal codes for origin and destination; PaisDestino itself is declared in
    ''' PedidoCotacao.Cotar.vb.
    ''' </summary>
    Public Property PaisOrigemNome As String
    Public Property CodigoPostalOrigem As String
    Public Property LocalidadeOrigem As String
    Public Property PaisDestinoNome As String
    Public Property CodigoPostalDestino As String
    Public Property LocalidadeDestino As String
    Public Property TipoPacoteNome As String
    ''' <summary>
    ''' COD and Seguro each pair a Boolean flag with a separate Decimal value, so a value may be set
    ''' while its flag is False.
    ''' </summary>
    Public Property COD As Boolean
    Public Property CODValor As Decimal
    Public Property Seguro As Boolean
    Public Property SeguroValor As Decimal
    ''' <summary>
    ''' DAC and the delivery and Saturday options are plain Booleans, False when unset.
    ''' </summary>
    Public Property DAC As Boolean
    Public Property EntregaParticulares As Boolean
    Public Property SaidaSabado As Boolean
    Public Property EntregaSabado As Boolean
End Class
