''' <summary>
''' Stores tracking events and postcode routing, and reads back routing, agency and postcode tables
''' changed since a given moment. Each tracking event is inserted in turn and receives the id of its
''' new row, while routing rows are upserted per postcode inside one EmTransacao call. It also lists
''' proof-of-delivery records and deletes them by id.
''' </summary>
Public Class Routing
    Inherits dalBase

    Public Shared Function GetInstance() As Routing
        Return New Routing()
    End Function

    Public Sub Inserir(ByVal Lista As List(Of TransportaObjectTracking))
        ' Each object's ID is overwritten with the id from its inserted row.
        EmTransacao(Sub() Lista.ForEach(Sub(t) t.ID = CLng(InserirEntidade("transporta_tracking", t)("id"))))
    End Sub

    Public Sub Inserir(ByVal Lista As List(Of TransportaRouting))
        ' The table keeps one row per postcode. A repeated postcode replaces its route and agency
        ' and refreshes dataatualizacao, so ListaAtualizacaoRouting picks it up again.
        EmTransacao(Sub() Lista.ForEach(Sub(r) Executar("INSERT INTO transporta_routing (codigopostal, rota, agencia) VALUES (@p0, @p1, @p2) " &
                                                        "ON CONFLICT (codigopostal) DO UPDATE SET rota = @p1, agencia = @p2, dataatualizacao = now()", r.CodigoPostal, r.Rota, r.Agencia)))
    End Sub

    Public Function ListaAtualizacaoRouting(ByVal Data As Date) As List(Of TransportaRouting)
        ' Data is compared as a full timestamp, not cast to a date, and rows changed exactly at
        ' Data are included.
        Return LerLista(Of TransportaRouting)("SELECT * FROM transporta_routing WHERE dataatualizacao >= @p0 ORDER BY codigopostal", Data)
    End Function

    Public Function ListaAtualizacaoEnvialiaAgencias(ByVal Data As Date) As List(Of EnvialiaAgencia)
        Return LerLista(Of EnvialiaAgencia)("SELECT * FROM envialia_agencias WHERE dataatualizacao >= @p0 ORDER BY agencia", Data)
    End Function

    Public Function ListaAtualizacaoEnvialiaCodigosPostaisAgencias(ByVal Data As Date) As List(Of EnvialiaCodigoPostalAgencia)
        Return LerLista(Of EnvialiaCodigoPostalAgencia)("SELECT * FROM envialia_codigos_postais_agencias WHERE dataatualizacao >= @p0 ORDER BY codigopostal", Data)
    End Function

    Public Function getPODs() As List(Of TalnoNixPOD)
        Return LerLista(Of TalnoNixPOD)("SELECT * FROM talnonix_pods ORDER BY data")
    End Function

    Public Sub deletePods(ByVal IDs As List(Of Guid))
        ' The Guid array reaches the ParamArray as a single parameter and deletes every listed id
        ' in one statement.
        Executar("DELETE FROM talnonix_pods WHERE id = ANY(@p0)", IDs.ToArray())
    End Sub

End Class
