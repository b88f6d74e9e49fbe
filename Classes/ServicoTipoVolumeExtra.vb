Partial Public Class ServicoTipoVolumeExtra
    Public Property Servico As String
    Public Property Cliente As String
    Public Property Pacote As String
    ''' <summary>
    ''' A Decimal Valor for one Servico, Cliente and Pacote combination.
    ''' </summary>
    Public Property Valor As Decimal
End Class
