''' <summary>
''' Client registrations keyed by ID; Existe_Registos tells whether the table holds any row at all.
''' </summary>
Public Class dalRegisto_Clientes
    Inherits dalTabelaChave(Of clsRegisto_Clientes)

    Public Sub New()
        MyBase.New("registo_clientes", "ID")
    End Sub

    Public Shared Function GetInstance() As dalRegisto_Clientes
        Return New dalRegisto_Clientes()
    End Function

    Public Function Existe_Registos() As Boolean
        Return CBool(Valor("SELECT EXISTS (SELECT 1 FROM registo_clientes)"))
    End Function
End Class
