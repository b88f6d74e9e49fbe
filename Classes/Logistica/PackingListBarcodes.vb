Namespace Logistica
Partial Public Class PackingListBarcodes
    Public Property PackingList As String
    ''' <summary>
    ''' List of barcode strings, Nothing until assigned.
    ''' </summary>
    Public Property Barcodes As List(Of String)
End Class
End Namespace
