' Business-layer front for client records (Entidades), carrier account lists and logistics
' lookups, each method handing its work to the matching DAL singleton obtained through
' GetInstance. Entidades validates records and addresses before saving them, and Validar also
' rewrites some fields, so the DAL stores the adjusted values. Attachments are copied into the
' configured tables folder under a new GUID name before their row is inserted. bllEnvialia and
' TalnoNix keep their account lists in shared fields for one hour, and the Logistica classes only
' forward their calls.
Imports Transportes.Global.Common
Imports Classes
Imports System.IO
Public Class Entidades

    ''' <summary>
    ''' Checks a client record and changes it too: empty UPS user, password and Envialia client code
    ''' become Nothing, and the customs-fee account is cleared when fees are charged at destination.
    ''' Only the first two checks are gathered into one message; every later check throws on its
    ''' first failure.
    ''' </summary>
    Public Shared Sub Validar(ByVal registo As Classes.Entidade)

        Dim msg As String = ""

        If registo Is Nothing Then Throw New Exception("Registo Inválido")

        If registo.Codigo Is Nothing Then
            msg &= "Tem de especificar o código." & vbNewLine
        End If

        If Not registo.Particular.HasValue Then
            msg &= "Tem de especificar se o cliente é empresarial ou particular." & vbNewLine
        End If


        ' Missing Codigo and missing Particular are reported together, one line each, so the user
        ' sees both at once before the later checks run.
        If msg <> "" Then Throw New Exception(msg)

        If Not String.IsNullOrEmpty(registo.EnvioFaturaAutomaticaEmails) Then

            registo.EnvioFaturaAutomaticaEmails.Split(";"c).ToList.ForEach(Sub(email As String)
                                                                               Transportes.Global.Common.ValidatorHelper.Email(email)
                                                                           End Sub)
        End If

        ' Set when any service's Empresa matches "UPS" in any letter case. The account check waits
        ' until after the loop so it runs once, however many such services there are.
        Dim hasUPS = False
        If registo.Servicos IsNot Nothing Then
            For Each servico As Classes.clsClienteServico In registo.Servicos
                If Not String.IsNullOrEmpty(servico.Empresa) AndAlso servico.Empresa.ToUpper = "UPS" Then
                    hasUPS = True
                End If

                ' Agency is tested before the client code, so a record missing both reports the
                ' agency first.
                If Not String.IsNullOrEmpty(servico.Empresa) AndAlso servico.Empresa.ToUpper = "ENVIA" AndAlso (registo.ContasExternas Is Nothing OrElse String.IsNullOrEmpty(registo.ContasExternas.EnvialiaAgencia)) Then
                    Throw New Exception("Falta configurar a agência Enviália.")
                End If

                If Not String.IsNullOrEmpty(servico.Empresa) AndAlso servico.Empresa.ToUpper = "ENVIA" AndAlso (registo.ContasExternas Is Nothing OrElse String.IsNullOrEmpty(registo.ContasExternas.EnvialiaCodigoCliente)) Then
                    Throw New Exception("Falta configurar a conta Enviália.")
                End If
            Next
        End If

        If hasUPS Then
            ' All four account fields must be filled in; any one empty or ContasExternas missing
            ' fails the whole check.
            If registo.ContasExternas Is Nothing OrElse String.IsNullOrEmpty(registo.ContasExternas.UPSConta) OrElse String.IsNullOrEmpty(registo.ContasExternas.UPSPagamentoPortesConta) OrElse String.IsNullOrEmpty(registo.ContasExternas.UPSUser) OrElse String.IsNullOrEmpty(registo.ContasExternas.UPSPass) Then
                Throw New Exception("Falta configurar a conta UPS.")
            Else
                ' Paid at destination means no account is needed, so any leftover account is
                ' cleared rather than saved. Any other choice requires the account.
                If registo.ContasExternas.UPSPagamentoDespesasAlfandegarias = clsCliente.eUPSPagamentoDespesasAlfandegarias.CobradoNoDestino Then
                    registo.ContasExternas.UPSPagamentoDespesasAlfandegariasConta = Nothing
                ElseIf String.IsNullOrEmpty(registo.ContasExternas.UPSPagamentoDespesasAlfandegariasConta) Then
                    Throw New Exception("Tem de especificar a conta para o pagamento das taxas alfandegárias.")
                End If
            End If

        End If


        If registo.DiasRecolha IsNot Nothing Then

            registo.DiasRecolha.ForEach(Sub(x As UtilizadorDiaRecolha)

                                            ' The first invalid day throws and stops the ForEach.
                                            ' The message starts with the eDiasRecolha name of
                                            ' x.Dia.
                                            If x.DataInicial > x.DataFinal Then
                                                Throw New Exception(String.Format("{0}: Horário inválido", [Enum].GetName(GetType(eDiasRecolha), x.Dia)))
                                            End If

                                            ' The alternative window needs both ends or neither;
                                            ' one end alone is rejected.
                                            If (x.DataInicial2.HasValue AndAlso Not x.DataFinal2.HasValue) _
                                                OrElse (Not x.DataInicial2.HasValue AndAlso x.DataFinal2.HasValue) Then
                                                Throw New Exception(String.Format("{0}: Horário alternativo inválido", [Enum].GetName(GetType(eDiasRecolha), x.Dia)))
                                            ElseIf x.DataInicial2.HasValue AndAlso x.DataFinal2.HasValue Then

                                                If x.DataInicial2 > x.DataFinal2 Then
                                                    Throw New Exception(String.Format("{0}: Horário alternativo inválido", [Enum].GetName(GetType(eDiasRecolha), x.Dia)))
                                                End If

                                            End If

                                            ' The alternative window must not start inside or
                                            ' before the first window. With a first window of
                                            ' 09:00–12:00, a second start of 10:00 or 08:00 fails.
                                            ' Because the comparisons are strict, a start exactly
                                            ' at 09:00 or 12:00 passes.
                                            If x.DataInicial2.HasValue AndAlso
                                                ((x.DataInicial2 > x.DataInicial AndAlso x.DataInicial2 < x.DataFinal) OrElse
                                                (x.DataInicial2 < x.DataInicial)) Then
                                                Throw New Exception(String.Format("{0}: Horário alternativo inválido", [Enum].GetName(GetType(eDiasRecolha), x.Dia)))
                                            End If

                                        End Sub)

        End If

        ' Blank strings become Nothing for these three fields only, so they are stored as null
        ' rather than as empty text.
        If registo.ContasExternas IsNot Nothing Then


            registo.ContasExternas.UPSUser = If(String.IsNullOrEmpty(registo.ContasExternas.UPSUser), Nothing, registo.ContasExternas.UPSUser)
            registo.ContasExternas.UPSPass = If(String.IsNullOrEmpty(registo.ContasExternas.UPSPass), Nothing, registo.ContasExternas.UPSPass)
            registo.ContasExternas.EnvialiaCodigoCliente = If(String.IsNullOrEmpty(registo.ContasExternas.EnvialiaCodigoCliente), Nothing, registo.ContasExternas.EnvialiaCodigoCliente)

            If registo.ContasExternas.UPSPagamentoPortes = Classes.clsCliente.eUPSPagamentoPortes.Particular AndAlso String.IsNullOrEmpty(registo.ContasExternas.UPSPagamentoPortesConta) Then
                Throw New Exception("Tem de especificar a conta para o pagamento dos portes.")
            End If

            ' Repeats the customs-fee rule whenever a UPS user is present, even if no service uses
            ' UPS. It reads the value already normalised above.
            If Not String.IsNullOrEmpty(registo.ContasExternas.UPSUser) Then
                If registo.ContasExternas.UPSPagamentoDespesasAlfandegarias = Classes.clsCliente.eUPSPagamentoDespesasAlfandegarias.CobradoNoDestino Then
                    registo.ContasExternas.UPSPagamentoDespesasAlfandegariasConta = Nothing
                ElseIf String.IsNullOrEmpty(registo.ContasExternas.UPSPagamentoDespesasAlfandegariasConta) Then
                    Throw New Exception("Tem de especificar a conta para o pagamento das taxas alfandegárias.")
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Both missing fields are gathered into one message, as in the first part of the record check.
    ''' </summary>
    Public Shared Sub Validar(ByVal umaMorada As EntidadeMorada)

        Dim msg As String = ""
        If umaMorada Is Nothing Then Throw New Exception("Morada inválida")
        If String.IsNullOrEmpty(umaMorada.Tipo) Then msg &= "Tem de especificar o tipo do contacto." & vbNewLine
        If String.IsNullOrEmpty(umaMorada.Descricao) Then msg &= "Tem de especificar uma descrição do contacto." & vbNewLine

        If msg <> "" Then Throw New Exception(msg)

    End Sub


    ''' <summary>
    ''' Validation runs first, so the DAL receives the record with the changes Validar made.
    ''' </summary>
    Shared Sub Gravar(umaEntidade As Classes.Entidade)
        Validar(umaEntidade)
        DAL.Entidades.GetInstance.Gravar(umaEntidade)
    End Sub

    Shared Sub Eliminar(Entidade As Guid, Operador As String)
        DAL.Entidades.GetInstance.Eliminar(Entidade, Operador)
    End Sub

    Shared Function Ficha(Entidade As Guid) As Classes.Entidade
        Return DAL.Entidades.GetInstance.Ficha(Entidade)
    End Function

    Shared Function Ficha(Codigo As String) As Classes.Entidade
        Return DAL.Entidades.GetInstance.Ficha(Codigo)
    End Function

    Shared Function Lista(Tipo As TiposEntidade?) As List(Of Classes.Entidade)
        Return DAL.Entidades.GetInstance.Lista(Tipo)
    End Function

    Shared Function ListaExtra(Tipo As TiposEntidade?) As List(Of Classes.EntidadeLista)
        Return DAL.Entidades.GetInstance.ListaExtra(Tipo)
    End Function

    Shared Function ListaEntidadesApoioCliente() As List(Of Classes.EntidadeLista)
        Return DAL.Entidades.GetInstance.ListaEntidadesApoioCliente
    End Function


    Shared Function AreasNegocio() As List(Of String)
        Return DAL.Entidades.GetInstance.AreasNegocio
    End Function

    Shared Function getMorada(ByVal umaMorada As EntidadeMorada) As EntidadeMorada
        Return DAL.Entidades.GetInstance.getMorada(umaMorada)
    End Function

    ''' <summary>
    ''' Same order as Gravar: an address is saved only after passing its Validar overload.
    ''' </summary>
    Shared Sub GravarMorada(umaMorada As EntidadeMorada)
        Validar(umaMorada)
        DAL.Entidades.GetInstance.GravarMorada(umaMorada)
    End Sub

    Shared Sub EliminarMorada(umaMorada As EntidadeMorada)
        DAL.Entidades.GetInstance.EliminarMorada(umaMorada)
    End Sub

    Shared Function getMetodosEntrada() As List(Of Classes.MetodoEntrada)
        Return DAL.Entidades.GetInstance.getMetodosEntrada()
    End Function

    Shared Sub ConverterCliente(Entidade As Guid, CodigoCliente As String, Operador As String)
        DAL.Entidades.GetInstance.ConverterCliente(Entidade, CodigoCliente, Operador)
    End Sub

    Shared Sub ConverterRegisto(ID As Guid, CodigoEntidade As String, Filial As String)
        DAL.Entidades.GetInstance.ConverterRegisto(ID, CodigoEntidade, Filial)
    End Sub

    Shared Sub PedidoConversaoCliente(Entidade As Guid, Operador As String)
        DAL.Entidades.GetInstance.PedidoConversaoCliente(Entidade, Operador)
    End Sub

    Shared Function ExistePedidoConversaoCliente() As Boolean
        Return DAL.Entidades.GetInstance.ExistePedidoConversaoCliente()
    End Function

    Shared Function ListaPedidoConversaoCliente() As DataTable
        Return DAL.Entidades.GetInstance.ListaPedidoConversaoCliente()
    End Function

    ''' <summary>
    ''' The DAL row is removed first. Any exception from the file delete, such as a locked file, is
    ''' swallowed, so the call still succeeds.
    ''' </summary>
    Shared Sub EliminarAnexo(umAnexo As EntidadeAnexo)
        DAL.Entidades.GetInstance.EliminarAnexo(umAnexo)
        Try
            File.Delete(umAnexo.Caminho)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies the source file into PastaTabelas as "&lt;new GUID&gt;&lt;original extension&gt;" and
    ''' leaves the source in place. Nome keeps the original file name, and Caminho is replaced by
    ''' the copy's path before the DAL insert. For example, fatura.pdf gets Nome "fatura.pdf" and a
    ''' Caminho ending in a GUID plus ".pdf".
    ''' </summary>
    Shared Sub InserirAnexo(umAnexo As EntidadeAnexo)


        If umAnexo Is Nothing Then Throw New Exception("Anexo inválido")

        If Not umAnexo.Entidade.HasValue Then Throw New Exception("Entidade inválida")

        If Not File.Exists(umAnexo.Caminho) Then
            Throw New Exception("O ficheiro original não foi encontrado")
        End If


        If Not Directory.Exists(bllConfiguracao.Parametros.PastaTabelas) Then
            Throw New Exception("A pasta dos anexos não foi encontrada")
        End If

        Dim fInfo As New FileInfo(umAnexo.Caminho)
        umAnexo.Nome = fInfo.Name

        umAnexo.Caminho = Path.Combine(bllConfiguracao.Parametros.PastaTabelas, Guid.NewGuid.ToString & fInfo.Extension)

        ' CopyTo without overwrite throws if the target exists. The fresh GUID name keeps that
        ' from depending on the original file name.
        fInfo.CopyTo(umAnexo.Caminho)

        DAL.Entidades.GetInstance.InserirAnexo(umAnexo)


    End Sub


    ''' <summary>
    ''' Checks run in a fixed order and throw on the first gap, so only one missing field is
    ''' reported per call. The nested Morada.Morada object must exist before its fields are read.
    ''' </summary>
    Shared Function InserirRegisto(Registo As Entidade) As Boolean


        If String.IsNullOrEmpty(Registo.Nome) Then
            Throw New Exception("Tem de preencher o nome.")
        End If

        If Registo.Morada Is Nothing OrElse Registo.Morada.Morada Is Nothing Then
            Throw New Exception("Tem de preencher a morada.")
        End If

        If String.IsNullOrEmpty(Registo.Morada.Morada.Contacto) Then
            Throw New Exception("Tem de preencher o contacto.")
        End If

        If String.IsNullOrEmpty(Registo.Morada.Morada.Telefone) Then
            Throw New Exception("Tem de preencher o telefone.")
        End If

        If String.IsNullOrEmpty(Registo.Morada.Morada.Morada1) Then
            Throw New Exception("Tem de preencher o morada.")
        End If

        If String.IsNullOrEmpty(Registo.Morada.Morada.Pais) Then
            Throw New Exception("Tem de preencher o país.")
        End If

        If String.IsNullOrEmpty(Registo.Morada.Morada.CodigoPostal) Then
            Throw New Exception("Tem de preencher o código postal.")
        End If

        If String.IsNullOrEmpty(Registo.Morada.Morada.Cidade) Then
            Throw New Exception("Tem de preencher o localidade.")
        End If

        If String.IsNullOrEmpty(Registo.Morada.Morada.Email) Then
            Throw New Exception("Tem de preencher o email.")
        End If

        If String.IsNullOrEmpty(Registo.NIF) Then
            Throw New Exception("Tem de preencher o NIF.")
        End If

        Return DAL.Entidades.GetInstance.InserirRegisto(Registo)

    End Function


    Shared Function getListaSituacoes() As List(Of String)
        Return DAL.Entidades.GetInstance.getListaSituacoes()
    End Function

End Class

Public Class bllEnvialia
    Inherits bllBase

    ''' <summary>
    ''' Cache shared by every caller in the process. It is filled by Lista and read by ListaCach.
    ''' </summary>
    Private Shared ContasEnvialia As List(Of ContaEnvialia) = Nothing
    Private Shared ContasEnvialiaUltimaAtualizacao As Date

    ''' <summary>
    ''' Always reads from the DAL and restarts the one-hour window, so a direct call also refreshes
    ''' what ListaCach returns.
    ''' </summary>
    Public Shared Function Lista() As List(Of ContaEnvialia)
        ContasEnvialia = DAL.Envialia.GetInstance.Lista
        ContasEnvialiaUltimaAtualizacao = Now()
        Return ContasEnvialia
    End Function

    Public Shared Function ListaCach() As List(Of ContaEnvialia)

        ' Reloads when nothing is cached or the list is more than one hour old. Loaded at 10:00, a
        ' call at 10:59 returns the cached list and a call at 11:01 reloads it. The Nothing test
        ' covers the first call, when the timestamp still holds its default value.
        If ContasEnvialia Is Nothing OrElse Now > ContasEnvialiaUltimaAtualizacao.AddHours(1) Then
            ContasEnvialia = Lista()
        End If
        Return ContasEnvialia

    End Function

