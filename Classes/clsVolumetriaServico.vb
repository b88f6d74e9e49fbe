Partial Public Class clsVolumetriaServico
    Public Property Cliente As String
    Public Property Servico As String
    ''' <summary>
    ''' Conversao is a Decimal for each Cliente and Servico pair.
    ''' </summary>
    Public Property Conversao As Decimal
End Class
