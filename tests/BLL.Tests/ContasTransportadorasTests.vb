''' <summary>
''' Checks the carrier account readers against seeded accounts. Lista builds a new list each call,
''' and ListaCach hands back the last one built. CTT lookups by key reuse one cached record and
''' return Nothing for an unknown centre.
''' </summary>
Public Class ContasTransportadorasTests

    <Fact>
    Public Sub Contas_GuardadasUmaHora()
        Dim envialia = bllEnvialia.Lista()
        Assert.Contains(envialia, Function(c) c.Agencia = "2800")
        Assert.Same(envialia, bllEnvialia.ListaCach())
        Assert.NotSame(envialia, bllEnvialia.Lista())
        Dim contas = TalnoNix.Lista()
        Assert.Same(contas, TalnoNix.ListaCach())
        Assert.Equal("Conta geral TalnoNix", TalnoNix.Ficha("TN001").Nome)
        Dim ctt = CTTExpresso.FichaCach("CTT001")
        Assert.True(ctt.ClientId = "CLI001" AndAlso ctt.UserID = 101 AndAlso ctt.AuthenticationID.HasValue)
        Assert.Same(ctt, CTTExpresso.FichaCach("CTT001"))
        Assert.Equal("Lisboa", CTTExpresso.FichaCentroCach("CTTLIS").Morada.Cidade)
        Assert.Null(CTTExpresso.FichaCentroCach("NAOHA"))
    End Sub

End Class
