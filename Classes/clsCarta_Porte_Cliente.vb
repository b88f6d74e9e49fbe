Partial Public Class clsCarta_Porte_Cliente
    ''' <summary>
    ''' Holds both a Guid ID and the text key CartaPorte, with Cliente alongside.
    ''' </summary>
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property Cliente As String
    Public Property Num_Carta_Porte_Ext As String
    Public Property Empresa_Externa As String
    Public Property Servico_Ext As String
    Public Property Estado As String
End Class
