''' <summary>
''' Two label formats with implicit values, A4 as 0 and Termica as 1, so an unset field of this type
''' reads as A4.
''' </summary>
Public Enum FormatoEtiqueta
    A4
    Termica
End Enum
