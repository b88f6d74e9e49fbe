' Stand-in for the CTT Expresso web service helper (Integration.Fornecedores.CTTExpresso.CTTExpressoHelper):
' books a note under the client's contract, numbering it from the note and a running count.
Namespace Integration.Fornecedores.CTTExpresso

    Public Class CTTExpressoHelper
        Private Shared contador As Integer

        Public Shared Function Inserir(ByVal cp As clsCartas_Porte, ByVal Operacao As Action) As DataTable
            If Not cp.CTTExpressoAuthenticationID.HasValue OrElse String.IsNullOrEmpty(cp.CTTExpressoClientId) OrElse String.IsNullOrEmpty(cp.CTTExpressoContractId) Then Throw New Exception("CTT Expresso: contrato em falta.")
            Dim numero = String.Format("EC{0}{1:D4}PT", cp.Carta_Porte, Threading.Interlocked.Increment(contador))
            cp.Num_Carta_Porte_Ext = numero
            Operacao()
            Dim dt As New DataTable()
            dt.Columns.Add("ID", GetType(Short))
            dt.Columns.Add("CartaPorte", GetType(String))
            For Each p In cp.Pacotes
                dt.Rows.Add(p.Id_Pacote, numero & p.Id_Pacote.ToString("D3"))
            Next
            Return dt
        End Function
    End Class

End Namespace
