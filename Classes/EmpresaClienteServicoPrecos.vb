Partial Public Class EmpresaClienteServicoPrecos
    Public Property Empresa As String
    Public Property Cliente As String
    Public Property Servico As String
    Public Property Zona As String
    Public Property Tipo As String
    Public Property Pacote As String
    ''' <summary>
    ''' Peso is nullable, so a price row may carry no weight, while Preco is a plain Decimal that
    ''' reads 0 when unset.
    ''' </summary>
    Public Property Peso As Decimal?
    Public Property Preco As Decimal
End Class
