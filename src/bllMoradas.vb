' Manages clsMorada records through DAL.dalMoradas. Inserir and Alterar both run Valida first.
' Valida reports every problem in one exception and may clear Estado on the object passed in.
' Deletes and reads use a Guid key and go straight through.
Imports Classes
Imports Integration.Fornecedores

Public Class bllMoradas : Inherits bllBase

    Private Shared adp_aux As DAL.dalMoradas

    ''' <summary>
    ''' A Nothing argument produces a single "Morada inválida." message. Because VB's = treats a
    ''' Nothing string as equal to "", null fields are reported the same as empty ones.
    ''' </summary>
    Shared Function Valida(umMorada As clsMorada) As Boolean
        Dim msgErro As String = ""

        If umMorada Is Nothing Then
            msgErro &= "Morada inválida." & Environment.NewLine
        Else
            If (umMorada.Nome = "") Then
                msgErro &= "Tem de preencher o nome da entidade." & Environment.NewLine
            End If

            If (umMorada.Morada1 = "") Then
                msgErro &= "Tem de preencher a morada." & Environment.NewLine
            End If

            If (umMorada.CodigoPostal = "") Then
                msgErro &= "Tem de preencher o código postal." & Environment.NewLine
            End If

            If (umMorada.Cidade = "") Then
                msgErro &= "Tem de preencher a cidade." & Environment.NewLine
            End If

            If (umMorada.Pais = "") Then
                msgErro &= "Tem de preencher o país." & Environment.NewLine
            End If

            ' Unlike bllEnderecos, this comparison is case-sensitive. "us" is not "US", so its
            ' Estado is cleared and no state is demanded. The caller's object is changed even when
            ' validation later throws.
            If (umMorada.Pais <> "US" AndAlso umMorada.Pais <> "CA") Then
                umMorada.Estado = ""
            Else
                If (String.IsNullOrEmpty(umMorada.Estado)) Then msgErro &= "Tem de escolher o estado." & Environment.NewLine
            End If
        End If

        If (msgErro <> "") Then
            Throw New Exception(msgErro)
        Else
            Return True
        End If
    End Function

    Shared Sub Inserir(ByVal umMorada As clsMorada)
        If (Valida(umMorada)) Then
            adp_aux = DAL.dalMoradas.GetInstance()
            adp_aux.Inserir(umMorada)
        End If
    End Sub

    ''' <summary>
    ''' Deletes by Guid without calling Valida.
    ''' </summary>
    Shared Sub Eliminar(ByVal Morada As Guid)
        adp_aux = DAL.dalMoradas.GetInstance()
        adp_aux.Eliminar(Morada)
    End Sub

    Shared Sub Alterar(ByVal umMorada As clsMorada)
        If (Valida(umMorada)) Then
            adp_aux = DAL.dalMoradas.GetInstance()
            adp_aux.Alterar(umMorada)
        End If
    End Sub

    Shared Function Lista() As List(Of clsMorada)
        adp_aux = DAL.dalMoradas.GetInstance()
        Return adp_aux.Lista()
    End Function

    Shared Function Ficha(ByVal Morada As Guid) As clsMorada
        adp_aux = DAL.dalMoradas.GetInstance()
        Return adp_aux.Ficha(Morada)
    End Function

    Public Shared Function TiposMorada() As List(Of TipoMorada)
        Return DAL.dalMoradas.GetInstance().TiposMorada()
    End Function
End Class
