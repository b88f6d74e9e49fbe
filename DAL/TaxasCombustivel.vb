''' <summary>
''' Keeps fuel surcharge rates per date and service alongside a reference diesel value per date in a
''' second table. Inserir upserts the reference and each rate inside one EmTransacao call, and
''' Eliminar removes both for a date. The reference reads load the reference row first and attach
''' that date's rates; the "latest" variants use the most recent date.
''' </summary>
Public Class TaxasCombustivel
    Inherits dalBase

    Public Shared Function GetInstance() As TaxasCombustivel
        Return New TaxasCombustivel()
    End Function

    Public Function Lista() As List(Of TaxaCombustivel)
        Return LerLista(Of TaxaCombustivel)("SELECT * FROM taxas_combustivel ORDER BY data DESC, servico")
    End Function

    Public Function getTaxasCombustivelData(Data As Date) As List(Of TaxaCombustivel)
        Return LerLista(Of TaxaCombustivel)("SELECT * FROM taxas_combustivel WHERE data = @p0::date ORDER BY servico", Data)
    End Function

    Public Function getUltimasTaxasCombustivelData() As List(Of TaxaCombustivel)
        ' The subquery picks the latest date; an empty table gives a NULL max and therefore no
        ' rows.
        Return LerLista(Of TaxaCombustivel)("SELECT * FROM taxas_combustivel WHERE data = (SELECT max(data) FROM taxas_combustivel) ORDER BY servico")
    End Function

    Public Function getTaxasCombustivelDatas() As List(Of TaxaCombustivelData)
        ' UNION merges the dates of both tables and drops duplicates, so a date that exists in
        ' only one table is still listed once.
        Return LerLista(Of TaxaCombustivelData)("SELECT data FROM taxas_combustivel UNION SELECT data FROM taxas_combustivel_gasoleo ORDER BY data DESC")
    End Function

    Public Sub Eliminar(Data As Date, Operador As String)
        EmTransacao(Sub()
                        Executar("DELETE FROM taxas_combustivel WHERE data = @p0::date", Data)
                        Executar("DELETE FROM taxas_combustivel_gasoleo WHERE data = @p0::date", Data)
                    End Sub)
    End Sub

    Public Sub Inserir(Data As Date, Taxas As List(Of TaxaCombustivel), Operador As String, ValorGasoleoReferencia As Decimal)
        EmTransacao(Sub()
                        ' EXCLUDED holds the values proposed by this insert, so an existing date
                        ' gets the new value and operator.
                        Executar("INSERT INTO taxas_combustivel_gasoleo (data, valor, operador) VALUES (@p0::date, @p1, @p2) ON CONFLICT (data) DO UPDATE SET valor = EXCLUDED.valor, operador = EXCLUDED.operador", Data, ValorGasoleoReferencia, Operador)
                        For Each t In Taxas
                            ' Rates for services absent from Taxas are left as they were for that
                            ' date.
                            Executar("INSERT INTO taxas_combustivel (data, servico, taxa, operador) VALUES (@p0::date, @p1, @p2, @p3) ON CONFLICT (data, servico) DO UPDATE SET taxa = EXCLUDED.taxa, operador = EXCLUDED.operador", Data, t.Servico, t.Taxa, Operador)
                        Next
                    End Sub)
    End Sub

    Public Function getTaxasCombustiveleReferenciaGasoleoData(Data As Date) As TaxasCombustivelGasoleoReferencia
        Dim r = LerFicha(Of TaxasCombustivelGasoleoReferencia)("SELECT * FROM taxas_combustivel_gasoleo WHERE data = @p0::date", Data)
        ' Rates are attached only when a reference row exists; a date with rates but no reference
        ' returns Nothing.
        If r IsNot Nothing Then r.Taxas = getTaxasCombustivelData(r.Data)
        Return r
    End Function

    Public Function getUltimasTaxasCombustiveleReferenciaGasoleoData() As TaxasCombustivelGasoleoReferencia
        ' When the max query returns no date, Date.MinValue is looked up instead.
        Return getTaxasCombustiveleReferenciaGasoleoData(If(CType(Valor("SELECT max(data) FROM taxas_combustivel_gasoleo"), Date?), Date.MinValue))
    End Function
End Class
