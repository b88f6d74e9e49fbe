Partial Public Class Abastecimento
    ''' <summary>
    ''' Nullable, so Nothing means no number is set; a plain Long would read 0 instead.
    ''' </summary>
    Public Property Abastecimento As Long?
    Public Property Viatura As String
    Public Property Operador As String
    Public Property Posto As Integer
    Public Property KMs As Integer
    Public Property Litros As Decimal
    Public Property Valor As Decimal
    Public Property LitrosAdBlue As Decimal
    Public Property ValorAdBlue As Decimal
    ''' <summary>
    ''' Nullable like Abastecimento, so it can be Nothing when no date is given.
    ''' </summary>
    Public Property Data As Date?
End Class
