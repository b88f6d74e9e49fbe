''' <summary>
''' Binds the keyed-table base to zonas_precos, keyed on Servico, Zona, Cliente, Pacote and Peso
''' together.
''' </summary>
Public Class dalZonas_Precos
    Inherits dalTabelaChave(Of clsZonas_Precos)

    Public Sub New()
        MyBase.New("zonas_precos", "Servico", "Zona", "Cliente", "Pacote", "Peso")
    End Sub

    Public Shared Function GetInstance() As dalZonas_Precos
        Return New dalZonas_Precos()
    End Function
End Class
