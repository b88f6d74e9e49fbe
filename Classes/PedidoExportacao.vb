Partial Public Class PedidoExportacao
    Public Property Pedido As Long
    ''' <summary>
    ''' Modelo, Data and DataEnvio are nullable and can be Nothing, while Pedido is a plain Long.
    ''' </summary>
    Public Property Modelo As Integer?
    Public Property Empresa As String
    Public Property Operador As String
    Public Property Data As Date?
    Public Property DataEnvio As Date?
    Public Property Erro As String
    ''' <summary>
    ''' List of CartaPorte strings, Nothing until assigned.
    ''' </summary>
    Public Property CartasPorte As List(Of String)
End Class
