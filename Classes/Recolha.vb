Partial Public Class Recolha
    Public Property ID As Guid
    Public Property Numero As String
    Public Property Filial As String
    Public Property Empresa As String
    Public Property Cliente As String
    ''' <summary>
    ''' Tipo and Estado are non-nullable enums with implicit values, so an unset Recolha reads as
    ''' RecolhaTipos.Recolha (0) and RecolhaEstados.Registada (0).
    ''' </summary>
    Public Property Tipo As RecolhaTipos
    Public Property Estado As RecolhaEstados
    Public Property DataRecolhaPedida As Date
    ''' <summary>
    ''' MoradaRecolha and MoradaEntrega are separate clsMorada objects.
    ''' </summary>
    Public Property MoradaRecolha As clsMorada
    Public Property MoradaEntrega As clsMorada
    ''' <summary>
    ''' Nothing until assigned; each RecolhaVolume has its own Short Volumes count.
    ''' </summary>
    Public Property Volumes As List(Of RecolhaVolume)
    ''' <summary>
    ''' NCaixasMarcadas and CaixasRecolhidas are separate Integer counts.
    ''' </summary>
    Public Property NCaixasMarcadas As Integer
    Public Property ServicoMarcado As String
    Public Property RecolhaExt As String
    Public Property Rota As String
    Public Property Estafeta As String
    Public Property Lida As Boolean
    ''' <summary>
    ''' DataLeitura and DataRecolha are nullable and can be Nothing, while DataRecolhaPedida and
    ''' Lida always hold a value.
    ''' </summary>
    Public Property DataLeitura As Date?
    Public Property DataRecolha As Date?
    Public Property CaixasRecolhidas As Integer
    Public Property Observacoes As String
    Public Property Operador As String
End Class
