Partial Public Class RegistoUsoViatura
    ''' <summary>
    ''' Registo and Data are nullable, in the same layout as Abastecimento.
    ''' </summary>
    Public Property Registo As Long?
    Public Property Viatura As String
    Public Property Operador As String
    Public Property KMs As Integer
    Public Property Data As Date?
End Class
