Partial Public Class clsRegras_Iva
    ''' <summary>
    ''' Codigo is a single Char; Taxa is Decimal.
    ''' </summary>
    Public Property Codigo As Char
    Public Property Descricao As String
    Public Property Taxa As Decimal
End Class
