''' <summary>
''' Implicit values Registada 0, Recolhida 1 and Anulada 2; 0 is what an unset Recolha.Estado holds.
''' </summary>
Public Enum RecolhaEstados
    Registada
    Recolhida
    Anulada
End Enum
