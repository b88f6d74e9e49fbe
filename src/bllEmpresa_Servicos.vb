' Forwards company-service records, keyed by an Empresa and Servico pair, to
' DAL.dalEmpresa_Servicos with no validation.
Imports Classes

Public Class bllEmpresa_Servicos : Inherits bllBase

    Private Shared adp_aux As DAL.dalEmpresa_Servicos

    Shared Sub Inserir(ByVal umEmpresa_Servico As clsEmpresa_Servicos)
        adp_aux = DAL.dalEmpresa_Servicos.GetInstance()
        adp_aux.Inserir(umEmpresa_Servico)
    End Sub

    ''' <summary>
    ''' Both values together identify the single record to delete.
    ''' </summary>
    Shared Sub Eliminar(ByVal Empresa As String, ByVal Servico As String)
        adp_aux = DAL.dalEmpresa_Servicos.GetInstance()
        adp_aux.Eliminar(Empresa, Servico)
    End Sub

    Shared Sub Alterar(ByVal umEmpresa_Servico As clsEmpresa_Servicos)
        adp_aux = DAL.dalEmpresa_Servicos.GetInstance()
        adp_aux.Alterar(umEmpresa_Servico)
    End Sub

    ''' <summary>
    ''' Returns only the services linked to the given Empresa.
    ''' </summary>
    Shared Function Lista(ByVal Empresa As String) As List(Of clsEmpresa_Servicos)
        adp_aux = DAL.dalEmpresa_Servicos.GetInstance()
        Return adp_aux.Lista(Empresa)
    End Function

    Shared Function Ficha(ByVal Empresa As String, ByVal Servico As String) As clsEmpresa_Servicos
        adp_aux = DAL.dalEmpresa_Servicos.GetInstance()
        Return adp_aux.Ficha(Empresa, Servico)
    End Function


End Class
