Imports Classes

Public Class TaxasCombustivelTests

    ''' <summary>
    ''' Wraps one service/rate pair in the list shape that Inserir expects.
    ''' </summary>
    Friend Shared Function Taxa(s As String, v As Decimal) As List(Of TaxaCombustivel)
        Return New List(Of TaxaCombustivel) From {New TaxaCombustivel With {.Servico = s, .Taxa = v}}
    End Function

    <Fact>
    Public Sub Taxas_InserirLerEliminar()
        ' The date is the first day of a random month between 1900 and 1998, far before the tax
        ' dates the later steps rely on.
        Dim d = New Date(1900 + New Random().Next(99), 1 + New Random().Next(12), 1), s = Chave("S")
        ' The last argument is the diesel reference value, which is read back as Valor.
        TaxasCombustivel.Inserir(d, Taxa(s, 12.5D), "teste", 1.65D)
        Dim r = TaxasCombustivel.getTaxasCombustiveleReferenciaGasoleoData(d)
        Assert.Equal(1.65D, r.Valor)
        Assert.Equal(12.5D, r.Taxas.Single(Function(x) x.Servico = s).Taxa)
        Assert.Contains(TaxasCombustivel.getTaxasCombustivelDatas(), Function(x) x.Data = d)
        Assert.Contains(TaxasCombustivel.Lista(), Function(x) x.Servico = s)
        TaxasCombustivel.Eliminar(d, "teste")
        ' After Eliminar, the lookup for that date returns Nothing.
        Assert.Null(TaxasCombustivel.getTaxasCombustiveleReferenciaGasoleoData(d))
        ' One month past the latest stored date guarantees that this insert becomes the latest
        ' entry.
        d = TaxasCombustivel.getTaxasCombustivelDatas().Max(Function(x) x.Data).AddMonths(1)
        TaxasCombustivel.Inserir(d, Taxa(s, 3), "teste", 1.7D)
        Assert.Equal(3D, TaxasCombustivel.getUltimasTaxasCombustivelData().Single().Taxa)
        Dim g = TaxasCombustivel.getUltimasTaxasCombustiveleReferenciaGasoleoData()
        Assert.Equal((d, 1.7D), (g.Data, g.Valor))
        ' Deleting the entry stops it from staying the latest date for other tests.
        TaxasCombustivel.Eliminar(d, "teste")
    End Sub

    <Fact>
    Public Sub SemData_UsaOPrimeiroDiaDoMes()
        ' The rate is set on the first of the current month and a different one on the second day.
        Dim primeiro = New Date(Date.Today.Year, Date.Today.Month, 1), s = Chave("S")
        TaxasCombustivel.Inserir(primeiro, Taxa(s, 4), "teste", 1.5D)
        TaxasCombustivel.Inserir(primeiro.AddDays(1), Taxa(s, 9), "teste", 1.5D)
        ' With no date, the rate of the first day of the current month is used: 4, not the 9
        ' stored on day two.
        Assert.Equal(4D, TaxasCombustivel.getTaxasCombustivelData(Nothing).Single(Function(x) x.Servico = s).Taxa)
    End Sub

End Class
