Partial Public Class CotacaoValor
    ''' <summary>
    ''' TabelaGeral is a String here but a Boolean in ClienteServicoPrecos.
    ''' </summary>
    Public Property TabelaGeral As String
    Public Property Servico As String
    Public Property ModoFaturacao As String
    Public Property Valor As Decimal
    Public Property TaxaCombustivel As Decimal
    Public Property ValorFinal As Decimal
    Public Property ValorTotal As Decimal
    ''' <summary>
    ''' Erros is a single String rather than a list.
    ''' </summary>
    Public Property Erros As String
    ''' <summary>
    ''' Nothing until assigned; each Extras item carries its own Valor and ValorFinal.
    ''' </summary>
    Public Property Extras As List(Of Extras)
End Class
