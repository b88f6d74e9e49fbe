Partial Public Class clsClienteServico
    ''' <summary>
    ''' One service and company pair; Entidades.ConverterCliente copies such pairs from
    ''' clientes_servicos to the new user.
    ''' </summary>
    Public Property Servico As String
    Public Property Empresa As String
End Class
