Namespace Logistica
Public Class dalPosicoes_Logisticas
    Inherits dalBase

    Public Shared Function GetInstance() As dalPosicoes_Logisticas
        Return New dalPosicoes_Logisticas()
    End Function

    Public Sub Inserir(ByVal umPosicao_Logistica As Classes.Logistica.clsPosicao_Logistica)
        ' InserirEntidade writes the object into posicoes_logisticas.
        InserirEntidade("posicoes_logisticas", umPosicao_Logistica)
    End Sub

    Public Sub Alterar(ByVal umPosicao_Logistica As Classes.Logistica.clsPosicao_Logistica)
        ' AlterarEntidade updates the row whose posicao_logistica column matches the object's key.
        AlterarEntidade("posicoes_logisticas", umPosicao_Logistica, "posicao_logistica")
    End Sub

    Public Sub Eliminar(ByVal Posicao_Logistica As String)
        ' Positions are keyed by a text code, not a generated id.
        Executar("DELETE FROM posicoes_logisticas WHERE posicao_logistica = @p0", Posicao_Logistica)
    End Sub

    Public Function Lista() As List(Of Classes.Logistica.clsPosicao_Logistica)
        ' Every position, ordered by its code.
        Return LerLista(Of Classes.Logistica.clsPosicao_Logistica)("SELECT * FROM posicoes_logisticas ORDER BY posicao_logistica")
    End Function

    Public Function Ficha(ByVal Posicao_Logistica As String) As Classes.Logistica.clsPosicao_Logistica
        Return LerFicha(Of Classes.Logistica.clsPosicao_Logistica)("SELECT * FROM posicoes_logisticas WHERE posicao_logistica = @p0", Posicao_Logistica)
    End Function
End Class
End Namespace
