Partial Public Class clsJQLista
    Public Property Pagina As Integer
    Public Property Total As Integer
    Public Property Registos As Integer
    ''' <summary>
    ''' Linhas is a DataTable, so the rows keep whatever columns the query returned.
    ''' </summary>
    Public Property Linhas As DataTable
End Class
