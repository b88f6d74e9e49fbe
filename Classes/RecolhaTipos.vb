''' <summary>
''' Implicit values Recolha 0 and Entrega 1, so an unset field of this type reads as Recolha.
''' </summary>
Public Enum RecolhaTipos
    Recolha
    Entrega
End Enum
