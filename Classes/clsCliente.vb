Partial Public Class clsCliente
    ''' <summary>
    ''' Entidades.Gravar stores this value in the entidades column upspagamentoportes, and Ler reads
    ''' it back from that column.
    ''' </summary>
    Public Enum eUPSPagamentoPortes
        Conta = 0
        Particular = 1
    End Enum

    ''' <summary>
    ''' Entidades.Gravar stores this value in upspagamentodespesasalfandegarias; the defined values
    ''' are 0 and 2.
    ''' </summary>
    Public Enum eUPSPagamentoDespesasAlfandegarias
        Conta = 0
        CobradoNoDestino = 2
    End Enum

    ''' <summary>
    ''' These fields are columns of the entidades row: Entidades.Ler maps that same row into this
    ''' class, and Gravar writes them back with one UPDATE.
    ''' </summary>
    Public Property EnvialiaAgencia As String
    Public Property EnvialiaCodigoCliente As String
    Public Property UPSConta As String
    Public Property UPSUser As String
    Public Property UPSPass As String
    Public Property UPSPagamentoPortes As eUPSPagamentoPortes
    Public Property UPSPagamentoPortesConta As String
    Public Property UPSPagamentoDespesasAlfandegarias As eUPSPagamentoDespesasAlfandegarias
    Public Property UPSPagamentoDespesasAlfandegariasConta As String
End Class
