Imports Classes.Logistica
Imports BLL.Logistica

Public Class PosicoesLogisticasTests

    <Fact>
    Public Sub Posicao_InsereLeAlteraListaEElimina()
        Dim p = New clsPosicao_Logistica With {.Posicao_Logistica = Chave("P"), .Descricao = "Corredor 1"}
        bllPosicoes_Logisticas.Inserir(p)
        Assert.Equal("Corredor 1", bllPosicoes_Logisticas.Ficha(p.Posicao_Logistica).Descricao)
        p.Descricao = "Corredor 2"
        bllPosicoes_Logisticas.Alterar(p)
        ' Alterar keeps the key and updates Descricao, and Lista shows the new value.
        Assert.Contains(bllPosicoes_Logisticas.Lista(), Function(x) x.Posicao_Logistica = p.Posicao_Logistica AndAlso x.Descricao = "Corredor 2")
        bllPosicoes_Logisticas.Eliminar(p.Posicao_Logistica)
        ' Ficha returns Nothing once the position is deleted.
        Assert.Null(bllPosicoes_Logisticas.Ficha(p.Posicao_Logistica))
    End Sub

End Class
