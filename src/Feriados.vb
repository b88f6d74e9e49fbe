''' <summary>
''' Returns the Feriado list straight from the DAL.Feriados instance, with no caching or filtering
''' here.
''' </summary>
Public Class Feriados
    Inherits bllBase

#Region "CRUD"

    Overloads Shared Function Lista() As Generic.List(Of Classes.Feriado)
        Return DAL.Feriados.GetInstance.Lista
    End Function

#End Region

End Class
