Partial Public Class DiaReunioes
    Public Property Dia As Date
    ''' <summary>
    ''' Integer count per Dia, the same type as EntidadeLista.Reunioes.
    ''' </summary>
    Public Property Reunioes As Integer
End Class
