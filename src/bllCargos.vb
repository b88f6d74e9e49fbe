''' <summary>
''' Inserts, updates, deletes and reads clsCargos records by delegating each call to the
''' DAL.dalCargos instance, using a Cargo code string as the key for Eliminar and Ficha. Unlike
''' Filiais, no validation runs before writes, so records reach the data layer exactly as passed.
''' </summary>
Public Class bllCargos
    Inherits bllBase
#Region " Declaração "

    Private Shared adp_aux As DAL.dalCargos

#End Region

#Region "Métodos"

    Public Overloads Shared Sub Inserir(umCargo As Classes.clsCargos)
        adp_aux = DAL.dalCargos.GetInstance()
        adp_aux.Inserir(umCargo)
    End Sub

    Public Overloads Shared Sub Eliminar(Cargo As String)
        adp_aux = DAL.dalCargos.GetInstance()
        adp_aux.Eliminar(Cargo)
    End Sub

    Public Overloads Shared Sub Alterar(umCargo As Classes.clsCargos)
        adp_aux = DAL.dalCargos.GetInstance()
        adp_aux.Alterar(umCargo)
    End Sub

    Public Overloads Shared Function Lista() As Generic.List(Of Classes.clsCargos)
        adp_aux = DAL.dalCargos.GetInstance()
        Return adp_aux.Lista()
    End Function

    Public Overloads Shared Function Ficha(Cargo As String) As Classes.clsCargos
        adp_aux = DAL.dalCargos.GetInstance()
        Return adp_aux.Ficha(Cargo)
    End Function

#End Region

End Class
