''' <summary>
''' Holds a message's subject, text, Operador, reply address and recipient lists; ToList and CCList
''' stay Nothing until assigned.
''' </summary>
Public Class Email
    Public Property Assunto As String
    Public Property Texto As String
    Public Property Operador As String
    Public Property ReplyTo As String
    Public Property ToList As List(Of String)
    Public Property CCList As List(Of String)
End Class
