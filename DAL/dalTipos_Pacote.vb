''' <summary>
''' Tipos_pacote rows keyed on Pacote through the shared keyed base, plus Lista_2, which returns
''' them as a DataTable ordered by pacote.
''' </summary>
Public Class dalTipos_Pacote
    Inherits dalTabelaChave(Of clsTipos_Pacote)

    Public Sub New()
        MyBase.New("tipos_pacote", "Pacote")
    End Sub

    Public Shared Function GetInstance() As dalTipos_Pacote
        Return New dalTipos_Pacote()
    End Function

    Public Function Lista_2() As DataTable
        Return Tabela("SELECT * FROM tipos_pacote ORDER BY pacote")
    End Function
End Class
