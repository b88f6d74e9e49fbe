Partial Public Class ReclamacaoAnexo
    Public Property Anexo As Guid?
    ''' <summary>
    ''' Anexo and Reclamacao are nullable Guids; Numero is a separate String beside Reclamacao.
    ''' </summary>
    Public Property Reclamacao As Guid?
    Public Property Numero As String
    Public Property Nome As String
    Public Property Caminho As String
    Public Property Operador As String
End Class
