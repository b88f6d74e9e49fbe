Partial Public Class AlertaFaturacao
    ''' <summary>
    ''' Byte, so codes range from 0 to 255; CartaPorteAlertaFaturacao and PedidoAprovacaoAlerta hold
    ''' the same Byte type.
    ''' </summary>
    Public Property Alerta As Byte
    Public Property Descricao As String
    Public Property AprovacaoAdministracao As Boolean
End Class
