Partial Public Class PermissaoSistema
    ''' <summary>
    ''' Integer Permissao with its Descricao; reads 0 when unset.
    ''' </summary>
    Public Property Permissao As Integer
    Public Property Descricao As String
End Class
