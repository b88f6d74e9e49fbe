''' <summary>
''' Explicit values 1 and 2, so the default 0 of an unset field matches no member.
''' </summary>
Public Enum TiposIncidencia
    Entrega = 1
    Recolha = 2
End Enum
