''' <summary>
''' Maps the key-value configuracao table, one row per Propriedade, onto the properties of
''' clsParametros by name using reflection. Parametros turns rows into an object and Inserir turns
''' an object back into rows, so each property round-trips through its text form.
''' </summary>
Public Class dalConfiguracao
    Inherits dalTabelaChave(Of clsConfiguracao)

    Public Sub New()
        MyBase.New("configuracao", "Propriedade")
    End Sub

    Public Shared Function GetInstance() As dalConfiguracao
        Return New dalConfiguracao()
    End Function

    Public Function Parametros() As clsParametros
        Dim p As New clsParametros()
        For Each c In Lista()
            ' GetProperty matches names case-sensitively, so a row whose Propriedade has no
            ' matching property is skipped.
            Dim prop = GetType(clsParametros).GetProperty(c.Propriedade)
            If prop IsNot Nothing Then prop.SetValue(p, Converter(c.Valor, prop.PropertyType))
        Next
        Return p
    End Function

    Public Overloads Sub Inserir(ByVal Parametros As clsParametros)
        EmTransacao(Sub()
                        For Each prop In GetType(clsParametros).GetProperties()
                            Dim v = prop.GetValue(Parametros)
                            ' Every public property is upserted; Nothing is stored as NULL and any
                            ' other value as its CStr text.
                            Executar("INSERT INTO configuracao (propriedade, valor) VALUES (@p0, @p1) ON CONFLICT (propriedade) DO UPDATE SET valor = excluded.valor", prop.Name, If(v Is Nothing, Nothing, CStr(v)))
                        Next
                    End Sub)
    End Sub
End Class
