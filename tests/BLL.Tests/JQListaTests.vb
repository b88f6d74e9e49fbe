''' <summary>
''' Drives bllJQLista.Lista, a paged, sorted and filtered reader of a named table, over the ten
''' seeded Feriados rows. The tests check page clamping, jqGrid comparison operators, and the
''' rejection of table, column or operator names that are not allowed.
''' </summary>
Public Class JQListaTests

    Private Shared Function Pagina(p As Short, t As Short, Optional campo As String = Nothing, Optional texto As String = Nothing, Optional cond As String = Nothing, Optional asc As Boolean = True) As Classes.clsJQLista
        Return bllJQLista.Lista("Feriados", "data", p, t, "DATA", asc, campo, texto, cond)
    End Function

    Private Shared Function Datas(l As Classes.clsJQLista) As String()
        Return l.Linhas.Rows.Cast(Of DataRow).Select(Function(r) CDate(r("data")).ToString("MM-dd")).ToArray()
    End Function

    <Fact>
    Public Sub Lista_PaginaOrdenada_ComLimitesDePagina()
        Dim l = Pagina(2, 3)
        ' Ten rows at 3 per page make 4 pages (3 + 3 + 3 + 1), so page 2 holds the 4th to 6th
        ' dates.
        Assert.Equal({2, 4, 10}, {l.Pagina, l.Total, l.Registos})
        Assert.Equal({"06-10", "08-15", "10-05"}, Datas(l))
        ' A page past the end is clamped to page 4, which holds only the tenth row.
        l = Pagina(9, 3)
        Assert.Equal({"12-25"}, Datas(l))
        Assert.Equal(4, l.Pagina)
        ' Page 0 is treated as the first page, here in descending order.
        Assert.Equal({"12-25", "12-08", "12-01"}, Datas(Pagina(0, 3, asc:=False)))
        l = Pagina(1, 5, "descricao", "nada", "eq")
        ' When nothing matches, the result is page 1 of 0 pages.
        Assert.Equal({1, 0, 0}, {l.Pagina, l.Total, l.Registos})
        Assert.Throws(Of ArgumentException)(Function() Pagina(1, 0))
    End Sub

    <Fact>
    Public Sub Lista_CondicoesJQGrid_ENomesDoCatalogo()
        Dim conta = Function(campo As String, a As String) Pagina(1, 50, campo, a.Split("|"c)(0), a.Split("|"c)(1)).Registos
        Assert.Equal({1, 9, 1, 2, 1, 2}, {"04-25|eq", "04-25|ne", "04-25|lt", "04-25|le", "12-08|gt", "12-08|ge"}.Select(Function(a) conta("data", "2025-" & a)).ToArray())
        ' The operators are begins, not begins, contains, not contains, ends and not ends.
        ' Matching ignores case (NATAL and natal), and "%" is matched literally, so it finds 0
        ' rows.
        Assert.Equal({4, 6, 4, 6, 1, 9, 0}, {"dia d|bw", "dia d|bn", "dia d|cn", "dia d|nc", "NATAL|ew", "natal|en", "%|cn"}.Select(Function(a) conta("Descricao", a)).ToArray())
        ' An unknown table, a sort column "1", a field carrying SQL and an unknown operator each
        ' raise ArgumentException.
        For Each mau In {Sub() bllJQLista.Lista("feriados; DROP TABLE x", "data", 1, 5, "data", True, Nothing, Nothing, Nothing),
                         Sub() bllJQLista.Lista("feriados", "data", 1, 5, "1", True, Nothing, Nothing, Nothing),
                         Sub() Pagina(1, 5, "descricao = descricao --", "x", "eq"), Sub() Pagina(1, 5, "descricao", "x", "xx")}
            Assert.Throws(Of ArgumentException)(mau)
        Next
    End Sub

End Class
