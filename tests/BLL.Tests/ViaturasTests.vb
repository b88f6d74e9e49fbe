Imports Classes

Public Class ViaturasTests

    <Fact>
    Public Sub Viaturas_CRUD()
        Dim m = Chave("M"), f = Chave("F")
        Viaturas.Gravar(New Viatura With {.Matricula = m, .Marca = "Renault", .Filial = f, .Operacional = True})
        ' Saving the same plate again updates the vehicle. This save leaves Operacional unset, so
        ' the default Lista leaves the vehicle out while Lista(False) and the branch list include
        ' it.
        Viaturas.Gravar(New Viatura With {.Matricula = m, .Marca = "Iveco", .Filial = f})
        Assert.Equal("Iveco", Viaturas.Ficha(m).Marca)
        Assert.Equal({0, 1, 1}, {Viaturas.Lista(), Viaturas.Lista(False), Viaturas.Lista(f)}.Select(Function(l) l.Where(Function(v) v.Matricula = m).Count))
        Viaturas.Eliminar(m)
        Assert.Null(Viaturas.Ficha(m))
        Assert.Contains("Revisão", Viaturas.getTiposManutencao())
        ' Fuel stations are seeded in SQL because only listing is exposed.
        Sql("INSERT INTO postos_abastecimento (nome) VALUES (@p0)", m)
        Assert.Contains(m, Viaturas.ListaPostosAbastecimento().Select(Function(p) p.Nome))
    End Sub

    <Fact>
    Public Sub Abastecimentos_EUso_ValidamTodosAntesDeGuardar()
        Dim m = Chave("M"), e = Chave("E")
        ' A factory for a fresh, valid fill-up each time, so each case spoils only one field.
        Dim novo = Function() New Abastecimento With {.Viatura = m, .Operador = e, .KMs = 1000, .Valor = 50, .Litros = 30, .Posto = 1}
        ' Each case pairs a change that breaks one field with the message prefix that must report
        ' it.
        For Each c In New(Action(Of Abastecimento), String)() {(Sub(a) a.Operador = "", "Operador"), (Sub(a) a.Viatura = Nothing, "Viatura"), (Sub(a) a.KMs = 0, "Kms"),
                (Sub(a) a.Valor = 0, "Valor do"), (Sub(a) a.Litros = -1, "Litros do"), (Sub(a) a.ValorAdBlue = -1, "Valor AdBlue"), (Sub(a) a.LitrosAdBlue = -1, "Litros AdBlue"), (Sub(a) a.Posto = 0, "Posto")}
            Dim mau = novo()
            c.Item1(mau)
            ' A bad record after a valid one fails the whole batch. The later count of 3 shows
            ' these failed batches stored nothing.
            Assert.StartsWith(c.Item2, Erro(Sub() Viaturas.RegistarAbastecimentos(Ls(novo(), mau))))
        Next
        ' An empty batch throws.
        Assert.Throws(Of Exception)(Sub() Viaturas.RegistarAbastecimentos(New List(Of Abastecimento)))
        Assert.Empty(Viaturas.ListaAbastecimentosViatura(m, Today, Today))
        Viaturas.RegistarAbastecimento(novo())
        Viaturas.RegistarAbastecimentos(Ls(novo(), novo()))
        Assert.Equal(3, Viaturas.ListaAbastecimentosViatura(m, Today, Today).Count)
        ' Three fill-ups of 30 litres for the driver sum to 90.
        Assert.Equal(90D, Viaturas.ListaAbastecimentosViaturasEstafeta(e, Today, Today).Sum(Function(a) a.Litros))
        Dim uso As New RegistoUsoViatura With {.Viatura = m, .Operador = e}
        ' Usage without KMs is rejected with a message starting with Kms.
        Assert.StartsWith("Kms", Erro(Sub() Viaturas.RegistarUsoViaturas(Ls(uso))))
        uso.KMs = 120
        Viaturas.RegistarUsoViaturas(Ls(uso))
        Assert.Equal(120, Viaturas.ListaRegistarUsoViatura(m, Today, Today).Single().KMs)
        ' The same-day range finds the record and tomorrow's range finds none.
        Assert.Equal({0, 1}, {Today.AddDays(1), Today}.Select(Function(d) Viaturas.ListaUsoViaturasEstafeta(e, d, d).Count))
    End Sub

End Class
