''' <summary>
''' A generated document: its file name and the PDF bytes.
''' </summary>
Public Class EtiquetaPDFReturn
    Public Property Nome As String
    Public Property PDF As Byte()
End Class
