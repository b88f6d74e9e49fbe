''' <summary>
''' Companies keyed by Empresa. ListaAtivas returns every active company, while ListaEmpresasAtivas
''' also needs at least one empresa_servicos row for the company; both sort by nome.
''' </summary>
Public Class dalEmpresas
    Inherits dalTabelaChave(Of clsEmpresas)

    Public Sub New()
        MyBase.New("empresas", "Empresa")
    End Sub

    Public Shared Function GetInstance() As dalEmpresas
        Return New dalEmpresas()
    End Function

    Public Function ListaAtivas() As List(Of clsEmpresas)
        Return LerLista(Of clsEmpresas)("SELECT * FROM empresas WHERE ativo ORDER BY nome")
    End Function

    Public Function ListaEmpresasAtivas() As List(Of clsEmpresas)
        Return LerLista(Of clsEmpresas)("SELECT * FROM empresas e WHERE ativo AND EXISTS (SELECT 1 FROM empresa_servicos s WHERE s.empresa = e.empresa) ORDER BY nome")
    End Function

    Public Function getEmpresaServicosSeguimento(ByVal Empresa As String) As List(Of clsSimples)
        ' Only services flagged seguimento are returned, with servico renamed to codigo alongside
        ' descricao.
        Return LerLista(Of clsSimples)("SELECT servico AS codigo, descricao FROM empresa_servicos WHERE empresa = @p0 AND seguimento ORDER BY servico", Empresa)
    End Function
End Class
