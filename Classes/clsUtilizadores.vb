Partial Public Class clsUtilizadores
    ''' <summary>
    ''' Entidades.ConverterCliente fills the username column with CodigoCliente, and the caixas
    ''' queries join on utilizadores.username = cliente to get nome.
    ''' </summary>
    Public Property Username As String
    Public Property Nome As String
    ''' <summary>
    ''' ConverterCliente fills morada, codigo_postal, localidade, pais, telefone, contacto and email
    ''' from the entity's Sede address, and leaves them null when there is none.
    ''' </summary>
    Public Property Morada As String
    Public Property Codigo_Postal As String
    Public Property Localidade As String
    Public Property Pais As String
    Public Property Telefone As String
    Public Property Contacto As String
    Public Property Email As String
    Public Property Filial As String
    Public Property Cargo As String
    ''' <summary>
    ''' ConverterCliente writes the entity's id into the entidade column, which links the user back
    ''' to its entidades row.
    ''' </summary>
    Public Property Entidade As Guid?
    ''' <summary>
    ''' Nullable, like the particular column copied from the entity.
    ''' </summary>
    Public Property Particular As Boolean?
    Public Property Conta_Faturacao As String
    Public Property FaturacaoConsolidada As Boolean
    Public Property ContaSuspensa As Boolean
    Public Property MotivoSuspensao As String
    Public Property AcessoNegadoCE As Boolean
    Public Property ConverterInterno As Boolean
    Public Property Notas As String
    Public Property HoraLimiteRecolha As Date?
    Public Property Desconto_Taxa_Combustivel As Decimal
    Public Property Desconto_Contra_Reembolso_Nacional As Decimal
    Public Property Desconto_Contra_Reembolso_Internacional As Decimal
    Public Property Desconto_Seguro_Nacional As Decimal
    Public Property Desconto_Seguro_Internacional As Decimal
    Public Property SeguroNacionalData As Date?
    Public Property SeguroInternacionalData As Date?
    Public Property EmailQuantumView As String
    Public Property EmailsValidacaoPackingList As String
    Public Property LogisticaModeloEmailValidacaoPackingList As String
    ''' <summary>
    ''' ConverterCliente copies agenciaenvialia, codigoclienteenvialia, ups_conta, ups_user and
    ''' ups_pass from the entity's envialia and ups account columns.
    ''' </summary>
    Public Property AgenciaEnvialia As String
    Public Property CodigoClienteEnvialia As String
    Public Property TalnoNixConta As String
    Public Property CTTExpressoConta As String
    Public Property CTTExpressoCentro As String
    Public Property UPS_Conta As String
    Public Property UPS_User As String
    Public Property UPS_Pass As String
    ''' <summary>
    ''' ConverterCliente fills contaterceiros from the entity's upspagamentoportesconta column.
    ''' </summary>
    Public Property ContaTerceiros As String
    ''' <summary>
    ''' Integer here, while clsCliente types the same values as eUPSPagamentoPortes and
    ''' eUPSPagamentoDespesasAlfandegarias; ConverterCliente copies the entity's values into these
    ''' columns.
    ''' </summary>
    Public Property PagamentoPortes As Integer
    Public Property PagamentoDespesasAlfandegarias As Integer
    Public Property PagamentoDespesasAlfandegariasConta As String
    ''' <summary>
    ''' ConverterCliente copies the entity's clientes_servicos and dias_recolha rows under the new
    ''' username.
    ''' </summary>
    Public Property Servicos As List(Of clsClienteServico)
    Public Property ContasTerceiros As List(Of clsContaTerceiros)
    Public Property DiasRecolha As List(Of UtilizadorDiaRecolha)
    Public Property Permissoes As List(Of PermissaoSistema)
End Class
