Partial Public Class clsEmpresas
    Public Property Empresa As String
    Public Property Nome As String
    ''' <summary>
    ''' Ativo defaults to False on a new instance.
    ''' </summary>
    Public Property Ativo As Boolean
End Class
