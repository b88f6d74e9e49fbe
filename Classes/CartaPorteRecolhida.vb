Partial Public Class CartaPorteRecolhida
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property Estado As String
    Public Property Data As Date
    ''' <summary>
    ''' DataInicial and DataFinal are non-nullable, so unset bounds read as Date.MinValue.
    ''' </summary>
    Public Property DataInicial As Date
    Public Property DataFinal As Date
    ''' <summary>
    ''' Nothing until assigned; RegistoPicagens groups these per Dia.
    ''' </summary>
    Public Property Volumes As List(Of String)
End Class
