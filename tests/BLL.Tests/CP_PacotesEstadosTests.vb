Imports Classes
Imports B = BLL.bllCartas_Porte

''' <summary>
''' Covers the parcel and state records of a saved note, and the state changes made through the
''' note's own methods.
''' </summary>
Public Class CP_PacotesEstadosTests

    <Fact>
    Sub Pacotes_LerAlterarEliminar()
        ' The steps below read parcels 1 and 2 and end with one left, so the saved note has
        ' exactly these two parcels.
        Dim cp = CartaGravada(, 2)
        Dim p = bllCP_Pacotes.Ficha(cp.Carta_Porte, cp.Serie, 2)
        p.Peso = 7
        bllCP_Pacotes.Alterar(p)
        ' Index 1 holds parcel 2, so the list is expected in parcel order.
        Assert.Equal(7D, bllCP_Pacotes.Lista(cp.Carta_Porte, cp.Serie)(1).Peso)
        bllCP_Pacotes.Eliminar(cp.Carta_Porte, cp.Serie, 1)
        ' Parcel 2 keeps its id after parcel 1 is deleted, so ids are not renumbered.
        Assert.Equal(2S, bllCP_Pacotes.Lista(cp.Carta_Porte, cp.Serie).Single().Id_Pacote)
    End Sub

    <Fact>
    Sub Estados_CRUDEAlteracoesDeEstado()
        Dim cp = CartaGravada()
        Dim d = Today.AddHours(10)
        bllCP_Estados.Inserir(New clsCP_Estados With {.Carta_Porte = cp.Carta_Porte, .Serie = cp.Serie, .Estado = "Em transito", .Data = d, .Operador = "op"})
        Dim e = bllCP_Estados.Ficha(cp.Carta_Porte, cp.Serie, "Em transito", d)
        e.Observacoes = "obs"
        bllCP_Estados.Alterar(e)
        Assert.Equal("obs", bllCP_Estados.Ficha(cp.Carta_Porte, cp.Serie, "Em transito", d).Observacoes)
        ' Two rows: the note's opening "Aberta" state and the one inserted above.
        Assert.Equal(2, bllCP_Estados.Ver_Estados_ID(cp.ID).Rows.Count)
        ' The operator passed here, not the one who made the state, is the one written to the
        ' note's log.
        bllCP_Estados.Eliminar(cp.Carta_Porte, cp.Serie, "Em transito", d, "op9")
        Assert.Equal("op9", B.getCartaPorteLogs(New Guid(cp.ID)).Single(Function(l) l.Descricao = "Estado eliminado: Em transito").Operador)
        Assert.Equal("Aberta", bllCP_Estados.Lista(cp.Carta_Porte, cp.Serie).Single().Estado)
        B.Alterar_Estado(cp.Carta_Porte, cp.Serie, "Entregue", "ok", "op", Now)
        Assert.Equal("Entregue", B.Ficha(cp.ID).Estado)
        B.AlterarEstado(cp.Carta_Porte, cp.Serie, "Devolvida", "x", "op")
        B.AlterarEstado(cp.Carta_Porte, cp.Serie, "Em armazem", "y")
        Assert.Equal("Em armazem", B.Ficha(cp.ID).Estado)
        ' The overload with a postal code before the state throws for "1111-111" and accepts
        ' "4000-001", the same code the tracking tests accept for these notes.
        Assert.ThrowsAny(Of Exception)(Sub() B.Alterar_Estado(cp.Carta_Porte, cp.Serie, "1111-111", "Entregue", "v"))
        B.Alterar_Estado(cp.Carta_Porte, cp.Serie, "4000-001", "Entregue", "v")
        ' Five states: Aberta, Entregue, Devolvida, Em armazem and the last Entregue.
        Assert.Equal(5, bllCP_Estados.Lista(cp.Carta_Porte, cp.Serie).Count)
    End Sub

End Class
