Imports Classes
Imports Integration.Fornecedores
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Classes.ModeloDados.HistoricoCartasPorte
Imports Integration.Interfaces
Imports Classes.Dtos.Fornecedores
Imports Classes.Dtos.Envios
Imports Integration.Fornecedores.UPS
Imports Integration.Fornecedores.UPS.UPSProvider.ModeloDados.Request.UploadFile

Partial Public Class bllCartas_Porte
    Inherits bllBase

    ''' <summary>
    ''' InserirManual wraps this in a lambda for the carrier helpers, so saving runs when the helper
    ''' calls it; InserirUPS calls it straight away when the user has no UPS account.
    ''' </summary>
    Private Shared Sub Inserir_CP_Operacao(ByVal umaCarta_Porte As Classes.clsCartas_Porte)
        InserirCP(umaCarta_Porte)
    End Sub

    ''' <summary>
    ''' The Alterar counterpart, with Operador captured by the lambda, since an Action takes no
    ''' arguments.
    ''' </summary>
    Private Shared Sub Alterar_CP_Operacao(ByVal umaCarta_Porte As Classes.clsCartas_Porte, ByVal Operador As String)
        AlterarCP(umaCarta_Porte, Operador)
    End Sub

End Class
