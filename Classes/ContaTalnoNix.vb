Partial Public Class ContaTalnoNix
    ''' <summary>
    ''' Conta is held as a String, so it is not parsed or range-checked as a number.
    ''' </summary>
    Public Property Conta As String
    Public Property Nome As String
End Class
