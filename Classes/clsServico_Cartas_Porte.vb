Partial Public Class clsServico_Cartas_Porte
    Public Property Servico As String
    ''' <summary>
    ''' Total, Entregues and Pendentes are three separate counts.
    ''' </summary>
    Public Property Total As Integer
    Public Property Entregues As Integer
    Public Property Pendentes As Integer
End Class
