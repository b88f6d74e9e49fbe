Partial Public Class clsCP_Pacotes
    Public Property Carta_Porte As Integer
    Public Property Serie As String
    ''' <summary>
    ''' Id_Pacote is a Short, so it holds at most 32767.
    ''' </summary>
    Public Property Id_Pacote As Short
    Public Property Descricao As String
    Public Property Tipo_Pacote As String
    Public Property Peso As Decimal
    ''' <summary>
    ''' Peso and PesoV are separate stored Decimals; this type computes neither.
    ''' </summary>
    Public Property PesoV As Decimal
    Public Property Altura As Decimal
    Public Property Largura As Decimal
    Public Property Comprimento As Decimal
    ''' <summary>
    ''' BarCode is a String per package, alongside its three dimensions.
    ''' </summary>
    Public Property BarCode As String
End Class