End Class


Public Class TalnoNix
    Inherits bllBase

    Private Shared ContasTalnoNix As List(Of ContaTalnoNix) = Nothing
    Private Shared ContasTalnoNixUltimaAtualizacao As Date

    ''' <summary>
    ''' Reads a single account straight from the DAL, bypassing the cached list.
    ''' </summary>
    Public Shared Function Ficha(ByVal Conta As String) As ContaTalnoNix
        Return DAL.TalnoNix.GetInstance.Ficha(Conta)
    End Function

    Public Shared Function Lista() As List(Of ContaTalnoNix)
        ContasTalnoNix = DAL.TalnoNix.GetInstance.Lista
        ContasTalnoNixUltimaAtualizacao = Now()

        Return ContasTalnoNix
    End Function

    ''' <summary>
    ''' Same one-hour rule as bllEnvialia.ListaCach, kept in this class's own shared fields.
    ''' </summary>
    Public Shared Function ListaCach() As List(Of ContaTalnoNix)

        If ContasTalnoNix Is Nothing OrElse Now > ContasTalnoNixUltimaAtualizacao.AddHours(1) Then
            ContasTalnoNix = Lista()
        End If
        Return ContasTalnoNix

    End Function

End Class

''' <summary>
''' Flat row for a cash-on-delivery listing. MontanteCOD is an Integer, so only whole amounts fit.
''' </summary>
Public Class ListaEntregasCOD
    Property CartaPorte As String
    Property Cliente As String
    Property NomeRemetente As String
    Property NomeDestinatario As String
    Property MontanteCOD As Integer
    Property TipoPagamento As String
End Class

Namespace Logistica
''' <summary>
''' Forwards packing-list and box-entry queries to the DAL. AbrirPackingList passes only the
''' packing-list key.
''' </summary>
Public Class EntradasCaixa
    Inherits bllBase

    Public Shared Function getClientePackingListsEntradaCaixas(Cliente As String) As List(Of Classes.Logistica.PackingListCaixa)
        Return DAL.Logistica.EntradasCaixa.GetInstance().getClientePackingListsEntradaCaixas(Cliente)
    End Function

    Public Shared Function getClienteCaixasEntradaCaixas(PackingList As String) As List(Of Classes.Logistica.EntradaCaixa)
        Return DAL.Logistica.EntradasCaixa.GetInstance().getClienteCaixasEntradaCaixas(PackingList)
    End Function

    Public Shared Sub AbrirPackingList(PackingList As String)
        DAL.Logistica.EntradasCaixa.GetInstance.AbrirPackingList(PackingList)
    End Sub

End Class
End Namespace

Namespace Logistica
Public Class ModelosLogisticas
    Inherits bllBase

    ''' <summary>
    ''' Returns the file models of the given logistics model type, straight from the DAL.
    ''' </summary>
    Public Shared Function getModelosEntradaCaixas(Tipo As Classes.Logistica.TiposModelosLogistica) As List(Of Classes.Logistica.LogisticaModeloFicheiro)
        Return DAL.Logistica.ModelosLogistica.GetInstance.getModelosEntradaCaixas(Tipo)
    End Function

End Class
End Namespace
