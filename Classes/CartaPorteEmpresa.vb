Partial Public Class CartaPorteEmpresa
    ''' <summary>
    ''' Plain Guid, unlike CartaPorteExtra.CartaPorte, so it can never be Nothing.
    ''' </summary>
    Public Property CartaPorte As Guid
    Public Property Empresa_Externa As String
    Public Property Num_Carta_Porte_Ext As String
    Public Property Servico_Ext As String
End Class
