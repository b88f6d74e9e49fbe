Partial Public Class clsMorada
    ''' <summary>
    ''' Morada and Tipo are nullable; Entidades.getMorada removes the text tipo column before it
    ''' maps a row into this class.
    ''' </summary>
    Public Property Morada As Guid?
    Public Property Tipo As Integer?
    Public Property Nome As String
    Public Property Contacto As String
    Public Property Morada1 As String
    Public Property Morada2 As String
    ''' <summary>
    ''' Entidades.GravarMorada writes these fields to entidades_moradas, using an empty instance
    ''' when none is given.
    ''' </summary>
    Public Property CodigoPostal As String
    Public Property Cidade As String
    Public Property Estado As String
    Public Property Pais As String
    Public Property Telefone As String
    Public Property Email As String
End Class
