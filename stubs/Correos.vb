' Stand-in for the Correos (Spanish post) web service helper (Integration.Fornecedores.Correos.CorreosHelper):
' books a note and gives each parcel a barcode made from the note and a running count.
Namespace Integration.Fornecedores.Correos

    Public Class CorreosHelper
        Private Shared contador As Integer

        Public Shared Function Inserir(ByVal cp As clsCartas_Porte, ByVal Operacao As Action) As IDisposable
            If String.IsNullOrEmpty(cp.CodigoPostalDestinatario) OrElse cp.Pacotes Is Nothing OrElse cp.Pacotes.Count = 0 Then Throw New Exception("Correos: destino ou volumes em falta.")
            Operacao()
            Dim n = Threading.Interlocked.Increment(contador)
            For Each p In cp.Pacotes
                p.BarCode = String.Format("PQ{0}{1}{2:D4}{3:D2}", cp.Serie, cp.Carta_Porte, n, p.Id_Pacote)
            Next
            Return New IO.MemoryStream()
        End Function
    End Class

End Namespace
