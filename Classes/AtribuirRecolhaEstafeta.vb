Partial Public Class AtribuirRecolhaEstafeta
    ''' <summary>
    ''' Nullable Guid, so it can be Nothing when unset.
    ''' </summary>
    Public Property Recolha As Guid?
    Public Property Estafeta As String
    Public Property Rota As String
    ''' <summary>
    ''' Plain Boolean, False unless set.
    ''' </summary>
    Public Property PorDefeito As Boolean
    Public Property Operador As String
End Class
