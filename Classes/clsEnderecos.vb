Partial Public Class clsEnderecos
    ''' <summary>
    ''' ID_Endereco is a nullable Guid, so an instance can exist without an id; Codigo and Cliente
    ''' are text.
    ''' </summary>
    Public Property ID_Endereco As Guid?
    Public Property Codigo As String
    Public Property Cliente As String
    Public Property Nome As String
    Public Property Morada1 As String
    Public Property Morada2 As String
    Public Property CodigoPostal As String
    Public Property Cidade As String
    ''' <summary>
    ''' USA_Estado is a field of its own, next to Pais.
    ''' </summary>
    Public Property USA_Estado As String
    Public Property Pais As String
    Public Property Telefone As String
    Public Property Email As String
End Class
