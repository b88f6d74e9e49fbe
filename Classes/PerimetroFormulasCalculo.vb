''' <summary>
''' Two formula choices with implicit values, SomaTodosLados as 0 and Parisiemans as 1.
''' </summary>
Public Enum PerimetroFormulasCalculo
    SomaTodosLados
    Parisiemans
End Enum
