''' <summary>
''' Stores and reads the status history of a carta de porte in cp_estados, identifying each row by
''' carta_porte, serie, estado and a timestamp compared to the second. Inserts truncate the
''' timestamp to seconds, so later lookups through the Chave condition, which truncates both sides,
''' find the same row. Deletion and its log entry run in one transaction, and updates and deletes
''' throw when no row matches. Tracking and notification queries join cartas_porte to filter by
''' recipient postcode, client or pending notification.
''' </summary>
Public Class dalCP_Estados
    Inherits dalBase

    Private Const Chave As String = "carta_porte = @p0 AND serie = @p1 AND estado = @p2 AND date_trunc('second', data) = date_trunc('second', @p3::timestamp)"
    Private Const Seguimento As String = "SELECT e.* FROM cp_estados e JOIN cartas_porte c ON c.carta_porte = e.carta_porte AND c.serie = e.serie WHERE "

    Public Shared Function GetInstance() As dalCP_Estados
        Return New dalCP_Estados()
    End Function

    Public Sub Inserir(ByVal umCP_Estado As clsCP_Estados)
        ' A Data left at Date.MinValue counts as unset, so the current time is stored instead; the
        ' generated id is copied onto the entity.
        umCP_Estado.ID = CLng(Valor("INSERT INTO cp_estados (carta_porte, serie, estado, data, observacoes, operador) VALUES (@p0, @p1, @p2, date_trunc('second', @p3::timestamp), @p4, @p5) RETURNING id",
                                    umCP_Estado.Carta_Porte, umCP_Estado.Serie, umCP_Estado.Estado, If(umCP_Estado.Data = Date.MinValue, Now, umCP_Estado.Data), umCP_Estado.Observacoes, umCP_Estado.Operador))
    End Sub

    Public Sub Eliminar(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Estado As String, ByVal Data As Date, ByVal Operador As String)
        EmTransacao(Sub()
                        ' The throw aborts the transaction before the log insert, so no log entry
                        ' is written for a state that was not there.
                        If Executar("DELETE FROM cp_estados WHERE " & Chave, Carta_Porte, Serie, Estado, Data) = 0 Then Throw New Exception("O estado não foi encontrado.")
                        ' The log row takes the cartas_porte id, not the carta number; if no carta
                        ' matches, the SELECT yields no rows and no log is written.
                        Executar("INSERT INTO cartas_porte_logs (carta_porte, operador, descricao) SELECT id, @p2, 'Estado eliminado: ' || @p3 FROM cartas_porte WHERE carta_porte = @p0 AND serie = @p1",
                                 Carta_Porte, Serie, Operador, Estado)
                    End Sub)
    End Sub

    Public Sub Alterar(ByVal umCP_Estado As clsCP_Estados)
        ' Only observacoes and operador change; the four key values select the row, so they go
        ' first as @p0 to @p3.
        If Executar("UPDATE cp_estados SET observacoes = @p4, operador = @p5 WHERE " & Chave, umCP_Estado.Carta_Porte, umCP_Estado.Serie, umCP_Estado.Estado, umCP_Estado.Data,
                    umCP_Estado.Observacoes, umCP_Estado.Operador) = 0 Then Throw New Exception("O estado não foi encontrado.")
    End Sub

    Public Function Ficha(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Estado As String, ByVal Data As Date) As clsCP_Estados
        Return LerFicha(Of clsCP_Estados)("SELECT * FROM cp_estados WHERE " & Chave, Carta_Porte, Serie, Estado, Data)
    End Function

    Public Function Lista(ByVal Carta_Porte As Integer, ByVal Serie As String) As List(Of clsCP_Estados)
        ' id breaks ties between states with equal timestamps.
        Return LerLista(Of clsCP_Estados)("SELECT * FROM cp_estados WHERE carta_porte = @p0 AND serie = @p1 ORDER BY data, id", Carta_Porte, Serie)
    End Function

    Public Function Tracking(ByVal Carta_Porte As Integer, ByVal Serie As String, ByVal Validacao As String) As List(Of clsCP_Estados)
        Return LerLista(Of clsCP_Estados)(Seguimento & "e.carta_porte = @p0 AND e.serie = @p1 AND c.codigopostaldestinatario = @p2 ORDER BY e.data, e.id", Carta_Porte, Serie, Validacao)
    End Function

    Public Function Tracking(ByVal Carta_Porte As String, ByVal Cliente As String) As List(Of clsCP_Estados)
        ' A carta matches by its internal number or its external carrier number, restricted to the
        ' given client.
        Return LerLista(Of clsCP_Estados)(Seguimento & "(c.cartaporte = @p0 OR c.num_carta_porte_ext = @p0) AND c.cliente = @p1 ORDER BY e.data, e.id", Carta_Porte, Cliente)
    End Function

    Public Function ListaPorNotificar(ByVal Cliente As String) As List(Of NotificacaoEstado)
        Return LerLista(Of NotificacaoEstado)("SELECT e.id, c.cartaporte, e.estado, e.data, c.emaildestinatario FROM cp_estados e JOIN cartas_porte c ON c.carta_porte = e.carta_porte AND c.serie = e.serie " &
                                              "WHERE c.cliente = @p0 AND NOT e.notificado ORDER BY e.data, e.id", Cliente)
    End Function

    Public Sub RegistarNotificacao(ByVal Estados As List(Of Long))
        ' The ids go as one array parameter for ANY, so all of them are flagged in a single
        ' statement.
        Executar("UPDATE cp_estados SET notificado = true WHERE id = ANY(@p0)", Estados.ToArray())
    End Sub

    Public Function Ver_Estados_ID(ByVal ID As String) As DataTable
        ' The carta is matched on the text of its id, so ID must be in PostgreSQL's uuid text
        ' form.
        Return Tabela("SELECT e.estado, e.data, e.observacoes, e.operador FROM cp_estados e JOIN cartas_porte c ON c.carta_porte = e.carta_porte AND c.serie = e.serie WHERE c.id::text = @p0 ORDER BY e.data, e.id", ID)
    End Function
End Class
