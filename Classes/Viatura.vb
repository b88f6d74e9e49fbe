Partial Public Class Viatura
    Public Property Matricula As String
    Public Property Marca As String
    Public Property Modelo As String
    Public Property Filial As String
    ''' <summary>
    ''' Operacional is a plain Boolean, False when unset.
    ''' </summary>
    Public Property Operacional As Boolean
End Class
