Partial Public Class TermoEAlerta
    Public Property ID As Integer
    ''' <summary>
    ''' Tipo is the String that sets this apart from Termo and Alerta, which share the other fields.
    ''' </summary>
    Public Property Tipo As String
    Public Property Versao As String
    Public Property Texto As String
    Public Property Data As Date
End Class
