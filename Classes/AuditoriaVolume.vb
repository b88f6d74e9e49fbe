Partial Public Class AuditoriaVolume
    ''' <summary>
    ''' CartaPorte is a String here, while CartaPorteExtra holds it as Guid?.
    ''' </summary>
    Public Property CartaPorte As String
    Public Property BarCode As String
    Public Property Peso As Decimal
    ''' <summary>
    ''' Altura, Largura, Comprimento and Peso are Decimals, 0 when unset.
    ''' </summary>
    Public Property Altura As Decimal
    Public Property Largura As Decimal
    Public Property Comprimento As Decimal
    Public Property Operador As String
End Class
