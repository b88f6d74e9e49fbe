Partial Public Class CartaPorteAlertaFaturacao
    Public Property CartaPorte As Guid?
    ''' <summary>
    ''' Same Byte code type as AlertaFaturacao.Alerta.
    ''' </summary>
    Public Property Alerta As Byte
    Public Property Observacoes As String
    Public Property Operador As String
End Class
