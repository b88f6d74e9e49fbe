Namespace Logistica
Partial Public Class PedidoExpedicaoAutomatico
    Public Property Cliente As String
    Public Property Referencia As String
    Public Property Observacoes As String
    Public Property Morada As clsMorada
    ''' <summary>
    ''' Same list type as clsPedido_Expedicao.LocalizadorNCaixas; that type holds Cliente as a
    ''' clsUtilizadores object instead of this String.
    ''' </summary>
    Public Property LocalizadorNCaixas As List(Of clsLocalizadorNCaixas)
End Class
End Namespace
