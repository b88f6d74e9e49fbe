' Static pass-through to dalServico_Pacotes: each member refreshes the shared field from
' GetInstance(), then forwards its arguments unchanged and returns the result as is.
Imports System.Collections.Generic
Imports Classes
Imports DAL

Public Class bllServico_Pacotes
    Inherits bllBase
    Private Shared adp_aux As dalServico_Pacotes

    Public Shared Sub Inserir(ByVal umServico_Pacote As clsServico_Pacotes)
        adp_aux = dalServico_Pacotes.GetInstance()
        adp_aux.Inserir(umServico_Pacote)
    End Sub
    ''' <summary>
    ''' A row is addressed by Servico and Pacotes together, and Ficha takes the same pair in the
    ''' same order. Both are Strings, so the compiler will not catch them if they are passed in the
    ''' wrong order.
    ''' </summary>
    Public Shared Sub Eliminar(ByVal Servico As String, ByVal Pacotes As String)
        adp_aux = dalServico_Pacotes.GetInstance()
        adp_aux.Eliminar(Servico, Pacotes)
    End Sub
    Public Shared Sub Alterar(ByVal umServico_Pacote As clsServico_Pacotes)
        adp_aux = dalServico_Pacotes.GetInstance()
        adp_aux.Alterar(umServico_Pacote)
    End Sub
    Public Shared Function Lista() As List(Of clsServico_Pacotes)
        adp_aux = dalServico_Pacotes.GetInstance()
        Return adp_aux.Lista()
    End Function

    Public Shared Function Ficha(ByVal Servico As String, ByVal Pacotes As String) As clsServico_Pacotes
        adp_aux = dalServico_Pacotes.GetInstance()
        Return adp_aux.Ficha(Servico, Pacotes)
    End Function

End Class
