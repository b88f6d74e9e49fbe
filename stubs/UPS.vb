' Stand-in for the UPS shipping web service (Integration.Fornecedores.UPS.Service): books a note,
' numbering it and its parcels from the note and a running count, and cancels numbers it issued.
Namespace Integration.Fornecedores.UPS

    Public Class Service
        Private Shared contador As Integer
        Private Shared ReadOnly emitidos As New HashSet(Of String)

        Public Shared Function Insert(ByVal cp As clsCartas_Porte, ByVal conta As String, ByVal user As String, ByVal pass As String, ByVal servicoExt As String, ByVal Operacao As Action,
                                      ByVal contaPrepaid As clsContaTerceiros, ByVal Etiqueta As TipoEtiqueta, ByVal contaDuties As clsContaTerceiros) As DataTable
            If String.IsNullOrEmpty(conta) OrElse String.IsNullOrEmpty(user) OrElse String.IsNullOrEmpty(pass) Then Throw New Exception("UPS: conta ou credenciais em falta.")
            If contaPrepaid Is Nothing OrElse String.IsNullOrEmpty(contaPrepaid.Conta) Then Throw New Exception("UPS: conta de faturação em falta.")
            If cp.Pacotes Is Nothing OrElse cp.Pacotes.Count = 0 Then Throw New Exception("UPS: sem volumes.")
            Dim numero = String.Format("1Z{0}{1}{2:D4}", conta, cp.Carta_Porte, Threading.Interlocked.Increment(contador))
            cp.Num_Carta_Porte_Ext = numero
            Operacao()
            SyncLock emitidos
                emitidos.Add(numero)
            End SyncLock
            Dim dt As New DataTable()
            dt.Columns.Add("ID", GetType(Short))
            dt.Columns.Add("Imagem", GetType(String))
            dt.Columns.Add("CartaPorte", GetType(String))
            dt.Columns.Add("TipoEtiqueta", GetType(Integer))
            For Each p In cp.Pacotes
                Dim volume = numero & p.Id_Pacote.ToString("D2")
                dt.Rows.Add(p.Id_Pacote, "UPS " & servicoExt & " " & volume, volume, CInt(Etiqueta))
            Next
            Return dt
        End Function

        Public Shared Sub Eliminar(ByVal numeroExt As String, ByVal user As String, ByVal pass As String)
            SyncLock emitidos
                If String.IsNullOrEmpty(user) OrElse Not emitidos.Remove(numeroExt) Then Throw New Exception("UPS: envio " & numeroExt & " não encontrado.")
            End SyncLock
        End Sub
    End Class

End Namespace
