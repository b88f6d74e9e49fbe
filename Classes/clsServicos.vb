Partial Public Class clsServicos
    Public Property Servico As String
    Public Property Descricao As String
    Public Property Ativo As Boolean
    ''' <summary>
    ''' Empresa and Empresa_Servico are separate text fields next to the service's own code.
    ''' </summary>
    Public Property Empresa As String
    Public Property Empresa_Servico As String
    Public Property ServicoInterno As String
    Public Property ContaUPS As String
    Public Property Entrega_Sabado As Boolean
    Public Property Cobranca As Boolean
    Public Property CobrancaDinheiro As Boolean
    Public Property DAC As Boolean
    Public Property Seguro As Boolean
    Public Property Recolha_Entrega As Boolean
    Public Property AgendamentoEntrega As Boolean
    Public Property AgendamentoRecolha As Boolean
    Public Property ForcaMedidas As Boolean
    ''' <summary>
    ''' Conversao is Decimal, like the per-client Conversao in clsVolumetriaServico.
    ''' </summary>
    Public Property Conversao As Decimal
    ''' <summary>
    ''' N_Volumes_MAX is an Integer count; the other weight, volume and size limits below are
    ''' Decimal.
    ''' </summary>
    Public Property N_Volumes_MAX As Integer
    Public Property Peso_Max As Decimal
    Public Property Peso_Max_CP As Decimal
    Public Property Volumetria_MAX As Decimal
    Public Property Volumetria_Max_CP As Decimal
    Public Property Largura_MAX As Decimal
    Public Property Comprimento_MAX As Decimal
    Public Property Altura_MAX As Decimal
    Public Property PerimetroMAX As Decimal
    ''' <summary>
    ''' The formula is one of the PerimetroFormulasCalculo values.
    ''' </summary>
    Public Property PerimetroFormulaCalculo As PerimetroFormulasCalculo
    ''' <summary>
    ''' Holds the extra volume types as ServicoTipoVolumeExtra items.
    ''' </summary>
    Public Property TiposVolumesExtras As List(Of ServicoTipoVolumeExtra)
End Class
