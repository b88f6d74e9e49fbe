''' <summary>
''' Returns the Opcao list directly from the DAL.Opcoes instance, unchanged.
''' </summary>
Public Class Opcoes
    Inherits bllBase

#Region "CRUD"

    Overloads Shared Function Lista() As Generic.List(Of Classes.Opcao)
        Return DAL.Opcoes.GetInstance.Lista
    End Function

#End Region

End Class
