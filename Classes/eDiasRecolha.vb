''' <summary>
''' Weekdays numbered Domingo = 0 to Sabado = 6, the same integers as System.DayOfWeek, so one
''' converts to the other with a plain integer cast.
''' </summary>
Public Enum eDiasRecolha
    Domingo = 0
    Segunda = 1
    Terca = 2
    Quarta = 3
    Quinta = 4
    Sexta = 5
    Sabado = 6
End Enum
