''' <summary>
''' Lists every row of metodos_pagamento as MetodoPagamento objects ordered by description, each
''' call working on the fresh instance that GetInstance returns.
''' </summary>
Public Class MetodosPagamento
    Inherits dalBase

    Public Shared Function GetInstance() As MetodosPagamento
        Return New MetodosPagamento()
    End Function

    Public Function Lista() As List(Of MetodoPagamento)
        Return LerLista(Of MetodoPagamento)("SELECT * FROM metodos_pagamento ORDER BY descricao")
    End Function
End Class
