Partial Public Class Reuniao
    Public Property ID As Guid?
    ''' <summary>
    ''' Entidade and Comercial are nullable Guids, the same types as EntidadeAnexo.Entidade and
    ''' Entidade.Comercial.
    ''' </summary>
    Public Property Entidade As Guid?
    Public Property Comercial As Guid?
    ''' <summary>
    ''' Data is non-nullable, reading Date.MinValue when unset.
    ''' </summary>
    Public Property Data As Date
    Public Property Tipo As String
    Public Property Metodo As String
    Public Property Notas As String
End Class
