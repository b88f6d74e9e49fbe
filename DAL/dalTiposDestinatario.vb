''' <summary>
''' Tipos_destinatario rows keyed on TipoDestinatario, read and written entirely through the shared
''' keyed base class.
''' </summary>
Public Class dalTiposDestinatario
    Inherits dalTabelaChave(Of clsTiposDestinatario)

    Public Sub New()
        MyBase.New("tipos_destinatario", "TipoDestinatario")
    End Sub

    Public Shared Function GetInstance() As dalTiposDestinatario
        Return New dalTiposDestinatario()
    End Function
End Class
