''' <summary>
''' Returns the MetodoPagamento list directly from the DAL.MetodosPagamento instance, with no
''' processing here.
''' </summary>
Public Class MetodosPagamento
    Inherits bllBase

#Region "CRUD"

    Public Overloads Shared Function Lista() As Generic.List(Of Classes.MetodoPagamento)
        Return DAL.MetodosPagamento.GetInstance.Lista
    End Function

#End Region

End Class
