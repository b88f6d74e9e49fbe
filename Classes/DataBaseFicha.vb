Partial Public Class DataBaseFicha
    ''' <summary>
    ''' Each instance pairs one Filial with one Servidor and BaseDados.
    ''' </summary>
    Public Property Filial As String
    Public Property Servidor As String
    Public Property BaseDados As String
End Class
