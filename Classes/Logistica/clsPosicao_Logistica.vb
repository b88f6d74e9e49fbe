Namespace Logistica
Partial Public Class clsPosicao_Logistica
    ''' <summary>
    ''' Property named like its class; clsCaixa holds an instance of this type.
    ''' </summary>
    Public Property Posicao_Logistica As String
    Public Property Descricao As String
End Class
End Namespace
