''' <summary>
''' Tipo_servico rows keyed on Tipo through the shared keyed base, plus Lista_2, which returns them
''' as a DataTable ordered by tipo.
''' </summary>
Public Class dalTipo_Servico
    Inherits dalTabelaChave(Of clsTipo_Servico)

    Public Sub New()
        MyBase.New("tipo_servico", "Tipo")
    End Sub

    Public Shared Function GetInstance() As dalTipo_Servico
        Return New dalTipo_Servico()
    End Function

    Public Function Lista_2() As DataTable
        Return Tabela("SELECT * FROM tipo_servico ORDER BY tipo")
    End Function
End Class
