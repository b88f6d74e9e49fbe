Partial Public Class UtilizadorDiaRecolha
    Public Property Dia As eDiasRecolha
    Public Property DataInicial As Date
    Public Property DataFinal As Date
    ''' <summary>
    ''' The second pair is nullable, so only DataInicial and DataFinal must hold values.
    ''' </summary>
    Public Property DataInicial2 As Date?
    Public Property DataFinal2 As Date?
End Class
