''' <summary>
''' The plain keyed CRUD of one table for the reference data classes: the key columns are the entity's
''' key properties, and Ficha/Eliminar take their values in the same order.
''' </summary>
Public MustInherit Class dalTabelaChave(Of T As New)
    Inherits dalBase

    Private ReadOnly nomeTabela As String
    Private ReadOnly chaves() As String

    Protected Sub New(ByVal nomeTabela As String, ParamArray chaves() As String)
        Me.nomeTabela = nomeTabela
        Me.chaves = chaves
    End Sub

    Private Function Onde() As String
        Return String.Join(" AND ", chaves.Select(Function(c, i) c & " = @p" & i))
    End Function

    ''' <summary>Keys left as Nothing take the value the database gave them.</summary>
    Public Sub Inserir(ByVal um As T)
        Dim linha = InserirEntidade(nomeTabela, um)
        For Each c In chaves
            Dim prop = GetType(T).GetProperty(c)
            If prop.GetValue(um) Is Nothing Then prop.SetValue(um, Converter(linha(c), prop.PropertyType))
        Next
    End Sub

    Public Sub Alterar(ByVal um As T)
        AlterarEntidade(nomeTabela, um, chaves)
    End Sub

    Public Sub Eliminar(ParamArray chave() As Object)
        Executar("DELETE FROM " & nomeTabela & " WHERE " & Onde(), chave)
    End Sub

    Public Function Lista() As List(Of T)
        Return LerLista(Of T)("SELECT * FROM " & nomeTabela & " ORDER BY " & String.Join(", ", chaves))
    End Function

    Public Function Ficha(ParamArray chave() As Object) As T
        Return LerFicha(Of T)("SELECT * FROM " & nomeTabela & " WHERE " & Onde(), chave)
    End Function

End Class
