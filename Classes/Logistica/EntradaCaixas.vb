Namespace Logistica
Partial Public Class EntradaCaixas
    Public Property Cliente As String
    Public Property PackingList As String
    ''' <summary>
    ''' Caixas is Nothing until assigned; each EntradaCaixa in it carries its own PedidoCliente.
    ''' </summary>
    Public Property Caixas As List(Of EntradaCaixa)
End Class
End Namespace
