' Stand-in for the maker's common library (Transportes.Global.Common), which can't be had here:
' the e-mail address checks that the BLL calls.
Imports System.Text.RegularExpressions

Namespace Transportes.Global.Common

    Public Class ValidatorHelper

        Private Shared ReadOnly Endereco As New Regex("^[\w.+\-']+@[\w\-]+(\.[\w\-]+)*\.[A-Za-z]{2,}$")

        ''' <summary>Throws when the text is not one valid address.</summary>
        Public Shared Sub Email(ByVal endereco As String)
            If endereco Is Nothing OrElse Not ValidatorHelper.Endereco.IsMatch(endereco) Then
                Throw New Exception("Email inválido: " & endereco)
            End If
        End Sub

        ''' <summary>The text without the characters an address list may not hold.</summary>
        Public Shared Function EmailCleanInput(ByVal texto As String) As String
            If texto Is Nothing Then Return Nothing
            Return Regex.Replace(texto, "[^\w.@+\-';]", "")
        End Function

        ''' <summary>True when the text is one valid address, or several separated by ';'.</summary>
        Public Shared Function EmailsValid(ByVal texto As String) As Boolean
            If String.IsNullOrWhiteSpace(texto) Then Return False
            Return texto.Split(";"c).Select(Function(e) e.Trim()).Where(Function(e) e <> "").All(Function(e) Endereco.IsMatch(e))
        End Function

    End Class

End Namespace
