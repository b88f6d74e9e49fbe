Partial Public Class RegistoPicagens
    Public Property Dia As Date
    ''' <summary>
    ''' Groups CartaPorteRecolhida items under one Dia; the list is Nothing until assigned.
    ''' </summary>
    Public Property CartasPorte As List(Of CartaPorteRecolhida)
End Class
