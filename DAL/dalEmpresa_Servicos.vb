''' <summary>
''' Keeps which services each company offers, keyed by Empresa and Servico; the overload lists one
''' company's rows in service order.
''' </summary>
Public Class dalEmpresa_Servicos
    Inherits dalTabelaChave(Of clsEmpresa_Servicos)

    Public Sub New()
        MyBase.New("empresa_servicos", "Empresa", "Servico")
    End Sub

    Public Shared Function GetInstance() As dalEmpresa_Servicos
        Return New dalEmpresa_Servicos()
    End Function

    Public Overloads Function Lista(ByVal Empresa As String) As List(Of clsEmpresa_Servicos)
        Return LerLista(Of clsEmpresa_Servicos)("SELECT * FROM empresa_servicos WHERE empresa = @p0 ORDER BY servico", Empresa)
    End Function
End Class
