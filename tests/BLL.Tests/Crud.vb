Imports System.Reflection

Friend Module Crud

    ''' <summary>The BLL class's Inserir, Ficha, Alterar, Lista and Eliminar in turn; reads hold what was given.</summary>
    Friend Sub Ciclo(Of T)(bll As Type, um As T, mudar As Action(Of T), ParamArray chave() As Object)
        Chamar(bll, "Inserir", um)
        Assert.True(Igual(um, Chamar(bll, "Ficha", chave)))
        mudar(um)
        Chamar(bll, "Alterar", um)
        Assert.True(Igual(um, Chamar(bll, "Ficha", chave)))
        ' Lista gets only the leading key values, one per parameter it declares. With the key
        ' (cliente, codigo) and a Lista(cliente), it gets just cliente; a parameterless Lista gets
        ' none.
        Dim lista = Chamar(bll, "Lista", chave.Take(bll.GetMethod("Lista").GetParameters().Length).ToArray())
        Assert.Contains(CType(lista, IEnumerable(Of T)), Function(x) Igual(um, x))
        Chamar(bll, "Eliminar", chave)
        Assert.Null(Chamar(bll, "Ficha", chave))
    End Sub

    ''' <summary>
    ''' This makes a late-bound call to a public shared method by name, and InvokeMember picks the
    ''' overload that fits the arguments.
    ''' </summary>
    Private Function Chamar(bll As Type, nome As String, ParamArray args() As Object) As Object
        Return bll.InvokeMember(nome, BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, args)
    End Function

    ''' <summary>
    ''' Properties left Nothing in the expected object are skipped, so values the database fills in
    ''' need not be given. A Nothing read counts as a mismatch.
    ''' </summary>
    Private Function Igual(Of T)(esperado As T, lido As Object) As Boolean
        Return lido IsNot Nothing AndAlso GetType(T).GetProperties().All(Function(p) p.GetValue(esperado) Is Nothing OrElse p.GetValue(esperado).Equals(p.GetValue(lido)))
    End Function

    ''' <summary>
    ''' This returns the first character from U+0100 up to U+2FFF that is not in the used set. First
    ''' throws if every one is used.
    ''' </summary>
    Friend Function CharLivre(usados As IEnumerable(Of Char)) As Char
        Return Enumerable.Range(&H100, &H2F00).Select(Function(i) ChrW(i)).Except(usados).First()
    End Function

End Module
