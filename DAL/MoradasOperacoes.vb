''' <summary>
''' The addresses that pickups and waybill requests carry, kept in moradas_operacoes.
''' </summary>
Friend Class MoradasOperacoes
    Inherits dalBase

    ''' <summary>
    ''' Nothing in gives Nothing out without writing; otherwise every call inserts a new row and
    ''' writes its generated key back onto the address.
    ''' </summary>
    Public Shared Function Gravar(ByVal umaMorada As clsMorada) As Guid?
        If umaMorada Is Nothing Then Return Nothing
        umaMorada.Morada = CType(InserirEntidade("moradas_operacoes", umaMorada)("morada"), Guid)
        Return umaMorada.Morada
    End Function

    Public Shared Function Ler(ByVal Morada As Object) As clsMorada
        ' Takes the raw column value, so callers can pass a DBNull straight from a DataRow.
        If Morada Is Nothing OrElse Morada Is DBNull.Value Then Return Nothing
        Return LerFicha(Of clsMorada)("SELECT * FROM moradas_operacoes WHERE morada = @p0", Morada)
    End Function

    Public Shared Sub Eliminar(ParamArray Moradas() As Object)
        ' Only Guid values are kept, so Nothing or DBNull entries are ignored.
        Executar("DELETE FROM moradas_operacoes WHERE morada = ANY(@p0)", Moradas.OfType(Of Guid).ToArray())
    End Sub

End Class
