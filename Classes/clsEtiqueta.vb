Partial Public Class clsEtiqueta
    Public Property Carta_Porte As Guid
    ''' <summary>
    ''' Pacote is a Short, so package numbers go up to 32767.
    ''' </summary>
    Public Property Pacote As Short
    Public Property Etiqueta As String
    Public Property Carta_Porte_Ext As String
    Public Property Tipo As TipoEtiqueta
End Class
