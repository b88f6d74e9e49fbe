Public Class dalCodigos_Postais
    Inherits dalBase

    Public Shared Function GetInstance() As dalCodigos_Postais
        Return New dalCodigos_Postais()
    End Function

    Public Sub Inserir(ByVal umCodigo_Postal As clsCodigos_Postais)
        InserirEntidade("codigos_postais", umCodigo_Postal)
    End Sub

    Public Sub Alterar(ByVal umCodigo_Postal As clsCodigos_Postais)
        ' The three trailing names are the key columns that pick the row to update, the same key
        ' that Eliminar and Ficha filter on.
        AlterarEntidade("codigos_postais", umCodigo_Postal, "pais", "codigo_postal", "localidade")
    End Sub

    Public Sub Eliminar(ByVal Pais As String, ByVal Codigo_Postal As String, ByVal Localidade As String)
        Executar("DELETE FROM codigos_postais WHERE pais = @p0 AND codigo_postal = @p1 AND localidade = @p2", Pais, Codigo_Postal, Localidade)
    End Sub

    Public Function Ficha(ByVal Pais As String, ByVal Codigo_Postal As String, ByVal Localidade As String) As clsCodigos_Postais
        Return LerFicha(Of clsCodigos_Postais)("SELECT * FROM codigos_postais WHERE pais = @p0 AND codigo_postal = @p1 AND localidade = @p2", Pais, Codigo_Postal, Localidade)
    End Function

    Public Function Lista() As List(Of clsCodigos_Postais)
        Return LerLista(Of clsCodigos_Postais)("SELECT * FROM codigos_postais ORDER BY pais, codigo_postal, localidade")
    End Function

    Public Function Ver_Codigos_Postais(ByVal Pais As String, ByVal Codigo_Postal As String) As DataTable
        Return Tabela("SELECT * FROM codigos_postais WHERE pais = @p0 AND codigo_postal = @p1 ORDER BY localidade", Pais, Codigo_Postal)
    End Function

    Public Function ListaLocalidade(ByVal Pais As String, ByVal CodigoPostal As String) As List(Of Localidade)
        Return LerLista(Of Localidade)("SELECT localidade, codigo_postal AS codigopostal FROM codigos_postais WHERE pais = @p0 AND codigo_postal = @p1 ORDER BY localidade", Pais, CodigoPostal)
    End Function

    Public Sub GravarInternos(ByVal CodigosPostais As List(Of CodigoPostalInterno))
        EmTransacao(Sub()
                        For Each c In CodigosPostais
                            ' Upserts on codigopostal plus localidade, so an existing pair has its
                            ' branch, route and flag replaced. A Nothing Ativo becomes true on
                            ' insert, and also on update, because EXCLUDED holds the proposed row.
                            ' Pairs repeated in the list run as separate statements, so the last
                            ' one wins.
                            Executar("INSERT INTO codigos_postais_internos (codigopostal, localidade, filial, rota, ativo) VALUES (@p0, @p1, @p2, @p3, COALESCE(@p4, true)) " &
                                     "ON CONFLICT (codigopostal, localidade) DO UPDATE SET filial = EXCLUDED.filial, rota = EXCLUDED.rota, ativo = EXCLUDED.ativo",
                                     c.CodigoPostal, c.Localidade, c.Filial, c.Rota, c.Ativo)
                        Next
                    End Sub)
    End Sub

    ''' <summary>
    ''' condicao is pasted into the SQL as text rather than bound, so only the fixed fragments below
    ''' are passed to it.
    ''' </summary>
    Private Function Internos(ByVal condicao As String) As List(Of CodigoPostalInterno)
        Return LerLista(Of CodigoPostalInterno)("SELECT * FROM codigos_postais_internos WHERE " & condicao & " ORDER BY codigopostal, localidade")
    End Function

    Public Function ListaInternos() As List(Of CodigoPostalInterno)
        Return Internos("ativo")
    End Function

    Public Function ListaInternosTodos() As List(Of CodigoPostalInterno)
        ' The literal true filter returns inactive codes as well.
        Return Internos("true")
    End Function

    Public Function ListaInternosRotaES() As List(Of CodigoPostalInterno)
        Return Internos("ativo AND rota = 'ES'")
    End Function

    Public Function ListaInternosSemRotaES() As List(Of CodigoPostalInterno)
        ' IS DISTINCT FROM keeps active rows whose rota is NULL, which rota <> 'ES' would drop.
        Return Internos("ativo AND rota IS DISTINCT FROM 'ES'")
    End Function

    Public Function ListaInternosGeralSede() As List(Of CodigoPostalInterno)
        ' lower() lets the branch match 'sede' in any letter case.
        Return Internos("ativo AND lower(filial) = 'sede'")
    End Function
End Class
