' Manages stored addresses through DAL.dalEnderecos. Only Inserir runs the field validation.
' Deletes check their identifying arguments themselves, and Alterar, Inserir_Lista and the reads
' pass straight through. Validation failures are raised as a plain Exception whose message lists
' every problem, one per line.
Imports Classes

Public Class bllEnderecos : Inherits bllBase

    Private Shared adp_aux As DAL.dalEnderecos

    ''' <summary>
    ''' Gathers every missing field before failing, so a record missing Nome and Telefone produces
    ''' one exception with two lines. It never returns False.
    ''' </summary>
    Private Shared Function Validar(ByVal umEndereco As clsEnderecos) As Boolean
        Dim strResult = ""


        If (String.IsNullOrEmpty(umEndereco.Cliente)) Then
            strResult = strResult & "Tem de especificar o nome do utilizador" & Environment.NewLine
        End If

        If (String.IsNullOrEmpty(umEndereco.Nome)) Then
            strResult = strResult & "Tem de especificar o nome" & Environment.NewLine
        End If

        If (String.IsNullOrEmpty(umEndereco.Morada1)) Then
            strResult = strResult & "Tem de especificar a primeira linha da morada" & Environment.NewLine
        End If

        If (String.IsNullOrEmpty(umEndereco.CodigoPostal)) Then
            strResult = strResult & "Tem de especificar o código postal" & Environment.NewLine
        End If
        If (String.IsNullOrEmpty(umEndereco.Cidade)) Then
            strResult = strResult & "Tem de especificar a localidade" & Environment.NewLine
        End If
        If (String.IsNullOrEmpty(umEndereco.Pais)) Then
            strResult = strResult & "Tem de especificar o país" & Environment.NewLine
        End If

        If (String.IsNullOrEmpty(umEndereco.Telefone)) Then
            strResult = strResult & "Tem de especificar o telefone" & Environment.NewLine
        End If

        ' The country check is case-insensitive through ToLower, so "US", "us" and "Ca" all
        ' require USA_Estado. Other countries skip this check.
        If (Not String.IsNullOrEmpty(umEndereco.Pais) AndAlso {"us", "ca"}.Contains(umEndereco.Pais.ToLower()) AndAlso String.IsNullOrEmpty(umEndereco.USA_Estado)) Then
            strResult = strResult & "Tem de especificar o estado" & Environment.NewLine
        End If

        If (Not String.IsNullOrEmpty(strResult)) Then
            Throw New Exception(strResult)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The If only gates the insert. Validar either returns True or throws, so nothing reaches the
    ''' data layer after a failure.
    ''' </summary>
    Shared Sub Inserir(ByVal umEndereco As clsEnderecos)
        If (Validar(umEndereco)) Then
            adp_aux = DAL.dalEnderecos.GetInstance()
            adp_aux.Inserir(umEndereco)
        End If
    End Sub

    ''' <summary>
    ''' Items in the list are not run through Validar before being handed to the data layer with
    ''' Username.
    ''' </summary>
    Shared Sub Inserir_Lista(ByRef lista As List(Of clsEnderecos), Username As String)
        adp_aux = DAL.dalEnderecos.GetInstance()
        adp_aux.Inserir_Lista(lista, Username)
    End Sub

    ''' <summary>
    ''' An empty or Nothing ID is rejected before the data layer is reached.
    ''' </summary>
    Shared Sub Eliminar(ByVal ID_Endereco As String)
        If String.IsNullOrEmpty(ID_Endereco) Then Throw New Exception("Tem de especificar o ID do endereço.")
        adp_aux = DAL.dalEnderecos.GetInstance()
        adp_aux.Eliminar(ID_Endereco)
    End Sub

    ''' <summary>
    ''' This overload deletes an address by ID only together with the given Cliente, and both must
    ''' be non-empty.
    ''' </summary>
    Shared Sub Eliminar(ByVal ID_Endereco As String, ByVal Cliente As String)
        If String.IsNullOrEmpty(ID_Endereco) Then Throw New Exception("Tem de especificar o ID do endereço.")
        If String.IsNullOrEmpty(Cliente) Then Throw New Exception("Tem de especificar o cliente.")
        DAL.dalEnderecos.GetInstance.Eliminar(ID_Endereco, Cliente)
    End Sub

    ''' <summary>
    ''' Removes every address of Username. An empty name is rejected first.
    ''' </summary>
    Shared Sub Eliminar_Todos(ByVal Username As String)
        If String.IsNullOrEmpty(Username) Then Throw New Exception("Tem de especificar o utilizador.")

        adp_aux = DAL.dalEnderecos.GetInstance()
        adp_aux.Eliminar_Todos(Username)
    End Sub

    ''' <summary>
    ''' Unlike Inserir, the update is not run through Validar.
    ''' </summary>
    Shared Sub Alterar(ByVal umEndereco As clsEnderecos)
        adp_aux = DAL.dalEnderecos.GetInstance()
        adp_aux.Alterar(umEndereco)
    End Sub

    Shared Function Lista(ByVal Cliente As String) As List(Of clsEnderecos)
        adp_aux = DAL.dalEnderecos.GetInstance()
        Return adp_aux.Lista(Cliente)
    End Function

    Shared Function Ficha(ByVal ID_Endereco As String) As clsEnderecos
        adp_aux = DAL.dalEnderecos.GetInstance()
        Return adp_aux.Ficha(ID_Endereco)
    End Function

    ''' <summary>
    ''' Looks up by Cliente and a string Codigo. The overload below takes a Guid address ID instead.
    ''' </summary>
    Shared Function Ficha(ByVal Cliente As String, ByVal Codigo As String) As clsEnderecos
        adp_aux = DAL.dalEnderecos.GetInstance()
        Return adp_aux.Ficha(Cliente, Codigo)
    End Function

    Shared Function Ficha(Cliente As String, IDEndereco As Guid) As clsEnderecos
        Return DAL.dalEnderecos.GetInstance.Ficha(Cliente, IDEndereco)
    End Function

    ''' <summary>
    ''' Returns a String ID resolved from Codigo and Utilizador by the data layer.
    ''' </summary>
    Public Shared Function VerEnderecoID(Codigo As String, Utilizador As String) As String
        Return DAL.dalEnderecos.GetInstance.VerEnderecoID(Codigo, Utilizador)
    End Function

End Class
