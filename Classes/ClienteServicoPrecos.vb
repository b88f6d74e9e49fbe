Partial Public Class ClienteServicoPrecos
    Public Property Cliente As String
    Public Property Servico As String
    Public Property Descricao As String
    Public Property ModoFaturacao As String
    ''' <summary>
    ''' Desconto is a plain Decimal while Conversao is nullable, so only Conversao can be absent
    ''' rather than zero.
    ''' </summary>
    Public Property Desconto As Decimal
    Public Property Conversao As Decimal?
    Public Property TabelaGeral As Boolean
    ''' <summary>
    ''' Zonas, PacotesPesos, Precos, PrecosKG, CustosAdicionais and TiposVolumesExtras are lists
    ''' that stay Nothing until assigned, so check them before iterating.
    ''' </summary>
    Public Property Zonas As List(Of ServicoZona)
    Public Property PacotesPesos As List(Of ServicoPacotesPesos)
    Public Property Precos As List(Of clsZonas_Precos)
    Public Property PrecosKG As List(Of clsZona_Preco_KG)
    Public Property CustosAdicionais As List(Of ServicoCustoAdicional)
    Public Property TiposVolumesExtras As List(Of ServicoTipoVolumeExtra)
End Class
