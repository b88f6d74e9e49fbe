''' <summary>
''' Explicit values 1 and 2; no member is 0, the default of an unset Rota.Tipo.
''' </summary>
Public Enum RotaTipos
    Recolha = 1
    Entrega = 2
End Enum
