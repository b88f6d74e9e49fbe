' Forwards configuration property operations and the clsParametros read and insert to
' DAL.dalConfiguracao. The class adds no checks, and each method fetches the instance before its
' call.
Imports Classes

Public Class bllConfiguracao
    Inherits bllBase

    Private Shared adp_aux As DAL.dalConfiguracao

    ''' <summary>
    ''' This overload is chosen when the argument is a clsParametros. A clsConfiguracao argument
    ''' selects the overload below.
    ''' </summary>
    Shared Sub Inserir(Parametros As clsParametros)
        adp_aux = DAL.dalConfiguracao.GetInstance()
        adp_aux.Inserir(Parametros)

    End Sub

    Shared Sub Inserir(ByVal umConfiguracao As clsConfiguracao)
        adp_aux = DAL.dalConfiguracao.GetInstance()
        adp_aux.Inserir(umConfiguracao)
    End Sub

    Shared Sub Eliminar(ByVal Propriedade As String)
        adp_aux = DAL.dalConfiguracao.GetInstance()
        adp_aux.Eliminar(Propriedade)
    End Sub

    Shared Sub Alterar(ByVal umConfiguracao As clsConfiguracao)
        adp_aux = DAL.dalConfiguracao.GetInstance()
        adp_aux.Alterar(umConfiguracao)
    End Sub

    Shared Function Lista() As List(Of clsConfiguracao)
        adp_aux = DAL.dalConfiguracao.GetInstance()
        Return adp_aux.Lista()
    End Function
    ''' <summary>
    ''' Returns one clsParametros object built by the data layer, separate from the per-property
    ''' list that Lista returns.
    ''' </summary>
    Shared Function Parametros() As clsParametros
        adp_aux = DAL.dalConfiguracao.GetInstance()
        Return adp_aux.Parametros()
    End Function

    Shared Function Ficha(ByVal Propriedade As String) As clsConfiguracao
        adp_aux = DAL.dalConfiguracao.GetInstance()
        Return adp_aux.Ficha(Propriedade)
    End Function

End Class
