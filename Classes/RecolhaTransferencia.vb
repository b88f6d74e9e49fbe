Partial Public Class RecolhaTransferencia
    ''' <summary>
    ''' Recolha is a plain Guid here, whereas AtribuirRecolhaEstafeta holds it as Guid?.
    ''' </summary>
    Public Property Recolha As Guid
    Public Property Filial As String
    Public Property Estafeta As String
    Public Property Operador As String
End Class
