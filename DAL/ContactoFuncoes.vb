''' <summary>
''' Lists the rows of contacto_funcoes ordered by contactofuncao; GetInstance builds a new object on
''' every call.
''' </summary>
Public Class ContactoFuncoes
    Inherits dalBase

    Public Shared Function GetInstance() As ContactoFuncoes
        Return New ContactoFuncoes()
    End Function

    Public Function Lista() As List(Of ContactoFuncao)
        Return LerLista(Of ContactoFuncao)("SELECT * FROM contacto_funcoes ORDER BY contactofuncao")
    End Function
End Class
