''' <summary>
''' Reads DataBaseFicha records from the DAL.DataBaseFichas instance, either one record keyed by
''' branch code (Ficha) or the full list (Lista).
''' </summary>
Public Class DataBaseFichas

#Region " Declaração "

    Private Shared adp_aux As DAL.DataBaseFichas

#End Region

#Region " Construtor "

    Public Sub New()
    End Sub
#End Region

    ''' <summary>
    ''' The branch code is forwarded as given, so the data layer decides what an unknown code
    ''' returns.
    ''' </summary>
    Public Overloads Shared Function Ficha(Filial As String) As Classes.DataBaseFicha
        adp_aux = DAL.DataBaseFichas.GetInstance()
        Return adp_aux.Ficha(Filial)
    End Function

    Public Overloads Shared Function Lista() As Generic.List(Of Classes.DataBaseFicha)
        adp_aux = DAL.DataBaseFichas.GetInstance()
        Return adp_aux.Lista()
    End Function

End Class
