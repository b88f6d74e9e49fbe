Partial Public Class EntidadeAnexo
    Public Property ID As Guid?
    ''' <summary>
    ''' Nullable Guid of the same type as the Guid? fields on Entidade.
    ''' </summary>
    Public Property Entidade As Guid?
    Public Property Nome As String
    Public Property Caminho As String
End Class
