Partial Public Class PODDigital
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property Estafeta As String
    Public Property Assinatura As String
    ''' <summary>
    ''' Imagem is a Byte array and Assinatura a String; RegistoEntrega holds both with the same
    ''' types.
    ''' </summary>
    Public Property Imagem As Byte()
    Public Property Data As Date
End Class
