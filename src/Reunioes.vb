''' <summary>
''' Validates and saves Reuniao records through DAL.Reunioes, and also offers entity lookups from
''' DAL.Entidades. Gravar is the only write that validates, while Eliminar removes by GUID as given.
''' The two Ficha overloads are chosen by argument type: a Guid returns a meeting, and a String code
''' returns an Entidade.
''' </summary>
Public Class Reunioes
#Region "Validações"
    ''' <summary>
    ''' A Nothing record throws at once. Otherwise the missing entity and commercial are collected,
    ''' so a record lacking both fails with two newline-separated messages.
    ''' </summary>
    Public Overloads Shared Sub Validar(registo As Classes.Reuniao)
        Dim msg As String = ""
        If registo Is Nothing Then Throw New Exception("Registo Inválido")
        If Not registo.Entidade.HasValue Then msg &= "Tem de especificar a entidade." & vbNewLine
        If Not registo.Comercial.HasValue Then msg &= "Tem de especificar o comercial." & vbNewLine
        If msg <> "" Then Throw New Exception(msg)
    End Sub
#End Region

    Public Overloads Shared Sub Gravar(umRegisto As Classes.Reuniao)
        Validar(umRegisto)
        DAL.Reunioes.GetInstance.Gravar(umRegisto)
    End Sub
    Overloads Shared Sub Eliminar(Reuniao As Guid)
        DAL.Reunioes.GetInstance.Eliminar(Reuniao)
    End Sub
    Overloads Shared Function Ficha(Reuniao As Guid) As Classes.Reuniao
        Return DAL.Reunioes.GetInstance.Ficha(Reuniao)
    End Function
    Overloads Shared Function Ficha(Codigo As String) As Classes.Entidade
        Return DAL.Entidades.GetInstance.Ficha(Codigo)
    End Function
    ''' <summary>
    ''' Tipo may be Nothing. It is passed unchanged to DAL.Entidades, which decides how that case is
    ''' filtered.
    ''' </summary>
    Overloads Shared Function Lista(Tipo? As Classes.TiposEntidade) As Generic.List(Of Classes.Entidade)
        Return DAL.Entidades.GetInstance.Lista(Tipo)
    End Function
    Public Overloads Shared Function TiposReuniao() As Generic.List(Of String)
        Return DAL.Reunioes.GetInstance.TiposReuniao()
    End Function
    Public Overloads Shared Function MetodosReuniao() As Generic.List(Of String)
        Return DAL.Reunioes.GetInstance.MetodosReuniao()
    End Function

    Public Overloads Shared Function getComercialDiasReuniao(Comercial As Guid) As Generic.List(Of Classes.DiaReunioes)
        Return DAL.Reunioes.GetInstance.getComercialDiasReuniao(Comercial)
    End Function
    Public Overloads Shared Function getComercialDiaReunioes(Comercial As Guid, Dia As Date) As Generic.List(Of Classes.Reuniao)
        Return DAL.Reunioes.GetInstance.getComercialDiaReunioes(Comercial, Dia)
    End Function
End Class
