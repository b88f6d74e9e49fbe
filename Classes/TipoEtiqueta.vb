''' <summary>
''' Implicit values Carta_Porte 0, PDF 1 and URL 2.
''' </summary>
Public Enum TipoEtiqueta
    Carta_Porte
    PDF
    URL
End Enum
