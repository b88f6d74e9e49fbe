''' <summary>
''' Rows of regras_iva keyed by Codigo, handled through dalTabelaChave.
''' </summary>
Public Class dalRegras_Iva
    Inherits dalTabelaChave(Of clsRegras_Iva)

    Public Sub New()
        MyBase.New("regras_iva", "Codigo")
    End Sub

    Public Shared Function GetInstance() As dalRegras_Iva
        Return New dalRegras_Iva()
    End Function
End Class
