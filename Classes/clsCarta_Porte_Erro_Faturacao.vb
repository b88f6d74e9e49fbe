Partial Public Class clsCarta_Porte_Erro_Faturacao
    Public Property ID As Guid
    Public Property CartaPorte As String
    Public Property Cliente As String
    ''' <summary>
    ''' Data is a non-nullable Date, so an unset value reads as Date.MinValue.
    ''' </summary>
    Public Property Data As Date
    Public Property Observacoes As String
    Public Property Operador As String
End Class
