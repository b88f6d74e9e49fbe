Namespace Logistica
''' <summary>
''' Values 1 to 3 are explicit, so 0 is no member, yet it is what an unset non-nullable field of
''' this type holds.
''' </summary>
Public Enum enumPedidoExpedicaoEstado
    Pendente = 1
    EmPreparacao = 2
    Finalizado = 3
End Enum
End Namespace
