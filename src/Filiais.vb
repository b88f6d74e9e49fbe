''' <summary>
''' Validates and stores Filial records through the DAL.Filiais instance. Inserir and Alterar run
''' Valida first, so a record with no code or no name never reaches the data layer. Eliminar, Ficha
''' and Lista go straight to the DAL.
''' </summary>
Public Class Filiais
    Inherits bllBase

#Region " Declaração "

    Private Shared adp_aux As DAL.Filiais

#End Region

#Region " Construtor "

    Public Sub New()
    End Sub
#End Region

#Region "CRUD"
    ''' <summary>
    ''' Gathers every missing-field message before it throws. A record with both code and name empty
    ''' fails once, with two newline-separated lines. Otherwise it returns True, and it never
    ''' returns False, so callers only need to handle the exception.
    ''' </summary>
    Public Overloads Shared Function Valida(registo As Classes.Filial) As Boolean
        Dim msg As String = ""
        If String.IsNullOrEmpty(registo.Filial) Then msg &= "Tem de preencher o código da filial." & vbNewLine
        If String.IsNullOrEmpty(registo.Nome) Then msg &= "Tem de preencher o nome da filial." & vbNewLine
        If msg <> "" Then
            Throw New Exception(msg)
        End If
        Return True
    End Function
    Public Overloads Shared Sub Inserir(registo As Classes.Filial)

        If Valida(registo) Then
            adp_aux = DAL.Filiais.GetInstance()
            adp_aux.Inserir(registo)
        End If

    End Sub
    Public Overloads Shared Sub Eliminar(Filial As String)
        adp_aux = DAL.Filiais.GetInstance()
        adp_aux.Eliminar(Filial)
    End Sub
    Public Overloads Shared Sub Alterar(registo As Classes.Filial)

        If Valida(registo) Then
            adp_aux = DAL.Filiais.GetInstance()
            adp_aux.Alterar(registo)
        End If

    End Sub
    Public Overloads Shared Function Ficha(Filial As String) As Classes.Filial
        adp_aux = DAL.Filiais.GetInstance()
        Return adp_aux.Ficha(Filial)
    End Function
    Public Overloads Shared Function Lista() As Generic.List(Of Classes.Filial)
        Return DAL.Filiais.GetInstance.Lista()
    End Function
#End Region

End Class
