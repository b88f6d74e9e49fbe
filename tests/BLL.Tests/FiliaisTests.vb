''' <summary>
''' Checks that Valida throws one Exception listing every missing field and returns True once code
''' and name are filled.
''' </summary>
Public Class FiliaisTests

    <Fact>
    Public Sub Valida_JuntaAsMensagensEmFalta()
        Dim ex = Assert.Throws(Of Exception)(Function() Filiais.Valida(New Classes.Filial()))
        Assert.Contains("Tem de preencher o código da filial.", ex.Message)
        Assert.Contains("Tem de preencher o nome da filial.", ex.Message)
        Assert.True(Filiais.Valida(New Classes.Filial With {.Filial = "LX", .Nome = "Lisboa"}))
    End Sub

End Class
