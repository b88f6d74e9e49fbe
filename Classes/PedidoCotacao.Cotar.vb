Partial Public Class PedidoCotacao
    ''' <summary>
    ''' Partial, so these fields and those in PedidoCotacao.vb form one PedidoCotacao class.
    ''' </summary>
    Public Property Cliente As String
    Public Property PaisDestino As String
    Public Property TipoPacote As String
    ''' <summary>
    ''' Volumes is an Integer and the weight and dimensions are Decimals, all 0 when unset.
    ''' </summary>
    Public Property Volumes As Integer
    Public Property Peso As Decimal
    Public Property Comprimento As Decimal
    Public Property Largura As Decimal
    Public Property Altura As Decimal
End Class
