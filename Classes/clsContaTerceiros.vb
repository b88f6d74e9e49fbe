Partial Public Class clsContaTerceiros
    ''' <summary>
    ''' All three fields are text; clsUtilizadores keeps a list of these in ContasTerceiros.
    ''' </summary>
    Public Property Conta As String
    Public Property CodigoPostal As String
    Public Property Pais As String
End Class
