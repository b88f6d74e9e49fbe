Partial Public Class clsConfiguracao
    Public Property Propriedade As String
    ''' <summary>
    ''' Valor is text, whatever kind of setting Propriedade names.
    ''' </summary>
    Public Property Valor As String
End Class
