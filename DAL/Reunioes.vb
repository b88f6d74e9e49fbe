''' <summary>
''' Stores meetings and reads the meeting type and method lists and per-salesperson calendars.
''' Gravar tries an update when the meeting has an ID and inserts when it has none or when the
''' update touched no row.
''' </summary>
Public Class Reunioes
    Inherits dalBase

    Public Shared Function GetInstance() As Reunioes
        Return New Reunioes()
    End Function

    Public Sub Gravar(ByVal umRegisto As Reuniao)
        ' OrElse skips the update when ID is Nothing. An ID with no matching row also falls
        ' through to the insert, and the ID returned by the insert replaces the one on the object.
        If Not umRegisto.ID.HasValue OrElse AlterarEntidade("reunioes", umRegisto, "id") = 0 Then
            umRegisto.ID = CType(InserirEntidade("reunioes", umRegisto)("id"), Guid)
        End If
    End Sub

    Public Sub Eliminar(ByVal Reuniao As Guid)
        Executar("DELETE FROM reunioes WHERE id = @p0", Reuniao)
    End Sub

    Public Function Ficha(ByVal Reuniao As Guid) As Reuniao
        Return LerFicha(Of Reuniao)("SELECT * FROM reunioes WHERE id = @p0", Reuniao)
    End Function

    Public Function TiposReuniao() As List(Of String)
        Return Coluna(Of String)("SELECT valor FROM listas_entidades WHERE lista = 'TipoReuniao' ORDER BY valor")
    End Function

    Public Function MetodosReuniao() As List(Of String)
        Return Coluna(Of String)("SELECT valor FROM listas_entidades WHERE lista = 'MetodoReuniao' ORDER BY valor")
    End Function

    Public Function getComercialDiasReuniao(ByVal Comercial As Guid) As List(Of DiaReunioes)
        ' Groups by the date part of data. For example, meetings at 09:00 and 15:00 on the same
        ' day give one row with a count of 2.
        Return LerLista(Of DiaReunioes)("SELECT data::date AS dia, count(*) AS reunioes FROM reunioes WHERE comercial = @p0 GROUP BY 1 ORDER BY 1", Comercial)
    End Function

    Public Function getComercialDiaReunioes(ByVal Comercial As Guid, ByVal Dia As Date) As List(Of Reuniao)
        ' Both sides are cast to date, so every meeting on that calendar day matches regardless of
        ' its time.
        Return LerLista(Of Reuniao)("SELECT * FROM reunioes WHERE comercial = @p0 AND data::date = @p1::date ORDER BY data", Comercial, Dia)
    End Function
End Class
