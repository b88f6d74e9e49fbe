' Static pass-through to dalTiposDestinatario: each member refreshes the shared field from
' GetInstance(), then forwards its arguments unchanged and returns the result as is.
Imports System.Collections.Generic
Imports Classes
Imports DAL

Public Class bllTiposDestinatario
    Inherits bllBase
    Private Shared adp_aux As dalTiposDestinatario

    Public Shared Sub Inserir(ByVal umTiposDestinatario As clsTiposDestinatario)
        adp_aux = dalTiposDestinatario.GetInstance()
        adp_aux.Inserir(umTiposDestinatario)
    End Sub
    ''' <summary>
    ''' TipoDestinatario is a single Char key, shared with Ficha, and nothing here checks it before
    ''' the data layer receives it.
    ''' </summary>
    Public Shared Sub Eliminar(ByVal TipoDestinatario As Char)
        adp_aux = dalTiposDestinatario.GetInstance()
        adp_aux.Eliminar(TipoDestinatario)
    End Sub
    Public Shared Sub Alterar(ByVal umTiposDestinatario As clsTiposDestinatario)
        adp_aux = dalTiposDestinatario.GetInstance()
        adp_aux.Alterar(umTiposDestinatario)
    End Sub
    Public Shared Function Lista() As List(Of clsTiposDestinatario)
        adp_aux = dalTiposDestinatario.GetInstance()
        Return adp_aux.Lista()
    End Function

    Public Shared Function Ficha(ByVal TipoDestinatario As Char) As clsTiposDestinatario
        adp_aux = dalTiposDestinatario.GetInstance()
        Return adp_aux.Ficha(TipoDestinatario)
    End Function

End Class
