Namespace Logistica
''' <summary>
''' Explicit values 1 and 2; no member is 0, which is the default of an unset
''' LogisticaModeloFicheiro.Tipo.
''' </summary>
Public Enum TiposModelosLogistica
    EntradaCaixas = 1
    ValidacaoPackingList = 2
End Enum
End Namespace
