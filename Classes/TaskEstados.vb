''' <summary>
''' Implicit values 0 to 3: Pendente 0, EmExecucao 1, Executada 2, Erro 3.
''' </summary>
Public Enum TaskEstados
    Pendente
    EmExecucao
    Executada
    Erro
End Enum
