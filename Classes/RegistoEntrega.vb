Partial Public Class RegistoEntrega
    Public Property CartaPorte As String
    Public Property Estafeta As String
    Public Property Data As Date
    Public Property Estado As String
    ''' <summary>
    ''' Assinatura is a String and Imagem a Byte array, as in PODDigital; Data is non-nullable.
    ''' </summary>
    Public Property Assinatura As String
    Public Property Imagem As Byte()
    Public Property Observacoes As String
End Class
