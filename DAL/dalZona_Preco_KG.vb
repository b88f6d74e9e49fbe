''' <summary>
''' Binds the keyed-table base to zona_preco_kg, keyed on Servico, Zona, Cliente and Pacote
''' together.
''' </summary>
Public Class dalZona_Preco_KG
    Inherits dalTabelaChave(Of clsZona_Preco_KG)

    Public Sub New()
        MyBase.New("zona_preco_kg", "Servico", "Zona", "Cliente", "Pacote")
    End Sub

    Public Shared Function GetInstance() As dalZona_Preco_KG
        Return New dalZona_Preco_KG()
    End Function
End Class
