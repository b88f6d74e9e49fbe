Partial Public Class clsCartas_Porte
    ''' <summary>
    ''' Holds a single Reclamacao object, not a list.
    ''' </summary>
    Public Property Reclamacao As Reclamacao
End Class
