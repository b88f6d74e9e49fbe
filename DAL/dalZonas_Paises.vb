''' <summary>
''' Binds the keyed-table base to zonas_paises, keyed on Servico, Pais and Cliente together.
''' </summary>
Public Class dalZonas_Paises
    Inherits dalTabelaChave(Of clsZonas_Paises)

    Public Sub New()
        MyBase.New("zonas_paises", "Servico", "Pais", "Cliente")
    End Sub

    Public Shared Function GetInstance() As dalZonas_Paises
        Return New dalZonas_Paises()
    End Function
End Class
