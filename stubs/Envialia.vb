' Stand-in for the Envialia web service client (Integration.Fornecedores.Envialia.Client): books a
' note with the client's agency, numbering it from the note and a running count, and cancels
' numbers it issued.
Namespace Integration.Fornecedores.Envialia

    Public Class Client
        Private Shared contador As Integer
        Private Shared ReadOnly emitidos As New HashSet(Of String)

        Public Shared Function Inserir_Carta_Porte(ByVal cp As clsCartas_Porte, ByVal Operacao As Action) As DataTable
            If String.IsNullOrEmpty(cp.AgenciaEnvialia) OrElse String.IsNullOrEmpty(cp.CodigoClienteEnvialia) Then Throw New Exception("Envialia: agência ou cliente em falta.")
            Dim numero = String.Format("0{0}{1}{2:D4}", cp.AgenciaEnvialia, cp.Carta_Porte, Threading.Interlocked.Increment(contador))
            cp.Num_Carta_Porte_Ext = numero
            Operacao()
            SyncLock emitidos
                emitidos.Add(cp.AgenciaEnvialia & "|" & numero)
            End SyncLock
            Dim dt As New DataTable()
            dt.Columns.Add("ID", GetType(Short))
            dt.Columns.Add("CartaPorte", GetType(String))
            For Each p In cp.Pacotes
                dt.Rows.Add(p.Id_Pacote, numero & p.Id_Pacote.ToString("D3"))
            Next
            Return dt
        End Function

        Public Shared Sub Eliminar(ByVal numeroExt As String, ByVal agencia As String, ByVal codigoCliente As String)
            SyncLock emitidos
                If String.IsNullOrEmpty(codigoCliente) OrElse Not emitidos.Remove(agencia & "|" & numeroExt) Then Throw New Exception("Envialia: envio " & numeroExt & " não encontrado.")
            End SyncLock
        End Sub
    End Class

End Namespace
