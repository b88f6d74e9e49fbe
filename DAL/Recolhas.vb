''' <summary>
''' Manages pickups together with their two addresses, their volume lines and a history table.
''' Carregar is the one loader behind every Ficha and Lista: it maps each row, then reads both
''' addresses through MoradasOperacoes and queries the volumes of that pickup. Writes go through
''' EmTransacao in a fixed order: first the main row, then GravarDetalhe, then Historico. Historico
''' copies the state, courier and branch from the current row, so it has to come after the update it
''' records. The class also handles courier assignment, read flags and marking external waybills as
''' exported.
''' </summary>
Public Class Recolhas
    Inherits dalBase

    Public Shared Function GetInstance() As Recolhas
        Return New Recolhas()
    End Function

    ''' <summary>
    ''' One query returns the pickups, then each pickup costs one more query for its volumes; p is
    ''' passed through unchanged as the query parameters.
    ''' </summary>
    Private Shared Function Carregar(ByVal sql As String, ParamArray p() As Object) As List(Of Recolha)
        Return Tabela(sql, p).Rows.Cast(Of DataRow).Select(Function(r)
                                                                Dim umaRecolha = Mapear(Of Recolha)(r)
                                                                umaRecolha.MoradaRecolha = MoradasOperacoes.Ler(r("morada_recolha"))
                                                                umaRecolha.MoradaEntrega = MoradasOperacoes.Ler(r("morada_entrega"))
                                                                umaRecolha.Volumes = LerLista(Of RecolhaVolume)("SELECT * FROM recolhas_volumes WHERE recolha = @p0 ORDER BY id", umaRecolha.ID)
                                                                Return umaRecolha
                                                            End Function).ToList()
    End Function

    ''' <summary>
    ''' Writes the values returned by MoradasOperacoes.Gravar into the existing row, so the pickup
    ''' row must already exist. Volumes are only ever inserted, so callers that re-save must delete
    ''' the old volume lines first. A Nothing Volumes list writes no volume lines.
    ''' </summary>
    Private Shared Sub GravarDetalhe(ByVal umaRecolha As Recolha)
        Executar("UPDATE recolhas SET morada_recolha = @p0, morada_entrega = @p1 WHERE id = @p2",
                 MoradasOperacoes.Gravar(umaRecolha.MoradaRecolha), MoradasOperacoes.Gravar(umaRecolha.MoradaEntrega), umaRecolha.ID)
        If umaRecolha.Volumes IsNot Nothing Then umaRecolha.Volumes.ForEach(Sub(v) Executar("INSERT INTO recolhas_volumes (recolha, tipo, descricao, peso, volumes) VALUES (@p0, @p1, @p2, @p3, @p4)",
                                                                                            umaRecolha.ID, v.Tipo, v.Descricao, v.Peso, v.Volumes))
    End Sub

    ''' <summary>
    ''' The history row is a snapshot of the pickup's current estado, estafeta and filial plus the
    ''' motive. If no pickup has that id, nothing is inserted.
    ''' </summary>
    Private Shared Sub Historico(ByVal Recolha As Guid, ByVal Operador As String, Optional ByVal Motivo As String = Nothing)
        Executar("INSERT INTO recolhas_historico (recolha, operador, estado, estafeta, filial, motivo) SELECT id, @p1, estado, estafeta, filial, @p2 FROM recolhas WHERE id = @p0",
                 Recolha, Operador, Motivo)
    End Sub

    Public Sub Inserir(ByVal umaRecolha As Recolha)
        EmTransacao(Sub()
                        If umaRecolha.ID = Guid.Empty Then umaRecolha.ID = Guid.NewGuid()
                        ' When no courier is given, the route's default from rotas_estafetas is
                        ' used; AtribuirEstafeta maintains that default.
                        If umaRecolha.Estafeta Is Nothing Then umaRecolha.Estafeta = CStr(Valor("SELECT estafeta FROM rotas_estafetas WHERE rota = @p0", umaRecolha.Rota))
                        ' The pickup number comes from the inserted row.
                        umaRecolha.Numero = InserirEntidade("recolhas", umaRecolha)("numero").ToString()
                        GravarDetalhe(umaRecolha)
                        Historico(umaRecolha.ID, umaRecolha.Operador, "Registo")
                    End Sub)
    End Sub

    Public Sub Alterar(ByVal umaRecolha As Recolha)
        EmTransacao(Sub()
                        ' The old address references are read first, because the update below
                        ' overwrites them.
                        Dim antigas = Tabela("SELECT morada_recolha, morada_entrega FROM recolhas WHERE id = @p0", umaRecolha.ID)
                        If antigas.Rows.Count = 0 Then Throw New Exception("Recolha inexistente.")
                        Executar("DELETE FROM recolhas_volumes WHERE recolha = @p0", umaRecolha.ID)
                        ' The row's address columns are set to NULL before the old addresses are
                        ' removed, so the row no longer points at them when
                        ' MoradasOperacoes.Eliminar runs.
                        Executar("UPDATE recolhas SET morada_recolha = NULL, morada_entrega = NULL WHERE id = @p0", umaRecolha.ID)
                        ' ItemArray passes both old values, collection address then delivery
                        ' address.
                        MoradasOperacoes.Eliminar(antigas.Rows(0).ItemArray)
                        ' No history row is written for an edit; GravarDetalhe then stores the new
                        ' addresses and the full volume list.
                        AlterarEntidade("recolhas", umaRecolha, "id")
                        GravarDetalhe(umaRecolha)
                    End Sub)
    End Sub

    Public Function Ficha(ByVal ID As Guid) As Recolha
        Return Carregar("SELECT * FROM recolhas WHERE id = @p0", ID).FirstOrDefault()
    End Function

    Public Function Ficha(ByVal Numero As String) As Recolha
        Return Carregar("SELECT * FROM recolhas WHERE numero = @p0", Numero).FirstOrDefault()
    End Function

    Public Function Lista(ByVal Filial As String, ByVal Tipo As RecolhaTipos, ByVal Empresa As String) As List(Of Recolha)
        ' When Empresa is Nothing or empty, coalesce turns it into '' and the IN test passes for
        ' every company; otherwise only that company matches. Only pickups still in the Registada
        ' state are listed.
        Return Carregar("SELECT * FROM recolhas WHERE filial = @p0 AND tipo = @p1 AND coalesce(@p2, '') IN ('', empresa) AND estado = @p3 ORDER BY datarecolhapedida, numero",
                        Filial, Tipo, Empresa, RecolhaEstados.Registada)
    End Function

    Public Function Lista(ByVal Filial As String, ByVal Tipo As RecolhaTipos, ByVal Empresa As String, ByVal DataInicio As Date, ByVal DataFim As Date) As List(Of Recolha)
        ' There is no state filter here. The date window covers every day from DataInicio through
        ' DataFim inclusive.
        Return Carregar("SELECT * FROM recolhas WHERE filial = @p0 AND tipo = @p1 AND coalesce(@p2, '') IN ('', empresa) AND datarecolhapedida >= @p3::date AND datarecolhapedida < @p4::date + 1 ORDER BY datarecolhapedida, numero",
                        Filial, Tipo, Empresa, DataInicio, DataFim)
    End Function

    Public Function Lista(ByVal Filial As String, ByVal Tipo As RecolhaTipos, ByVal Dia As Date) As List(Of Recolha)
        ' Passing Dia as both bounds covers that single whole day, for any company.
        Return Lista(Filial, Tipo, "", Dia, Dia)
    End Function

    Public Function Lista(ByVal Cliente As String, ByVal DataInicial As Date, ByVal DataFinal As Date) As List(Of Recolha)
        Return Carregar("SELECT * FROM recolhas WHERE cliente = @p0 AND datarecolhapedida >= @p1::date AND datarecolhapedida < @p2::date + 1 ORDER BY datarecolhapedida, numero",
                        Cliente, DataInicial, DataFinal)
    End Function

    Public Function Lista(ByVal Estafeta As String, ByVal Data As Date, ByVal MarcarLido As Boolean, ByVal Operador As String) As List(Of Recolha)
        ' The day is matched by casting both sides to date. With MarcarLido, every returned pickup
        ' is stamped as read.
        Dim res = Carregar("SELECT * FROM recolhas WHERE estafeta = @p0 AND datarecolhapedida::date = @p1::date ORDER BY datarecolhapedida, numero", Estafeta, Data)
        If MarcarLido Then MarcarComoLida(res.Select(Function(r) r.ID).ToList())
        Return res
    End Function

    Public Function Lista(ByVal Recolhas As List(Of String), ByVal Operador As String) As List(Of Recolha)
        ' The array is wrapped in an Object array so that the ParamArray receives it as one
        ' parameter. A String array would otherwise be spread into separate parameters.
        Return Carregar("SELECT * FROM recolhas WHERE numero = ANY(@p0) ORDER BY numero", New Object() {Recolhas.ToArray()})
    End Function

    Public Sub RegistarRecolha(ByVal umaRecolha As Recolha)
        ' Date.MinValue stands for "not given" and is replaced with the current time.
        If umaRecolha.DataRecolhaPedida = Date.MinValue Then umaRecolha.DataRecolhaPedida = Now
        Inserir(umaRecolha)
    End Sub

    Public Sub AlterarEstado(ByVal Recolha As Guid, ByVal Operador As String, ByVal Motivo As String, ByVal Estado As RecolhaEstados)
        EmTransacao(Sub()
                        Executar("UPDATE recolhas SET estado = @p1 WHERE id = @p0", Recolha, Estado)
                        Historico(Recolha, Operador, Motivo)
                    End Sub)
    End Sub

    Public Function NumeroRecolhasPendentes() As Integer
        ' Counts only the pickups still in the Registada state.
        Return CInt(Valor("SELECT count(*) FROM recolhas WHERE estado = @p0", RecolhaEstados.Registada))
    End Function

    Public Function getRecolhasTransportaPorExportar() As List(Of clsCartas_Porte)
        ' Selects waybills flagged as pickups and not yet exported (a NULL export flag counts as
        ' not exported) whose external company is TRANS in any letter case. IS DISTINCT FROM keeps
        ' waybills whose state is NULL.
        Return LerLista(Of clsCartas_Porte)("SELECT * FROM cartas_porte WHERE cartaporterecolha AND NOT coalesce(recolha_exportada, false) AND upper(empresa_externa) = 'TRANS' AND estado IS DISTINCT FROM 'Anulada' ORDER BY data, cartaporte")
    End Function

    Public Sub RegistarRecolhaExterna(ByVal CartaPorte As clsCartas_Porte)
        ' A Nothing N_Recolha keeps the stored number, while the export flag is set in every case.
        Executar("UPDATE cartas_porte SET recolha_exportada = true, n_recolha = coalesce(@p1, n_recolha) WHERE id = @p0::uuid", CartaPorte.ID, CartaPorte.N_Recolha)
    End Sub

    Public Function getTiposVolume() As List(Of RecolhaVolume)
        Return LerLista(Of RecolhaVolume)("SELECT * FROM recolhas_tipos_volume ORDER BY tipo")
    End Function

    Public Sub AtribuirEstafeta(ByVal registo As AtribuirRecolhaEstafeta)
        EmTransacao(Sub()
                        ' With registo.Recolha set, only that pickup changes. With it Nothing,
                        ' every Registada pickup on registo.Rota gets the courier. RETURNING
                        ' supplies the ids that were changed so that each one gets its own history
                        ' row.
                        Dim ids = Coluna(Of Guid)("UPDATE recolhas SET estafeta = @p0 WHERE id = @p1 OR (@p1::uuid IS NULL AND rota = @p2 AND estado = @p3) RETURNING id",
                                                  registo.Estafeta, registo.Recolha, registo.Rota, RecolhaEstados.Registada)
                        ids.ForEach(Sub(id) Historico(id, registo.Operador, "Atribuição de estafeta"))
                        ' Sets the route's default courier, inserting it or replacing an existing
                        ' one; Inserir uses it for later pickups on the route.
                        If registo.PorDefeito Then Executar("INSERT INTO rotas_estafetas (rota, estafeta, operador) VALUES (@p0, @p1, @p2) ON CONFLICT (rota) DO UPDATE SET estafeta = @p1, operador = @p2, data = now()",
                                                            registo.Rota, registo.Estafeta, registo.Operador)
                    End Sub)
    End Sub

    Public Sub RegistarRecolhaAlteracaoEstafeta(ByVal Recolha As Guid, ByVal Estafeta As String, ByVal Operador As String)
        EmTransacao(Sub()
                        ' Resetting lida makes the pickup show as unread again after the courier
                        ' changes.
                        Executar("UPDATE recolhas SET estafeta = @p1, lida = false WHERE id = @p0", Recolha, Estafeta)
                        Historico(Recolha, Operador, "Alteração de estafeta")
                    End Sub)
    End Sub

    Public Sub MarcarComoLida(ByVal Recolhas As List(Of Guid))
        ' coalesce keeps the first reading time, whereas RegistarLeitura overwrites it with now().
        ' The Guid array is not an Object array, so it reaches the ParamArray as a single
        ' parameter.
        Executar("UPDATE recolhas SET lida = true, dataleitura = coalesce(dataleitura, now()) WHERE id = ANY(@p0)", Recolhas.ToArray())
    End Sub

    Public Function getEstafetaRecolhas(ByVal Estafeta As String) As List(Of Recolha)
        Return Carregar("SELECT * FROM recolhas WHERE estafeta = @p0 AND estado = @p1 ORDER BY datarecolhapedida, numero", Estafeta, RecolhaEstados.Registada)
    End Function

    Public Sub RegistarRecolhas(ByVal Recolhas As List(Of RegistoRecolha))
        EmTransacao(Sub() Recolhas.ForEach(Sub(r)
                                               ' A Date.MinValue date in a registration means the
                                               ' pickup is recorded at the current time.
                                               Executar("UPDATE recolhas SET estado = @p1, datarecolha = @p2, caixasrecolhidas = @p3 WHERE id = @p0",
                                                        r.Recolha, RecolhaEstados.Recolhida, If(r.Data = Date.MinValue, Now, r.Data), r.Caixas)
                                               Historico(r.Recolha, r.Operador, "Recolhida")
                                           End Sub))
    End Sub

    Public Sub TransferirRecolhas(ByVal Transferencias As List(Of RecolhaTransferencia))
        EmTransacao(Sub() Transferencias.ForEach(Sub(t)
                                                     ' A Nothing Filial keeps the current branch, but
                                                     ' estafeta is always overwritten, even with Nothing.
                                                     Executar("UPDATE recolhas SET filial = coalesce(@p1, filial), estafeta = @p2, lida = false WHERE id = @p0", t.Recolha, t.Filial, t.Estafeta)
                                                     Historico(t.Recolha, t.Operador, "Transferência")
                                                 End Sub))
    End Sub

    Public Sub RegistarLeitura(ByVal recolhas As List(Of String))
        ' Matches pickups by number rather than id; the wrapper keeps the String array as one
        ' parameter.
        Executar("UPDATE recolhas SET lida = true, dataleitura = now() WHERE numero = ANY(@p0)", New Object() {recolhas.ToArray()})
    End Sub

End Class
