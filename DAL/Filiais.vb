''' <summary>
''' Saves and reads filiais, each with two addresses, Morada and Centro, kept in the moradas table
''' and referenced by moradaid and centroid. Inserir and Alterar first save both addresses through
''' dalMoradas and store what its Gravar returns as the references, all in one EmTransacao call.
''' Eliminar removes the filial and both referenced addresses in one statement, and reads fetch each
''' referenced address with a query of its own.
''' </summary>
Public Class Filiais
    Inherits dalBase

    Public Shared Function GetInstance() As Filiais
        Return New Filiais()
    End Function

    Public Sub Inserir(ByVal umaFilial As Filial)
        EmTransacao(Sub()
                        Dim moradas = dalMoradas.GetInstance()
                        ' Arguments are evaluated left to right, so Morada is saved before Centro,
                        ' and both before the INSERT runs.
                        Executar("INSERT INTO filiais (filial, nome, moradaid, centroid) VALUES (@p0, @p1, @p2, @p3)",
                                 umaFilial.Filial, umaFilial.Nome, moradas.Gravar(umaFilial.Morada), moradas.Gravar(umaFilial.Centro))
                    End Sub)
    End Sub

    Public Sub Alterar(ByVal umaFilial As Filial)
        EmTransacao(Sub()
                        Dim moradas = dalMoradas.GetInstance()
                        ' The addresses are saved before the UPDATE runs, so they are written even
                        ' when no filial matches and the UPDATE changes nothing.
                        Executar("UPDATE filiais SET nome = @p1, moradaid = @p2, centroid = @p3 WHERE filial = @p0",
                                 umaFilial.Filial, umaFilial.Nome, moradas.Gravar(umaFilial.Morada), moradas.Gravar(umaFilial.Centro))
                    End Sub)
    End Sub

    Public Sub Eliminar(ByVal Filial As String)
        ' Data-modifying CTE: the RETURNING values of the first DELETE feed the second, so the
        ' filial's address rows go in the same statement. UNION merges both ids, and a NULL id
        ' matches no morada.
        Executar("WITH f AS (DELETE FROM filiais WHERE filial = @p0 RETURNING moradaid, centroid) " &
                 "DELETE FROM moradas WHERE morada IN (SELECT moradaid FROM f UNION SELECT centroid FROM f)", Filial)
    End Sub

    Public Function Ficha(ByVal Filial As String) As Filial
        ' Returns Nothing when no filial matches.
        Return Ler("SELECT * FROM filiais WHERE filial = @p0", Filial).FirstOrDefault()
    End Function

    Public Function Lista() As List(Of Filial)
        Return Ler("SELECT * FROM filiais ORDER BY filial")
    End Function

    ''' <summary>
    ''' Maps each row and fetches Morada and Centro separately, skipping a NULL reference so that
    ''' property stays unset. Example: 10 filiais with both ids set cost 20 extra address reads.
    ''' </summary>
    Private Function Ler(ByVal sql As String, ParamArray p() As Object) As List(Of Filial)
        Dim moradas = dalMoradas.GetInstance()
        Return Tabela(sql, p).Rows.Cast(Of DataRow).Select(Function(r)
                                                               Dim f = Mapear(Of Filial)(r)
                                                               If r("moradaid") IsNot DBNull.Value Then f.Morada = moradas.Ficha(r("moradaid"))
                                                               If r("centroid") IsNot DBNull.Value Then f.Centro = moradas.Ficha(r("centroid"))
                                                               Return f
                                                           End Function).ToList()
    End Function
End Class
