''' <summary>
''' Forwards lists of barcode readings and barcode checks over a date range to the DAL.Picagens
''' singleton; Inserir returns the DAL's list of ErroPicagem.
''' </summary>
Public Class Picagens
    Inherits bllBase

    Shared adp_aux As DAL.Picagens

    Shared Function Inserir(ByVal Lista As List(Of Classes.Picagem)) As List(Of Classes.ErroPicagem)
        Return DAL.Picagens.GetInstance.Inserir(Lista)
    End Function

    Shared Function VerificarBarCodePicagem(ByVal Lista As List(Of String), ByVal DataInicio As Date, ByVal DataFim As Date) As List(Of String)
        Return DAL.Picagens.GetInstance.VerificarBarCodePicagem(Lista, DataInicio, DataFim)
    End Function

End Class
