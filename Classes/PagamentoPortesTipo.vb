''' <summary>
''' Explicit values 0 to 3; Conta is 0, so an unset field of this type reads as Conta.
''' </summary>
Public Enum PagamentoPortesTipo
    Conta = 0
    Cliente = 1
    Outro = 2
    Transportado = 3
End Enum
