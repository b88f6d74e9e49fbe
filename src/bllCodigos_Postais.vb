' Wraps DAL.dalCodigos_Postais and keeps four in-memory lists of internal postal codes, each read
' through its own time-checked method. All four lists share one timestamp. A time-checked reader
' reloads its list when the list is Nothing or more than an hour has passed since any of them was
' last refreshed. Each uncached reader always queries the data layer and overwrites the matching
' field, but leaves the timestamp alone. The other CRUD and lookup calls go straight to the data
' layer.
Imports Classes

Public Class bllCodigos_Postais : Inherits bllBase
    ''' <summary>
    ''' A value of Nothing forces the next ListaInternosCach call to query the data layer.
    ''' </summary>
    Private Shared CodigosPostaisInternos As List(Of CodigoPostalInterno) = Nothing
    ''' <summary>
    ''' One timestamp serves all four cached readers, so refreshing any of them restarts the hour
    ''' for the others. For example, a main list loaded at 9:30 and a route list refreshed at 10:00
    ''' are both next reloaded after 11:00.
    ''' </summary>
    Private Shared CodigosPostaisInternosUltimaAtualizacao As Date
    Private Shared CodigosPostaisInternosRotaES As List(Of CodigoPostalInterno) = Nothing
    Private Shared CodigosPostaisInternosSemRotaES As List(Of CodigoPostalInterno) = Nothing
    Private Shared CodigosPostaisInternosGeralSede As List(Of CodigoPostalInterno) = Nothing

    ''' <summary>
    ''' Holds the last result of ListaInternosTodos. No time-checked reader uses it.
    ''' </summary>
    Private Shared CodigosPostaisInternosTodos As List(Of CodigoPostalInterno) = Nothing

    Private Shared adp_aux As DAL.dalCodigos_Postais

    Shared Sub Inserir(ByVal umCodigo_Postal As clsCodigos_Postais)
        adp_aux = DAL.dalCodigos_Postais.GetInstance()
        adp_aux.Inserir(umCodigo_Postal)
    End Sub

    Shared Sub Eliminar(ByVal Pais As String, ByVal Codigo_Postal As String, ByVal Localidade As String)
        adp_aux = DAL.dalCodigos_Postais.GetInstance()
        adp_aux.Eliminar(Pais, Codigo_Postal, Localidade)
    End Sub

    Shared Sub Alterar(ByVal umCodigo_Postal As clsCodigos_Postais)
        adp_aux = DAL.dalCodigos_Postais.GetInstance()
        adp_aux.Alterar(umCodigo_Postal)
    End Sub

    Shared Function Lista() As List(Of clsCodigos_Postais)
        adp_aux = DAL.dalCodigos_Postais.GetInstance()
        Return adp_aux.Lista()
    End Function

    Shared Function Ver_Codigos_Postais(ByVal Pais As String, ByVal Codigo_Postal As String) As DataTable
        adp_aux = DAL.dalCodigos_Postais.GetInstance()
        Return adp_aux.Ver_Codigos_Postais(Pais, Codigo_Postal)
    End Function

    Shared Function Ficha(ByVal Pais As String, ByVal Codigo_Postal As String, ByVal Localidade As String) As clsCodigos_Postais
        adp_aux = DAL.dalCodigos_Postais.GetInstance()
        Return adp_aux.Ficha(Pais, Codigo_Postal, Localidade)
    End Function
    ''' <summary>
    ''' Clearing the main and without-route caches makes their next cached reads reload. The route
    ''' and head-office caches stay as they are until their hour expires.
    ''' </summary>
    Shared Sub GravarInternos(ByVal CodigosPostais As List(Of CodigoPostalInterno))
        DAL.dalCodigos_Postais.GetInstance().GravarInternos(CodigosPostais)
        ' The caches are cleared only after the write returns. If GravarInternos throws, the old
        ' lists stay in place.
        CodigosPostaisInternos = Nothing
        CodigosPostaisInternosSemRotaES = Nothing
    End Sub
    ''' <summary>
    ''' Replaces the cached list without resetting the timestamp. With a timestamp of 9:00 and this
    ''' call at 9:50, ListaInternosCach at 10:30 still reloads.
    ''' </summary>
    Shared Function ListaInternos() As List(Of CodigoPostalInterno)
        CodigosPostaisInternos = DAL.dalCodigos_Postais.GetInstance().ListaInternos()
        Return CodigosPostaisInternos
    End Function

    Shared Function ListaInternosTodos() As List(Of CodigoPostalInterno)
        CodigosPostaisInternosTodos = DAL.dalCodigos_Postais.GetInstance().ListaInternosTodos()
        Return CodigosPostaisInternosTodos
    End Function


    Shared Function ListaInternosCach() As List(Of CodigoPostalInterno)
        ' Compare must be strictly greater than zero. With a timestamp of 10:00, a call at exactly
        ' 11:00:00 returns the cached list and one at 11:00:01 reloads. If the data layer returns
        ' Nothing, every call queries it again.
        If CodigosPostaisInternos Is Nothing OrElse DateTime.Compare(Now, CodigosPostaisInternosUltimaAtualizacao.AddHours(1)) > 0 Then
            CodigosPostaisInternos = DAL.dalCodigos_Postais.GetInstance().ListaInternos()
            CodigosPostaisInternosUltimaAtualizacao = Now
        End If
        Return CodigosPostaisInternos
    End Function

    ''' <summary>
    ''' Fills its own field, so ListaInternosCach keeps returning the full list.
    ''' </summary>
    Shared Function ListaInternosSemRotaESCach() As List(Of CodigoPostalInterno)
        If CodigosPostaisInternosSemRotaES Is Nothing OrElse DateTime.Compare(Now, CodigosPostaisInternosUltimaAtualizacao.AddHours(1)) > 0 Then
            CodigosPostaisInternosSemRotaES = DAL.dalCodigos_Postais.GetInstance().ListaInternosSemRotaES()
            CodigosPostaisInternosUltimaAtualizacao = Now
        End If
        Return CodigosPostaisInternosSemRotaES
    End Function

    ''' <summary>
    ''' Also refreshes the field that ListaInternosSemRotaESCach returns, without touching the
    ''' timestamp.
    ''' </summary>
    Shared Function ListaInternosSemRotaES() As List(Of CodigoPostalInterno)
        CodigosPostaisInternosSemRotaES = DAL.dalCodigos_Postais.GetInstance().ListaInternosSemRotaES()
        Return CodigosPostaisInternosSemRotaES
    End Function

    ''' <summary>
    ''' Uses the same hour rule as ListaInternosCach. Reloading here moves the shared timestamp for
    ''' all four lists.
    ''' </summary>
    Shared Function ListaInternosCachRotaES() As List(Of CodigoPostalInterno)
        If CodigosPostaisInternosRotaES Is Nothing OrElse DateTime.Compare(Now, CodigosPostaisInternosUltimaAtualizacao.AddHours(1)) > 0 Then
            CodigosPostaisInternosRotaES = DAL.dalCodigos_Postais.GetInstance().ListaInternosRotaES()
            CodigosPostaisInternosUltimaAtualizacao = Now
        End If
        Return CodigosPostaisInternosRotaES
    End Function

    Shared Function ListaInternosCachGeralSede() As List(Of CodigoPostalInterno)
        If CodigosPostaisInternosGeralSede Is Nothing OrElse DateTime.Compare(Now, CodigosPostaisInternosUltimaAtualizacao.AddHours(1)) > 0 Then
            CodigosPostaisInternosGeralSede = DAL.dalCodigos_Postais.GetInstance().ListaInternosGeralSede()
            CodigosPostaisInternosUltimaAtualizacao = Now
        End If
        Return CodigosPostaisInternosGeralSede
    End Function

    ''' <summary>
    ''' Overwrites the head-office cache. Because the timestamp is unchanged, the cached reader may
    ''' still reload within the hour.
    ''' </summary>
    Shared Function ListaInternosGeralSede() As List(Of CodigoPostalInterno)
        CodigosPostaisInternosGeralSede = DAL.dalCodigos_Postais.GetInstance().ListaInternosGeralSede()
        Return CodigosPostaisInternosGeralSede
    End Function

    ''' <summary>
    ''' Not cached; each call queries by Pais and CodigoPostal.
    ''' </summary>
    Shared Function ListaLocalidade(Pais As String, CodigoPostal As String) As List(Of Localidade)
        Return DAL.dalCodigos_Postais.GetInstance().ListaLocalidade(Pais, CodigoPostal)
    End Function

End Class
