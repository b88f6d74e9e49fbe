Partial Public Class PedidoAprovacaoAlerta
    Public Property ID As Integer
    ''' <summary>
    ''' CartaPorte is a Guid and NumeroCartaPorte a String, so each instance carries both forms.
    ''' </summary>
    Public Property CartaPorte As Guid
    Public Property NumeroCartaPorte As String
    ''' <summary>
    ''' Same Byte type as AlertaFaturacao.Alerta.
    ''' </summary>
    Public Property Alerta As Byte
    Public Property Descricao As String
    Public Property Observacoes As String
    Public Property Data As Date
    Public Property Operador As String
    ''' <summary>
    ''' A separate String from Operador, so the two operators are recorded apart.
    ''' </summary>
    Public Property OperadorAprovacao As String
End Class
