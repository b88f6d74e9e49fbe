''' <summary>
''' Saves and looks up Rota records through DAL.Rotas, using a route code string as the key. The
''' three Lista overloads narrow in steps: all routes, then routes of one RotaTipos, then routes of
''' one type in one branch. Each forwards its arguments unchanged.
''' </summary>
Public Class Rotas

    Overloads Shared Sub Gravar(umaEntidade As Classes.Rota)
        Call DAL.Rotas.GetInstance.Gravar(umaEntidade)
    End Sub
    Overloads Shared Sub Eliminar(Rota As String)
        Call DAL.Rotas.GetInstance.Eliminar(Rota)
    End Sub
    Overloads Shared Function Ficha(Rota As String) As Classes.Rota
        Return DAL.Rotas.GetInstance.Ficha(Rota)
    End Function
    Overloads Shared Function Lista() As Generic.List(Of Classes.Rota)
        Return DAL.Rotas.GetInstance.Lista()
    End Function
    Overloads Shared Function Lista(Tipo As Classes.RotaTipos) As Generic.List(Of Classes.Rota)
        Return DAL.Rotas.GetInstance.Lista(Tipo)
    End Function
    Overloads Shared Function Lista(Tipo As Classes.RotaTipos, Filial As String) As Generic.List(Of Classes.Rota)
        Return DAL.Rotas.GetInstance.Lista(Tipo, Filial)
    End Function

End Class
