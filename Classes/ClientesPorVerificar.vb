Partial Public Class ClientesPorVerificar
    Public Property Cliente As String
    ''' <summary>
    ''' Cliente is a String here, whereas clsPedido_Expedicao holds a clsUtilizadores object.
    ''' </summary>
    Public Property Numero As Integer
End Class
