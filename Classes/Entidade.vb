Partial Public Class Entidade
    Public Property ID As Guid?
    Public Property Codigo As String
    Public Property Nome As String
    Public Property NIF As String
    ''' <summary>
    ''' Tipo and Particular are nullable; TiposEntidade starts at 1, so Nothing here is distinct
    ''' from every member.
    ''' </summary>
    Public Property Tipo As TiposEntidade?
    Public Property Particular As Boolean?
    Public Property Filial As String
    Public Property Comercial As Guid?
    Public Property AreaNegocio As String
    Public Property Situacao As String
    Public Property MetodoEntrada As String
    Public Property EnvioFaturaAutomaticaEmails As String
    Public Property Morada As EntidadeMorada
    ''' <summary>
    ''' ContasExternas is a single clsCliente object, not a list.
    ''' </summary>
    Public Property ContasExternas As clsCliente
    ''' <summary>
    ''' Servicos and DiasRecolha stay Nothing until assigned, so check them before iterating.
    ''' </summary>
    Public Property Servicos As List(Of clsClienteServico)
    Public Property DiasRecolha As List(Of UtilizadorDiaRecolha)
End Class
