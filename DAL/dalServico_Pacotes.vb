''' <summary>
''' Rows of servico_pacotes keyed by Servico and Pacotes, handled through dalTabelaChave with no
''' extra queries.
''' </summary>
Public Class dalServico_Pacotes
    Inherits dalTabelaChave(Of clsServico_Pacotes)

    Public Sub New()
        MyBase.New("servico_pacotes", "Servico", "Pacotes")
    End Sub

    Public Shared Function GetInstance() As dalServico_Pacotes
        Return New dalServico_Pacotes()
    End Function
End Class
