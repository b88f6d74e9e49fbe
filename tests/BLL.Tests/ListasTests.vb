''' <summary>
''' Checks that the read-only lookup readers return seeded rows and that the logs reader respects
''' its date range. Rows that no BLL member writes are inserted with Sql under a unique key, so each
''' assertion looks only at this test's rows.
''' </summary>
Public Class ListasTests

    <Fact>
    Public Sub ListasSoDeLeitura_DevolvemAsLinhasDaBase()
        Assert.Contains("Sim", Opcoes.Lista().Select(Function(o) o.Descricao))
        Assert.Contains(New Date(2025, 12, 25), Feriados.Lista().Select(Function(o) o.Data))
        Assert.Contains("MB", MetodosPagamento.Lista().Select(Function(o) o.MetodoPagamento))
        Assert.Contains("Contabilidade", ContactoFuncoes.Lista().Select(Function(o) o.Descricao))
        Dim k = Chave("C")
        ' One command runs two inserts that share @p0; the database_fichas values are positional.
        Sql("INSERT INTO comerciais (nome) VALUES (@p0); INSERT INTO database_fichas VALUES (@p0, 'srv', 'bd' || @p0)", k)
        Assert.Contains(k, Comerciais.Lista().Select(Function(o) o.Nome))
        Assert.Equal("bd" & k, DataBaseFichas.Ficha(k).BaseDados)
        Assert.Contains(k, DataBaseFichas.Lista().Select(Function(o) o.Filial))
    End Sub

    <Fact>
    Public Sub Logs_DoOperadorEntreDatas_IncluiODiaFinal()
        Dim op = Chave("OP")
        Sql("INSERT INTO logs (data, operador, descricao) VALUES ('2024-3-1 10:00', @p0, 'a'), ('2024-3-5 18:30', @p0, 'b'), ('2024-3-6', @p0, 'c'), ('2024-3-3', 'x', 'd')", op)
        ' An end date of 3/5 still takes the 18:30 entry of that day, but not 3/6 or another
        ' operator's row.
        Assert.Equal({"a", "b"}, Logs.getOperadorLogs(op, #3/1/2024#, #3/5/2024#).Select(Function(x) x.Descricao))
        Assert.Empty(Logs.getOperadorLogs(op, #3/2/2024#, #3/4/2024#))
    End Sub

End Class
