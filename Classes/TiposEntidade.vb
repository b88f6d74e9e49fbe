''' <summary>
''' Explicit values 1 to 3; Entidade.Tipo is nullable, so it need not fall back to 0.
''' </summary>
Public Enum TiposEntidade
    Registo = 1
    Potencial = 2
    Cliente = 3
End Enum
