Imports Classes

Public Class MoradasTests

    ''' <summary>
    ''' A unique Nome lets Lista find this address.
    ''' </summary>
    Private Shared Function Nova(pais As String, estado As String) As clsMorada
        Return New clsMorada With {.Nome = Chave("M"), .Morada1 = "Rua B", .CodigoPostal = "1000", .Cidade = "Lisboa", .Pais = pais, .Estado = estado}
    End Function

    <Fact>
    Public Sub Moradas_Crud_ETipos()
        Dim m = Nova("PT", "XX")
        bllMoradas.Inserir(m)
        ' Estado "XX" on a PT address is stored blank.
        Assert.Equal("", bllMoradas.Ficha(m.Morada.Value).Estado)
        m.Cidade = "Sintra"
        bllMoradas.Alterar(m)
        Assert.Equal("Sintra", bllMoradas.Lista().Single(Function(x) x.Nome = m.Nome).Cidade)
        bllMoradas.Eliminar(m.Morada.Value)
        Assert.Null(bllMoradas.Ficha(m.Morada.Value))
        Assert.NotEmpty(bllMoradas.TiposMorada())
    End Sub

    <Fact>
    Public Sub Valida_EstadoSoParaUSeCA()
        Dim us = Nova("US", "NY"), es = Nova("ES", "MD"), minusc = Nova("us", "NY")
        ' Valida returns True and clears Estado outside the US; the lowercase "us" is cleared as
        ' well.
        Assert.True(bllMoradas.Valida(us) AndAlso bllMoradas.Valida(es) AndAlso bllMoradas.Valida(minusc))
        Assert.Equal({"NY", "", ""}, {us.Estado, es.Estado, minusc.Estado})
        ' CA with no state gives only the state message.
        Assert.Equal("Tem de escolher o estado." & Environment.NewLine, Assert.Throws(Of Exception)(Function() bllMoradas.Valida(Nova("CA", ""))).Message)
        Dim ex = Assert.Throws(Of Exception)(Function() bllMoradas.Valida(New clsMorada With {.Pais = "US"})).Message
        ' An address with nothing but Pais US yields five messages, the state among them.
        Assert.Equal(5, ex.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Length)
        Assert.Contains("Tem de escolher o estado.", ex)
    End Sub

End Class
