Partial Public Class clsEntregasEstafeta
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property Estafeta As String
    Public Property Data As Date
    Public Property Estado As String
    ''' <summary>
    ''' Assinatura is kept as a string.
    ''' </summary>
    Public Property Assinatura As String
    Public Property NomeDestinatario As String
    Public Property Morada1Destinatario As String
    ''' <summary>
    ''' Postal code is text, so leading zeros are kept.
    ''' </summary>
    Public Property CodigoPostalDestinatario As String
    Public Property CidadeDestinatario As String
End Class
