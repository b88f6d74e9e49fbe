''' <summary>
''' Reads and writes the fleet tables (vehicles, refuelling, vehicle use and maintenance types)
''' through the dalBase helpers, one SQL statement per method. Inserts go through InserirEntidade,
''' whose RETURNING row supplies the generated keys that are copied back onto the caller's entities.
''' The batch methods wrap their loops in EmTransacao, so a failure on any item undoes the whole
''' batch. The four period queries share the Periodo suffix, so their arguments must come as key,
''' start date, end date.
''' </summary>
Public Class Viaturas
    Inherits dalBase

    Public Shared Function GetInstance() As Viaturas
        Return New Viaturas()
    End Function

    Private Const Periodo As String = " AND data >= @p1::date AND data < @p2::date + 1 ORDER BY data"

    Public Sub Gravar(ByVal umaEntidade As Viatura)
        ' This is an upsert keyed on matricula: an update that changes zero rows means no such
        ' vehicle exists, so the entity is inserted instead.
        If AlterarEntidade("viaturas", umaEntidade, "matricula") = 0 Then InserirEntidade("viaturas", umaEntidade)
    End Sub

    Public Sub Eliminar(ByVal Matricula As String)
        Executar("DELETE FROM viaturas WHERE matricula = @p0", Matricula)
    End Sub

    Public Function Ficha(ByVal Matricula As String) As Viatura
        Return LerFicha(Of Viatura)("SELECT * FROM viaturas WHERE matricula = @p0", Matricula)
    End Function

    Public Function Lista(ByVal SoOperacionais As Boolean) As List(Of Viatura)
        ' When SoOperacionais is False, NOT @p0 is true and every vehicle is returned; when it is
        ' True, only operacional rows remain.
        Return LerLista(Of Viatura)("SELECT * FROM viaturas WHERE operacional OR NOT @p0 ORDER BY matricula", SoOperacionais)
    End Function

    Public Function Lista(ByVal Filial As String) As List(Of Viatura)
        Return LerLista(Of Viatura)("SELECT * FROM viaturas WHERE filial = @p0 ORDER BY matricula", Filial)
    End Function

    Public Sub RegistarAbastecimento(ByVal registo As Abastecimento)
        ' The database-generated abastecimento value from the returned row is written back onto
        ' the entity.
        registo.Abastecimento = CLng(InserirEntidade("abastecimentos", registo)("abastecimento"))
    End Sub

    Public Sub RegistarAbastecimentos(ByVal lista As List(Of Abastecimento))
        EmTransacao(Sub() lista.ForEach(AddressOf RegistarAbastecimento))
    End Sub

    Public Function ListaPostosAbastecimento() As List(Of PostoAbastecimento)
        Return LerLista(Of PostoAbastecimento)("SELECT * FROM postos_abastecimento ORDER BY nome")
    End Function

    Public Sub RegistarUsoViaturas(ByVal lista As List(Of RegistoUsoViatura))
        ' Each usage record gets its generated registo; one failing insert rolls back every record
        ' in the list.
        EmTransacao(Sub() lista.ForEach(Sub(r) r.Registo = CLng(InserirEntidade("uso_viaturas", r)("registo"))))
    End Sub

    Public Function ListaAbastecimentosViatura(ByVal Viatura As String, ByVal DataIncial As Date, ByVal DataFinal As Date) As List(Of Abastecimento)
        Return LerLista(Of Abastecimento)("SELECT * FROM abastecimentos WHERE viatura = @p0" & Periodo, Viatura, DataIncial, DataFinal)
    End Function

    Public Function ListaAbastecimentosViaturasEstafeta(ByVal Estafeta As String, ByVal DataIncial As Date, ByVal DataFinal As Date) As List(Of Abastecimento)
        Return LerLista(Of Abastecimento)("SELECT * FROM abastecimentos WHERE operador = @p0" & Periodo, Estafeta, DataIncial, DataFinal)
    End Function

    Public Function ListaRegistarUsoViatura(ByVal Viatura As String, ByVal DataIncial As Date, ByVal DataFinal As Date) As List(Of RegistoUsoViatura)
        Return LerLista(Of RegistoUsoViatura)("SELECT * FROM uso_viaturas WHERE viatura = @p0" & Periodo, Viatura, DataIncial, DataFinal)
    End Function

    Public Function ListaUsoViaturasEstafeta(ByVal Estafeta As String, ByVal DataIncial As Date, ByVal DataFinal As Date) As List(Of RegistoUsoViatura)
        Return LerLista(Of RegistoUsoViatura)("SELECT * FROM uso_viaturas WHERE operador = @p0" & Periodo, Estafeta, DataIncial, DataFinal)
    End Function

    Public Function getTiposManutencao() As List(Of String)
        Return Coluna(Of String)("SELECT tipo FROM viaturas_tipos_manutencao ORDER BY tipo")
    End Function

End Class
