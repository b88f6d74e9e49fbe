Partial Public Class clsEmpresa_Servicos
    Public Property Empresa As String
    Public Property Servico As String
    Public Property Descricao As String
    ''' <summary>
    ''' Seguimento is one flag for each company and service pair.
    ''' </summary>
    Public Property Seguimento As Boolean
End Class
