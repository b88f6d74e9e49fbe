''' <summary>
''' Weight brackets in pesos, keyed by Servico, Pacote and Peso and handled through dalTabelaChave.
''' </summary>
Public Class dalPesos
    Inherits dalTabelaChave(Of clsPesos)

    Public Sub New()
        MyBase.New("pesos", "Servico", "Pacote", "Peso")
    End Sub

    Public Shared Function GetInstance() As dalPesos
        Return New dalPesos()
    End Function
End Class
