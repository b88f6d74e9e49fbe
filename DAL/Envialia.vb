''' <summary>
''' Lists the rows of contas_envialia ordered by agencia and codigocliente; GetInstance builds a new
''' object on every call.
''' </summary>
Public Class Envialia
    Inherits dalBase

    Public Shared Function GetInstance() As Envialia
        Return New Envialia()
    End Function

    Public Function Lista() As List(Of ContaEnvialia)
        Return LerLista(Of ContaEnvialia)("SELECT * FROM contas_envialia ORDER BY agencia, codigocliente")
    End Function
End Class
