Partial Public Class UtilizadorTermoEAlerta
    Public Property Cliente As String
    ''' <summary>
    ''' Versao, Texto and Data match the fields of TermoEAlerta, tied to one Cliente.
    ''' </summary>
    Public Property Versao As String
    Public Property Texto As String
    Public Property Data As Date
End Class
