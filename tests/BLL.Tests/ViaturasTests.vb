Imports Classes

Public Class ViaturasTests

    Private Shared Function Abast(ByVal Viatura As String, ByVal Estafeta As String) As Abastecimento
        Return New Abastecimento With {.Viatura = Viatura, .Operador = Estafeta, .KMs = 1000, .Valor = 50, .Litros = 30, .Posto = 1}
    End Function

    <Fact>
    Public Sub Viaturas_CRUD()
        Dim m = Chave("M"), f = Chave("F")
        Viaturas.Gravar(New Viatura With {.Matricula = m, .Marca = "Renault", .Filial = f, .Operacional = True})
        Assert.Equal("Renault", Viaturas.Ficha(m).Marca)
        Assert.Contains(Viaturas.Lista(), Function(v) v.Matricula = m)
        Viaturas.Gravar(New Viatura With {.Matricula = m, .Marca = "Iveco", .Filial = f, .Operacional = False})
        Assert.Equal("Iveco", Viaturas.Lista(f).Single().Marca)
        Assert.DoesNotContain(Viaturas.Lista(), Function(v) v.Matricula = m)
        Assert.Contains(Viaturas.Lista(False), Function(v) v.Matricula = m)
        Viaturas.Eliminar(m)
        Assert.Null(Viaturas.Ficha(m))
        Assert.Contains("Revisão", Viaturas.getTiposManutencao())
    End Sub

    <Fact>
    Public Sub Abastecimentos_ValidamTodosAntesDeGuardar()
        Dim m = Chave("M"), e = Chave("E")
        Dim casos As New List(Of (Action(Of Abastecimento), String)) From {
            (Sub(a) a.Operador = "", "Operador"), (Sub(a) a.Viatura = Nothing, "Viatura"), (Sub(a) a.KMs = 0, "Kms"), (Sub(a) a.Valor = 0, "Valor do"),
            (Sub(a) a.Litros = -1, "Litros do"), (Sub(a) a.ValorAdBlue = -1, "Valor AdBlue"), (Sub(a) a.LitrosAdBlue = -1, "Litros AdBlue"), (Sub(a) a.Posto = 0, "Posto")}
        For Each c In casos
            Dim mau = Abast(m, e)
            c.Item1(mau)
            Assert.StartsWith(c.Item2, Assert.Throws(Of Exception)(Sub() Viaturas.RegistarAbastecimento(mau)).Message)
            Assert.StartsWith(c.Item2, Assert.Throws(Of Exception)(Sub() Viaturas.RegistarAbastecimentos(New List(Of Abastecimento) From {Abast(m, e), mau})).Message)
        Next
        Assert.Throws(Of Exception)(Sub() Viaturas.RegistarAbastecimento(Nothing))
        Assert.Throws(Of Exception)(Sub() Viaturas.RegistarAbastecimentos(New List(Of Abastecimento)))
        Assert.Empty(Viaturas.ListaAbastecimentosViatura(m, Today, Today))
        Viaturas.RegistarAbastecimento(Abast(m, e))
        Viaturas.RegistarAbastecimentos(New List(Of Abastecimento) From {Abast(m, e), Abast(m, e)})
        Assert.Equal(3, Viaturas.ListaAbastecimentosViatura(m, Today, Today).Count)
        Assert.Equal(90D, Viaturas.ListaAbastecimentosViaturasEstafeta(e, Today, Today).Sum(Function(a) a.Litros))
    End Sub

    <Fact>
    Public Sub UsoViaturas_ValidaEGuarda()
        Dim m = Chave("M"), e = Chave("E")
        Assert.Throws(Of Exception)(Sub() Viaturas.RegistarUsoViaturas(Nothing))
        Assert.Equal("Kms do abastecimento inválidos", Assert.Throws(Of Exception)(Sub() Viaturas.RegistarUsoViaturas(
            New List(Of RegistoUsoViatura) From {New RegistoUsoViatura With {.Viatura = m, .Operador = e}})).Message)
        Viaturas.RegistarUsoViaturas(New List(Of RegistoUsoViatura) From {New RegistoUsoViatura With {.Viatura = m, .Operador = e, .KMs = 120}})
        Assert.Equal(120, Viaturas.ListaRegistarUsoViatura(m, Today, Today).Single().KMs)
        Assert.Equal(m, Viaturas.ListaUsoViaturasEstafeta(e, Today, Today).Single().Viatura)
        Assert.Empty(Viaturas.ListaUsoViaturasEstafeta(e, Today.AddDays(1), Today.AddDays(1)))
    End Sub

End Class
