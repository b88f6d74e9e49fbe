' Stand-in for the Correos (Spanish post) web service helper (Integration.Fornecedores.Correos.CorreosHelper):
' books a note, numbering it and each parcel's barcode from the note and a running count.
Namespace Integration.Fornecedores.Correos

    Public Class CorreosHelper
        Private Shared contador As Integer

        Public Shared Function Inserir(ByVal cp As clsCartas_Porte, ByVal Operacao As Action) As IDisposable
            If String.IsNullOrEmpty(cp.CodigoPostalDestinatario) OrElse cp.Pacotes Is Nothing OrElse cp.Pacotes.Count = 0 Then Throw New Exception("Correos: destino ou volumes em falta.")
            cp.Num_Carta_Porte_Ext = String.Format("PQ{0}{1}{2:D4}", cp.Serie, cp.Carta_Porte, Threading.Interlocked.Increment(contador))
            Operacao()
            For Each p In cp.Pacotes
                p.BarCode = cp.Num_Carta_Porte_Ext & p.Id_Pacote.ToString("D2")
            Next
            Return New IO.MemoryStream()
        End Function
    End Class

End Namespace
