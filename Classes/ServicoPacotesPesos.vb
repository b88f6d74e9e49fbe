Partial Public Class ServicoPacotesPesos
    Public Property ServicoPacote As Long
    Public Property Servico As String
    Public Property Pacote As String
    ''' <summary>
    ''' List of Decimal weights for one Pacote, Nothing until assigned.
    ''' </summary>
    Public Property Pesos As List(Of Decimal)
End Class
