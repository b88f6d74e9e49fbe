Partial Public Class CodigoPostalInterno
    Public Property CodigoPostal As String
    Public Property Localidade As String
    Public Property Filial As String
    Public Property Rota As String
    ''' <summary>
    ''' Nullable Boolean, so besides True and False it can be Nothing, and code must handle all
    ''' three states.
    ''' </summary>
    Public Property Ativo As Boolean?
End Class
