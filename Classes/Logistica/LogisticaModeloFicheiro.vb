Namespace Logistica
Partial Public Class LogisticaModeloFicheiro
    Public Property Modelo As String
    ''' <summary>
    ''' Non-nullable enum whose members start at 1, so an unset Tipo reads 0 and matches no member.
    ''' </summary>
    Public Property Tipo As TiposModelosLogistica
    Public Property Descricao As String
End Class
End Namespace
