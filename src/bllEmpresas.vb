' Forwards company CRUD and listing calls to DAL.dalEmpresas. ListaAtivasTodas builds on
' ListaAtivas to add a leading "Todas" choice. getEmpresaServicosSeguimento reads the instance
' directly, without the shared field.
Imports Classes

Public Class bllEmpresas : Inherits bllBase

    Private Shared adp_aux As DAL.dalEmpresas

    Shared Sub Inserir(ByVal umEmpresa As clsEmpresas)
        adp_aux = DAL.dalEmpresas.GetInstance()
        adp_aux.Inserir(umEmpresa)
    End Sub

    Shared Sub Eliminar(ByVal Empresa As String)
        adp_aux = DAL.dalEmpresas.GetInstance()
        adp_aux.Eliminar(Empresa)
    End Sub

    Shared Sub Alterar(ByVal umEmpresa As clsEmpresas)
        adp_aux = DAL.dalEmpresas.GetInstance()
        adp_aux.Alterar(umEmpresa)
    End Sub

    Shared Function Lista() As List(Of clsEmpresas)
        adp_aux = DAL.dalEmpresas.GetInstance()
        Return adp_aux.Lista()
    End Function

    ''' <summary>
    ''' ListaAtivas and ListaEmpresasAtivas call separate data-layer methods. Their filters are
    ''' defined there.
    ''' </summary>
    Shared Function ListaAtivas() As List(Of clsEmpresas)
        adp_aux = DAL.dalEmpresas.GetInstance()
        Return adp_aux.ListaAtivas()
    End Function

    Shared Function ListaEmpresasAtivas() As List(Of clsEmpresas)
        adp_aux = DAL.dalEmpresas.GetInstance()
        Return adp_aux.ListaEmpresasAtivas()
    End Function

    ''' <summary>
    ''' Inserts an entry with an empty Empresa and Nome "Todas" at index 0. With three active
    ''' companies it returns four entries, "Todas" first. If ListaAtivas returns Nothing, Nothing is
    ''' returned unchanged.
    ''' </summary>
    Shared Function ListaAtivasTodas() As List(Of clsEmpresas)
        Dim lista = ListaAtivas()
        If lista IsNot Nothing Then
            lista.Insert(0, New clsEmpresas With {.Empresa = "", .Nome = "Todas"})
        End If
        Return lista
    End Function

    Shared Function Ficha(ByVal Empresa As String) As clsEmpresas
        adp_aux = DAL.dalEmpresas.GetInstance()
        Return adp_aux.Ficha(Empresa)
    End Function

    Shared Function getEmpresaServicosSeguimento(ByVal Empresa As String) As List(Of clsSimples)
        Return DAL.dalEmpresas.GetInstance.getEmpresaServicosSeguimento(Empresa)
    End Function

End Class
