''' <summary>
''' Ties dalTabelaChave to clsCargos with the arguments "cargos" and "Cargo".
''' </summary>
Public Class dalCargos
    Inherits dalTabelaChave(Of clsCargos)

    Public Sub New()
        MyBase.New("cargos", "Cargo")
    End Sub

    Public Shared Function GetInstance() As dalCargos
        Return New dalCargos()
    End Function
End Class
