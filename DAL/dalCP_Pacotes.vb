''' <summary>
''' Edits, deletes and reads the volumes of a carta de porte in cp_pacotes, keyed by carta_porte,
''' serie and id_pacote.
''' </summary>
Public Class dalCP_Pacotes
    Inherits dalBase

    Public Shared Function GetInstance() As dalCP_Pacotes
        Return New dalCP_Pacotes()
    End Function

    Public Sub Alterar(ByVal umCP_Pacote As clsCP_Pacotes)
        ' AlterarEntidade lower-cases the three key names to match the catalogue columns; zero
        ' rows changed means the volume is absent, so this throws.
        If AlterarEntidade("cp_pacotes", umCP_Pacote, "Carta_Porte", "Serie", "Id_Pacote") = 0 Then Throw New Exception("O volume não foi encontrado.")
    End Sub

    Public Sub Eliminar(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Id_Pacote As Short, ByVal Operador As String)
        ' Deleting a volume that does not exist changes nothing and raises no error, unlike
        ' Alterar.
        Executar("DELETE FROM cp_pacotes WHERE carta_porte = @p0 AND serie = @p1 AND id_pacote = @p2", Carta_Porte, Serie, Id_Pacote)
    End Sub

    Public Function Lista(ByVal Carta_Porte As Integer, ByVal Serie As String) As List(Of clsCP_Pacotes)
        Return LerLista(Of clsCP_Pacotes)("SELECT * FROM cp_pacotes WHERE carta_porte = @p0 AND serie = @p1 ORDER BY id_pacote", Carta_Porte, Serie)
    End Function

    Public Function Ficha(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Id_Pacote As Short) As clsCP_Pacotes
        Return LerFicha(Of clsCP_Pacotes)("SELECT * FROM cp_pacotes WHERE carta_porte = @p0 AND serie = @p1 AND id_pacote = @p2", Carta_Porte, Serie, Id_Pacote)
    End Function
End Class
