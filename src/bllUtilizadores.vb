Imports Classes
Imports DAL
Imports System.Math
Imports TransReports
Imports System.Text

Public Class bllUtilizadores
    Inherits bllBase

    ''' <summary>
    ''' Current session user for the whole process. Nothing in this class assigns it.
    ''' EnviarPedirCotacao dereferences it without a check, while TemPermisssao tolerates Nothing.
    ''' </summary>
    Public Shared UtilizadorAtual As clsUtilizadores
    ''' <summary>
    ''' Holds the last instance fetched from dalUtilizadores.GetInstance. Every method that uses it
    ''' reassigns it right before the call, so no method depends on a value left by another.
    ''' </summary>
    Private Shared adp_aux As dalUtilizadores

    ''' <summary>
    ''' Shared by Inserir and Alterar, so insert and update enforce the same rules. It throws on the
    ''' first rule broken. It also edits the object passed in: insurance dates and the customs
    ''' payment account may be cleared, and those changes reach the DAL.
    ''' </summary>
    Private Shared Sub Validar(ByVal umUtilizador As clsUtilizadores)
        ' A zero discount makes the matching insurance date meaningless, so the date is cleared
        ' rather than rejected. The national pair below works the same way.
        If umUtilizador.Desconto_Seguro_Internacional = 0 Then
            umUtilizador.SeguroInternacionalData = Nothing
        End If

        If umUtilizador.Desconto_Seguro_Nacional = 0 Then
            umUtilizador.SeguroNacionalData = Nothing
        End If

        ' Particular is nullable. Either True or False is accepted; only a missing value is
        ' rejected.
        If Not umUtilizador.Particular.HasValue Then
            Throw New Exception("Tem de especificar se o cliente é empresarial ou particular.")
        End If

        ' Set when any service belongs to UPS. The loop keeps going after a match, so every item
        ' still gets the Enviália agency check.
        Dim UPSValido = False
        If Not umUtilizador.Servicos Is Nothing Then
            For Each item As Classes.clsClienteServico In umUtilizador.Servicos
                ' The company comparison is case-insensitive through ToUpper, so "ups" and "Ups"
                ' both count. A null or empty company skips both checks for that item.
                If Not String.IsNullOrEmpty(item.Empresa) AndAlso item.Empresa.ToUpper = "UPS" Then
                    UPSValido = True
                End If
                If Not String.IsNullOrEmpty(item.Empresa) AndAlso item.Empresa.ToUpper = "ENVIA" AndAlso String.IsNullOrEmpty(umUtilizador.AgenciaEnvialia) Then
                    Throw New Exception("Falta configurar a agência Enviália.")
                End If
            Next
        End If

        ' UPS credentials and the customs account are required only when a UPS service was found.
        ' Clients without one may leave them empty.
        If UPSValido Then
            ' All four values must be non-empty. ContaTerceiros is checked alongside the three UPS
            ' fields, and any single empty one throws.
            If String.IsNullOrEmpty(umUtilizador.UPS_Conta) OrElse String.IsNullOrEmpty(umUtilizador.ContaTerceiros) OrElse String.IsNullOrEmpty(umUtilizador.UPS_User) OrElse String.IsNullOrEmpty(umUtilizador.UPS_Pass) Then
                Throw New Exception("Falta configurar a conta UPS.")
            End If

            ' When the value is 2, any customs account is dropped; every other value requires one.
            ' Example: value 1 with an empty account throws, while value 2 with an account filled
            ' saves it as Nothing.
            If (umUtilizador.PagamentoDespesasAlfandegarias = 2) Then
                umUtilizador.PagamentoDespesasAlfandegariasConta = Nothing
            ElseIf String.IsNullOrEmpty(umUtilizador.PagamentoDespesasAlfandegariasConta) Then
                Throw New Exception("Tem de especificar a conta para o pagamento das taxas alfandegárias.")
            End If
        End If

        ' Each pickup day is checked in turn. The first invalid one throws out of the ForEach
        ' lambda and aborts the whole validation. The day name in the message comes from the
        ' eDiasRecolha enum via Enum.GetName.
        If Not umUtilizador.DiasRecolha Is Nothing Then
            umUtilizador.DiasRecolha.ForEach(
                Sub(x)
                    ' Rules, in order: the main window must not end before it starts, the
                    ' alternative window needs both ends or neither, it must not end before it
                    ' starts, and it may not begin strictly inside or before the main window.
                    ' Example with main 09:00–12:00: alternative 14:00–17:00 passes, 10:00–11:00
                    ' or 08:00–08:30 throws, and 12:00–13:00 passes because the comparisons are
                    ' strict.
                    If x.DataInicial > x.DataFinal Then
                        Throw New Exception($"{[Enum].GetName(GetType(eDiasRecolha), x.Dia)}: Horário inválido")
                    ElseIf (x.DataInicial2 IsNot Nothing AndAlso x.DataFinal2 Is Nothing) OrElse (x.DataInicial2 Is Nothing AndAlso x.DataFinal2 IsNot Nothing) Then
                        Throw New Exception($"{[Enum].GetName(GetType(eDiasRecolha), x.Dia)}: Horário alternativo inválido")
                    ElseIf Not x.DataInicial2 Is Nothing AndAlso Not x.DataFinal2 Is Nothing AndAlso x.DataInicial2 > x.DataFinal2 Then
                        Throw New Exception($"{[Enum].GetName(GetType(eDiasRecolha), x.Dia)}: Horário alternativo inválido")
                    ElseIf x.DataInicial2.HasValue AndAlso ((x.DataInicial2 > x.DataInicial AndAlso x.DataInicial2 < x.DataFinal) OrElse x.DataInicial2 < x.DataInicial) Then
                        Throw New Exception($"{[Enum].GetName(GetType(eDiasRecolha), x.Dia)}: Horário alternativo inválido")
                    End If
                End Sub)
        End If

        ' A suspended account must carry a reason. An active one may have any reason or none.
        If umUtilizador.ContaSuspensa AndAlso String.IsNullOrEmpty(umUtilizador.MotivoSuspensao) Then
            Throw New Exception("Tem de especificar o motivo da suspensão.")
        End If

        ' The template and the recipient list for PackingList validation mail must be set
        ' together. One without the other throws; both empty or both filled pass.
        If String.IsNullOrEmpty(umUtilizador.LogisticaModeloEmailValidacaoPackingList) AndAlso Not String.IsNullOrEmpty(umUtilizador.EmailsValidacaoPackingList) Then
            Throw New Exception("Tem de especificar o modelo para o envio de mail de validação de PackingList.")
        End If

        If Not String.IsNullOrEmpty(umUtilizador.LogisticaModeloEmailValidacaoPackingList) AndAlso String.IsNullOrEmpty(umUtilizador.EmailsValidacaoPackingList) Then
            Throw New Exception("Tem de especificar os email para o envio da validação de PackingList.")
        End If
    End Sub

    ''' <summary>
    ''' Validation runs first, so a rejected record never reaches the DAL. The record stored is the
    ''' one Validar may have adjusted.
    ''' </summary>
    Public Shared Sub Inserir(ByVal umUtilizador As clsUtilizadores)
        Validar(umUtilizador)
        adp_aux = dalUtilizadores.GetInstance
        adp_aux.Inserir(umUtilizador)
    End Sub

    ''' <summary>
    ''' No checks are made here. Whatever dalUtilizadores.Eliminar does with an unknown or empty
    ''' username decides the outcome.
    ''' </summary>
    Public Shared Sub Eliminar(ByVal Username As String)
        adp_aux = dalUtilizadores.GetInstance
        adp_aux.Eliminar(Username)
    End Sub

    ''' <summary>
    ''' Same validation as Inserir. Operador is only forwarded to the DAL.
    ''' </summary>
    Public Shared Sub Alterar(ByVal umUtilizador As clsUtilizadores, ByVal Operador As String)
        Validar(umUtilizador)
        adp_aux = dalUtilizadores.GetInstance
        adp_aux.Alterar(umUtilizador, Operador)
    End Sub

    Public Shared Function Lista() As List(Of clsUtilizadores)
        adp_aux = dalUtilizadores.GetInstance
        Return adp_aux.Lista()
    End Function

    Public Shared Function Ficha(ByVal Username As String) As clsUtilizadores
        adp_aux = dalUtilizadores.GetInstance
        Return adp_aux.Ficha(Username)
    End Function

    ''' <summary>
    ''' Checks run in this order, so with all three empty the message reported is the one about the
    ''' old password. The result is True only when the DAL returns a positive number. Zero or less
    ''' gives False rather than an exception, so callers must test the return value.
    ''' </summary>
    Public Shared Function Alterar_Password(ByVal Utilizador As String, ByVal Password_Antiga As String,
                                            ByVal Password_Nova As String) As Boolean
        If String.IsNullOrEmpty(Password_Antiga) Then
            Throw New Exception("Tem de especificar a password antiga!")
        ElseIf String.IsNullOrEmpty(Password_Nova) Then
            Throw New Exception("Tem de especificar a nova password!")
        ElseIf String.IsNullOrEmpty(Utilizador) Then
            Throw New Exception("Tem de especificar o código de utilizador!")
        End If

        If dalUtilizadores.GetInstance().Alterar_Password(Utilizador, Password_Antiga, Password_Nova) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Unlike Alterar_Password, there is no empty-value check and no old password here. The DAL
    ''' result is mapped to True only when positive.
    ''' </summary>
    Public Shared Function Reset_Password(ByVal Utilizador As String, ByVal Password_Nova As String) As Boolean
        adp_aux = dalUtilizadores.GetInstance()
        If adp_aux.Reset_Password(Utilizador, Password_Nova) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function Login(ByVal Utilizador As String, ByVal Password As String, Optional Aplicacao As String = "Sistema", Optional Versao As String = "1.0.0.0") As clsUtilizadores
        Return dalUtilizadores.GetInstance().Login(Utilizador, Password, Aplicacao, Versao)
    End Function

    ''' <summary>
    ''' Runs the same DAL login as Login, then strips the returned object before it leaves this
    ''' layer. UPS credentials, the Enviália agency and the billing account become Nothing, and the
    ''' fuel, cash-on-delivery and insurance discounts become 0. A failed login (Nothing) is
    ''' returned untouched.
    ''' </summary>
    Public Shared Function LoginExterno(ByVal Utilizador As String, ByVal Password As String, Optional Aplicacao As String = "Sistema", Optional Versao As String = "1.0.0.0") As clsUtilizadores
        adp_aux = dalUtilizadores.GetInstance()
        Dim u As clsUtilizadores = adp_aux.Login(Utilizador, Password, Aplicacao, Versao)
        If Not u Is Nothing Then
            u.UPS_Conta = Nothing
            u.UPS_Pass = Nothing
            u.UPS_User = Nothing
            u.AgenciaEnvialia = Nothing
            u.Desconto_Taxa_Combustivel = 0
            u.Desconto_Contra_Reembolso_Nacional = 0
            u.Desconto_Contra_Reembolso_Internacional = 0
            u.Desconto_Seguro_Nacional = 0
            u.Desconto_Seguro_Internacional = 0
            u.Conta_Faturacao = Nothing
        End If

        Return u
    End Function

    ''' <summary>
    ''' Encodes the password as UTF-16 little-endian bytes and hashes them with SHA1. It returns the
    ''' 20-byte digest as uppercase hex pairs joined by hyphens, 59 characters in all, such as
    ''' "3A-0F-…". A Nothing password makes GetBytes throw.
    ''' </summary>
    Public Shared Function PasswordHash(ByVal password As String) As String
        Dim NewBytes As Byte() = (New System.Text.UnicodeEncoding).GetBytes(password)
        Dim HashValue As Byte() = System.Security.Cryptography.CryptoConfig.CreateFromName("SHA1").ComputeHash(NewBytes)
        Return System.BitConverter.ToString(HashValue)
    End Function

    Public Shared Function Pesquisa_Nome(ByVal Username As String) As clsSimples
        adp_aux = dalUtilizadores.GetInstance
        Return adp_aux.Pesquisa_Nome(Username)
    End Function

    Public Shared Function Pesquisa_Nome_Conta_Faturacao(ByVal Conta_Faturacao As String) As clsSimples
        adp_aux = dalUtilizadores.GetInstance
        Return adp_aux.Pesquisa_Nome_Conta_Faturacao(Conta_Faturacao)
    End Function

    ''' <summary>
    ''' Also used by DuplicarConta as the source of the record it copies.
    ''' </summary>
    Public Shared Function FichaCompleta(ByVal Username As String) As clsUtilizadores
        adp_aux = dalUtilizadores.GetInstance()
        Return adp_aux.FichaCompleta(Username)
    End Function

    ''' <summary>
    ''' The DAL call creates the registration and returns the generated password, which is then
    ''' mailed. If sending fails, Enviar_Email throws after the DAL call has already run, so the
    ''' registration is not undone here. The exception text carries the code and password for the
    ''' operator to pass on.
    ''' </summary>
    Public Shared Sub RegistarPedidoCliente(ByVal IDRegisto As String, ByVal codigo As String, ByVal email As String, ByVal Filial As String, ByVal Nome As String, ByVal Operador As String)
        adp_aux = dalUtilizadores.GetInstance
        Dim password As String = adp_aux.RegistarPedidoCliente(IDRegisto, codigo, Filial)
        Enviar_Email(codigo, password, email, Nome, Operador)
    End Sub

    ''' <summary>
    ''' Builds an HTML welcome body with br line breaks, embedding the client code and password. It
    ''' sends the body to the single address given, with Operador recorded on the message. Any
    ''' failure, in building or sending, is rethrown as a new exception whose message includes the
    ''' credentials and the original error text.
    ''' </summary>
    Private Shared Sub Enviar_Email(ByVal codigo As String, ByVal password As String, ByVal email As String, ByVal Nome As String, ByVal Operador As String)
        Try
            Dim Texto As String = ""
            Texto &= "Estimado Cliente " & Nome & "<br />"
            Texto &= "<br />"
            Texto &= "Bem vindo ao Grupo BRAROTRA,<br />"
            Texto &= "<br />"
            Texto &= "Endereçamos desde já o nosso agradecimento pela oportunidade de parceria estabelecida.<br />"
            Texto &= "<br />"
            Texto &= "Em seguida passamos a apresentar os códigos de acesso à nossa plataforma WEB , www.brarotra.example onde poderá criar as suas expedições, bem como acompanhar o estado das suas mercadorias.<br />"
            Texto &= "<br />"
            Texto &= "Para aceder á sua área reservada , terá de introduzir o seu código de identificação do utilizador e password: <br />"
            Texto &= "<br />"
            ' vbTab is ordinary whitespace in HTML and collapses when rendered, so these lines
            ' show no visible indent.
            Texto &= vbTab & "Código: " & codigo & "<br />"
            Texto &= vbTab & "Password: " & password & "<br />"
            Texto &= "<br />"
            Texto &= "Aproveitamos também para a apresentar os contatos gerais de forma a vos auxiliar nas expedições:<br />"
            Texto &= "<br />"
            Texto &= "Email : geral@brarotra.example<br />"
            Texto &= "Telefone : 200 000 000<br />"
            Texto &= "<br />"
            Texto &= "Para informações de outros departamentos por favor consulte o nosso site www.brarotra.example <br />"
            Texto &= "<br />"
            Texto &= "Obrigado e usufrua dos serviços BRAROTRA<br />"
            Texto &= "<br />"
            Texto &= "Ana Ribeiro<br />"
            Texto &= "(Presidente Administrativa do Grupo BRAROTRA)<br />"

            Dim mail As New Classes.Email
            mail.Assunto = "Confirmação de Registo"
            mail.Texto = Texto
            mail.Operador = Operador
            mail.ToList = New List(Of String)
            mail.ToList.Add(email)

            Emails.Enviar(mail)
        Catch ex As Exception
            Throw New Exception("Ocorreu um erro ao enviar o email é necessário informar o cliente o seu código é: " & codigo & " e a password é " & password & "." & vbCrLf & ex.Message)
        End Try
    End Sub

    Public Shared Function ListaClientesFilia(ByVal Filial As String) As List(Of String)
        Return dalUtilizadores.GetInstance().ListaClientesFilia(Filial)
    End Function

    Public Shared Function getHistoricoCartasPorte(Cliente As String, DataInicial As Date, DataFinal As Date) As DataTable
        Return dalUtilizadores.GetInstance().getHistoricoCartasPorte(Cliente, DataInicial, DataFinal)
    End Function

    ''' <summary>
    ''' Same filters as getHistoricoCartasPorte, but the DAL returns typed CartaPorteHistorico items
    ''' instead of a DataTable.
    ''' </summary>
    Public Shared Function getHistoricoCartasPorte2(Cliente As String, DataInicial As Date, DataFinal As Date) As List(Of Classes.CartaPorteHistorico)
        Return dalUtilizadores.GetInstance().getHistoricoCartasPorte2(Cliente, DataInicial, DataFinal)
    End Function

    Public Shared Function verSeAcessoNegadoCE(Utilizador As String) As Boolean
        Return dalUtilizadores.GetInstance().verSeAcessoNegadoCE(Utilizador)
    End Function

    Public Shared Function getTermosAtivos(ByVal Cliente As String) As Classes.Termo
        Return dalUtilizadores.GetInstance().getTermosAtivos(Cliente)
    End Function

    Public Shared Sub AceitarTermos(ByVal Cliente As String)
        dalUtilizadores.GetInstance.AceitarTermos(Cliente)
    End Sub

    Public Shared Function getCarregarAvisoExtendAreaUtilizador(ByVal Codigo_Postal As String, ByVal PaisOrigem As String, ByVal Localidade As String) As List(Of String)
        Return dalUtilizadores.GetInstance.getCarregarAvisoExtendAreaUtilizador(Codigo_Postal, PaisOrigem, Localidade)
    End Function

    ''' <summary>
    ''' Checks the required contact fields in a fixed order and throws on the first empty one, so
    ''' each call reports only one missing field. The DAL runs its own check only after all eight
    ''' pass.
    ''' </summary>
    Public Shared Sub ValidarFicha(ByVal Ficha As clsUtilizadores)
        If String.IsNullOrEmpty(Ficha.Nome) Then
            Throw New Exception("Tem de preencher o nome.")
        End If

        If String.IsNullOrEmpty(Ficha.Contacto) Then
            Throw New Exception("Tem de preencher o contacto.")
        End If

        If String.IsNullOrEmpty(Ficha.Telefone) Then
            Throw New Exception("Tem de preencher o telefone.")
        End If

        If String.IsNullOrEmpty(Ficha.Morada) Then
            Throw New Exception("Tem de preencher o morada.")
        End If

        If String.IsNullOrEmpty(Ficha.Pais) Then
            Throw New Exception("Tem de preencher o país.")
        End If

        If String.IsNullOrEmpty(Ficha.Codigo_Postal) Then
            Throw New Exception("Tem de preencher o código postal.")
        End If

        If String.IsNullOrEmpty(Ficha.Localidade) Then
            Throw New Exception("Tem de preencher o localidade.")
        End If

        If String.IsNullOrEmpty(Ficha.Email) Then
            Throw New Exception("Tem de preencher o email.")
        End If

        dalUtilizadores.GetInstance.ValidarFicha(Ficha)
    End Sub

    ''' <summary>
    ''' Copies a full account under a new username. The source is loaded with FichaCompleta, renamed
    ''' and inserted through Inserir, so it must pass Validar as that method stands, and Validar may
    ''' alter it. If FichaCompleta returns Nothing, setting Username throws. The returned object is
    ''' the one that was inserted.
    ''' </summary>
    Public Shared Function DuplicarConta(ByVal Origem As String, ByVal Destino As String, ByVal copiaAgenda As Boolean) As clsUtilizadores
        Dim user = FichaCompleta(Origem)
        user.Username = Destino

        Inserir(user)

        ' The agenda is copied only after the insert succeeded. A failed insert throws before any
        ' agenda rows are touched.
        If copiaAgenda Then
            CopiarAgenda(Origem, Destino)
        End If

        Return user
    End Function

    Public Shared Sub CopiarAgenda(ByVal Origem As String, ByVal Destino As String)
        dalUtilizadores.GetInstance.CopiarAgenda(Origem, Destino)
    End Sub

    Public Shared Function getFaturacaoConsolidadeUsers() As List(Of String)
        Return dalUtilizadores.GetInstance.getFaturacaoConsolidadeUsers()
    End Function

    Public Shared Function ListaSimplesCargo(Cargo As String, Filial As String) As List(Of clsSimples)
        Return dalUtilizadores.GetInstance.ListaSimplesCargo(Cargo, Filial)
    End Function

    Public Shared Function getTabelas(ByVal Codigo As String) As List(Of ClienteServicoPrecos)
        Return dalUtilizadores.GetInstance.getTabelas(Codigo)
    End Function

    Public Shared Sub EliminarTabelas(ByVal Codigo As String, ByVal Servico As String, ByVal Operador As String)
        dalUtilizadores.GetInstance.EliminarTabelas(Codigo, Servico, Operador)
    End Sub

    Public Shared Function getAlertaAtivo(ByVal Cliente As String) As Classes.Alerta
        Return dalUtilizadores.GetInstance().getAlertaAtivo(Cliente)
    End Function

    Public Shared Sub AceitarAlerta(ByVal Cliente As String)
        dalUtilizadores.GetInstance.AceitarAlerta(Cliente)
    End Sub

    Public Shared Sub GravarNotas(ByVal Codigo As String, ByVal Notas As String, ByVal Operador As String)
        dalUtilizadores.GetInstance.GravarNotas(Codigo, Notas, Operador)
    End Sub

    Public Shared Sub AlterarUtilizadorHoraLimiteRecolha(ByVal Utilizador As String, ByVal HoraLimiteRecolha As Date, ByVal Operador As String)
        dalUtilizadores.GetInstance.AlterarUtilizadorHoraLimiteRecolha(Utilizador, HoraLimiteRecolha, Operador)
    End Sub

    Public Shared Function listaClientesSimples() As List(Of clsSimples)
        Return dalUtilizadores.GetInstance().listaClientesSimples()
    End Function

    Public Shared Function PesquisaClientesNome(ByVal nome As String) As List(Of clsSimples)
        Return dalUtilizadores.GetInstance().PesquisaClientesNome(nome)
    End Function

    ''' <summary>
    ''' Computes the quote values only. EnviarPedirCotacao formats and mails a request together with
    ''' a list of such values.
    ''' </summary>
    Public Shared Function PedirCotacao(ByVal umPedido As Classes.PedidoCotacao) As List(Of Classes.CotacaoValor)
        Return dalUtilizadores.GetInstance.PedirCotacao(umPedido)
    End Function

    ''' <summary>
    ''' Checks its arguments in the order email, request, quotes. It then builds an HTML body of
    ''' four tables: route, chosen options, goods and quote lines. It reads UtilizadorAtual for
    ''' operator, reply-to and copy address, so a current user must be set before calling.
    ''' </summary>
    Public Shared Sub EnviarPedirCotacao(ByVal umPedido As Classes.PedidoCotacao, ByVal Cotacoes As List(Of Classes.CotacaoValor), ByVal Email As String)
        If String.IsNullOrEmpty(Email) Then
            Throw New Exception("Tem de indicar o email para onde de ser enviada a cotação.")
        End If

        If umPedido Is Nothing Then
            Throw New Exception("Tem de indicar os dados do pedido de cotação.")
        End If

        If Cotacoes Is Nothing Then
            Throw New Exception("Tem de indicar os valores da cotação.")
        End If

        Dim Mail As New Classes.Email
        ' The current user receives a copy and any replies. The address passed in Email is the
        ' only To recipient.
        Mail.Operador = UtilizadorAtual.Username
        Mail.ReplyTo = UtilizadorAtual.Email
        Mail.ToList = New List(Of String)({Email})
        Mail.CCList = New List(Of String)({UtilizadorAtual.Email})
        Mail.Assunto = "Pedido de Cotação"

        Dim StrBuilderText As New StringBuilder

        StrBuilderText.AppendLine("<style>")
        StrBuilderText.AppendLine("table, td, th, caption {")
        StrBuilderText.AppendLine("  border: 1px solid black;")
        StrBuilderText.AppendLine("}")
        StrBuilderText.AppendLine("")
        StrBuilderText.AppendLine("table {")
        StrBuilderText.AppendLine("  border-collapse: collapse;")
        StrBuilderText.AppendLine("  width: 700px;")
        StrBuilderText.AppendLine("  margin-top:20px")
        StrBuilderText.AppendLine("}")
        StrBuilderText.AppendLine("")
        StrBuilderText.AppendLine("</style>")
        StrBuilderText.AppendLine("<table>")
        StrBuilderText.AppendLine("    <caption><strong>Origem/Destino</strong></caption>")
        StrBuilderText.AppendLine("    <thead>")
        StrBuilderText.AppendLine("        <tr>")
        StrBuilderText.AppendLine("            <th></th>")
        StrBuilderText.AppendLine("            <th>País</th>")
        StrBuilderText.AppendLine("            <th>Código Postal</th>")
        StrBuilderText.AppendLine("            <th>Localidade</th>")
        StrBuilderText.AppendLine("        </tr>")
        StrBuilderText.AppendLine("    </thead>")
        StrBuilderText.AppendLine("    <tbody>")
        StrBuilderText.AppendLine("        <tr>")
        StrBuilderText.AppendLine("            <td>")
        StrBuilderText.AppendLine("                <strong>Origem</strong>")
        StrBuilderText.AppendLine("            </td>")
        StrBuilderText.AppendLine("            <td>" & umPedido.PaisOrigemNome)
        StrBuilderText.AppendLine("            </td>")
        StrBuilderText.AppendLine("            <td>" & umPedido.CodigoPostalOrigem)
        StrBuilderText.AppendLine("            </td>")
        StrBuilderText.AppendLine("            <td>" & umPedido.LocalidadeOrigem)
        StrBuilderText.AppendLine("            </td>")
        StrBuilderText.AppendLine("        </tr>")
        StrBuilderText.AppendLine("        <tr>")
        StrBuilderText.AppendLine("            <td>")
        StrBuilderText.AppendLine("                <strong>Destino</strong>")
        StrBuilderText.AppendLine("            </td>")
        StrBuilderText.AppendLine("            <td>" & umPedido.PaisDestinoNome)
        StrBuilderText.AppendLine("            </td>")
        StrBuilderText.AppendLine("            <td>" & umPedido.CodigoPostalDestino)
        StrBuilderText.AppendLine("            </td>")
        StrBuilderText.AppendLine("            <td>" & umPedido.LocalidadeDestino)
        StrBuilderText.AppendLine("            </td>")
        StrBuilderText.AppendLine("        </tr>")
        StrBuilderText.AppendLine("    </tbody>")
        StrBuilderText.AppendLine("</table>")
        StrBuilderText.AppendLine("")
        StrBuilderText.AppendLine("<table>")
        StrBuilderText.AppendLine("    <caption><strong>Opções Pedidas</strong></caption>")
        StrBuilderText.AppendLine("    <tbody>")
        StrBuilderText.AppendLine("        <tr>")
        StrBuilderText.AppendLine("            <td>")
        StrBuilderText.AppendLine("                <strong>Tipo de Volume</strong>")
        StrBuilderText.AppendLine("            </td>")
        StrBuilderText.AppendLine("            <td style=""width:  50%"">" & umPedido.TipoPacoteNome & "")
        StrBuilderText.AppendLine("            </td>")
        StrBuilderText.AppendLine("        </tr>")

        ' Option rows are appended only for flags that are set. With no options, the table still
        ' holds the volume type row.
        If umPedido.COD Then
            StrBuilderText.AppendLine("        <tr>")
            StrBuilderText.AppendLine("            <td>")
            StrBuilderText.AppendLine("                <strong>Cobrança</strong>")
            StrBuilderText.AppendLine("            </td>")
            ' Amounts are concatenated with a euro sign using default string conversion, so their
            ' number format follows the current culture.
            StrBuilderText.AppendLine("            <td>" & umPedido.CODValor & "€")
            StrBuilderText.AppendLine("            </td>")
            StrBuilderText.AppendLine("        </tr>")
        End If

        If umPedido.Seguro Then
            StrBuilderText.AppendLine("        <tr>")
            StrBuilderText.AppendLine("            <td>")
            StrBuilderText.AppendLine("                <strong>Seguro</strong>")
            StrBuilderText.AppendLine("            </td>")
            StrBuilderText.AppendLine("            <td>" & umPedido.SeguroValor & "€")
            StrBuilderText.AppendLine("            </td>")
            StrBuilderText.AppendLine("        </tr>")
        End If

        If umPedido.DAC Then
            StrBuilderText.AppendLine("        <tr>")
            StrBuilderText.AppendLine("            <td colspan=""2"">")
            StrBuilderText.AppendLine("                <strong>Retorno de Documento assinado</strong>")
            StrBuilderText.AppendLine("            </td>")
            StrBuilderText.AppendLine("        </tr>")
        End If

        If umPedido.EntregaParticulares Then
            StrBuilderText.AppendLine("        <tr>")
            StrBuilderText.AppendLine("            <td colspan=""2"">")
            StrBuilderText.AppendLine("                <strong>Entrega em Particulares</strong>")
            StrBuilderText.AppendLine("            </td>")
            StrBuilderText.AppendLine("        </tr>")
        End If

        If umPedido.SaidaSabado Then
            StrBuilderText.AppendLine("        <tr>")
            StrBuilderText.AppendLine("            <td colspan=""2"">")
            StrBuilderText.AppendLine("                <strong>Saída ao Sábado</strong>")
            StrBuilderText.AppendLine("            </td>")
            StrBuilderText.AppendLine("        </tr>")
        End If

        If umPedido.EntregaSabado Then
            StrBuilderText.AppendLine("         <tr>")
            StrBuilderText.AppendLine("            <td colspan=""2"">")
            StrBuilderText.AppendLine("                <strong>Entrega ao Sábado</strong>")
            StrBuilderText.AppendLine("            </td>")
            StrBuilderText.AppendLine("        </tr>")
        End If

        StrBuilderText.AppendLine("    </tbody>")
        StrBuilderText.AppendLine("</table>")
        StrBuilderText.AppendLine("")
        StrBuilderText.AppendLine("<table>")
        StrBuilderText.AppendLine("    <caption><strong>Mercadoria</strong></caption>")
        StrBuilderText.AppendLine("    <thead>")
        StrBuilderText.AppendLine("        <tr>")
        StrBuilderText.AppendLine("            <th>N.º Vol.</th>")
        StrBuilderText.AppendLine("            <th>Peso/Vol.(kg)</th>")
        StrBuilderText.AppendLine("            <th>Peso T.(kg)</th>")
        StrBuilderText.AppendLine("            <th>Comp./Vol.(cm)</th>")
        StrBuilderText.AppendLine("            <th>Larg./Vol.(cm)</th>")
        StrBuilderText.AppendLine("            <th>Alt./Vol.(cm)</th>")
        StrBuilderText.AppendLine("        </tr>")
        StrBuilderText.AppendLine("    </thead>")
        StrBuilderText.AppendLine("    <tbody>")
        StrBuilderText.AppendLine("        <tr>")
        StrBuilderText.AppendLine("            <td>" & umPedido.Volumes & "</td>")
        StrBuilderText.AppendLine("            <td>" & umPedido.Peso.ToString("0.00") & "</td>")
        ' Total weight is per-volume weight times volume count: 3 volumes of 2.5 kg give 7.50. The
        ' custom format "0.00" rounds to two places and uses the current culture's decimal
        ' separator.
        StrBuilderText.AppendLine("            <td>" & (umPedido.Peso * umPedido.Volumes).ToString("0.00") & "</td>")
        StrBuilderText.AppendLine("            <td>" & umPedido.Comprimento & "</td>")
        StrBuilderText.AppendLine("            <td>" & umPedido.Largura & "</td>")
        StrBuilderText.AppendLine("            <td>" & umPedido.Altura & "</td>")
        StrBuilderText.AppendLine("        </tr>")
        StrBuilderText.AppendLine("    </tbody>")
        StrBuilderText.AppendLine("</table>")
        StrBuilderText.AppendLine("")
        StrBuilderText.AppendLine("")
        StrBuilderText.AppendLine("<table>")
        StrBuilderText.AppendLine("    <caption><strong>Cotação</strong></caption>")
        StrBuilderText.AppendLine("    <thead>")
        StrBuilderText.AppendLine("        <tr>")
        StrBuilderText.AppendLine("            <th></th>")
        StrBuilderText.AppendLine("            <th>Serviço</th>")
        StrBuilderText.AppendLine("            <th>M.F.</th>")
        StrBuilderText.AppendLine("            <th>Valor Frete</th>")
        StrBuilderText.AppendLine("            <th>Taxa Comb.</th>")
        StrBuilderText.AppendLine("            <th>V.F. + Taxa</th>")
        StrBuilderText.AppendLine("            <th>V. Total</th>")
        StrBuilderText.AppendLine("            <th>Erros</th>")
        StrBuilderText.AppendLine("        </tr>")
        StrBuilderText.AppendLine("    </thead>")
        StrBuilderText.AppendLine("    <tbody>")

        ' One row per quote line. An empty list leaves the table with only its header.
        For Each item In Cotacoes
            StrBuilderText.AppendLine("        <tr>")
            StrBuilderText.AppendLine("            <th>" & item.TabelaGeral & "</th>")
            StrBuilderText.AppendLine("            <th>" & item.Servico & "</th>")
            StrBuilderText.AppendLine("            <th>" & item.ModoFaturacao & "</th>")
            StrBuilderText.AppendLine("            <th>" & item.Valor & "</th>")
            StrBuilderText.AppendLine("            <th>" & item.TaxaCombustivel & "</th>")
            StrBuilderText.AppendLine("            <th>" & item.ValorFinal & "</th>")
            StrBuilderText.AppendLine("            <th>" & item.ValorTotal & "</th>")
            StrBuilderText.AppendLine("            <th>" & item.Erros & "</th>")
            StrBuilderText.AppendLine("        </tr>")
            ' Extra costs get a nested table inside a cell that spans the row. Colspan 8 matches
            ' the eight columns of the quote header. An Extras list that is Nothing or empty skips
            ' it.
            If item.Extras IsNot Nothing AndAlso item.Extras.Count > 0 Then
                StrBuilderText.AppendLine("        <tr>")
                StrBuilderText.AppendLine("            <th colspan=""8"" style=""text-align: center"">")
                StrBuilderText.AppendLine("                <table style=""margin-top: 0px"">")
                StrBuilderText.AppendLine("                    <caption>Custos Adiconais</caption>")
                StrBuilderText.AppendLine("                    <thead>")
                StrBuilderText.AppendLine("                        <tr>")
                StrBuilderText.AppendLine("                            <th>")
                StrBuilderText.AppendLine("                                Custo")
                StrBuilderText.AppendLine("                            </th>")
                StrBuilderText.AppendLine("                            <th>")
                StrBuilderText.AppendLine("                                Valor")
                StrBuilderText.AppendLine("                            </th>")
                StrBuilderText.AppendLine("                        </tr>")
                StrBuilderText.AppendLine("                    </thead>")
                StrBuilderText.AppendLine("                    <tbody>")

                For Each extra In item.Extras
                    StrBuilderText.AppendLine("                        <tr>")
                    StrBuilderText.AppendLine("                            <td>")
                    StrBuilderText.AppendLine("                                " & extra.Descricao)
                    StrBuilderText.AppendLine("                            </td>")
                    StrBuilderText.AppendLine("                            <td>")
                    StrBuilderText.AppendLine("                                " & extra.ValorFinal & "€")
                    StrBuilderText.AppendLine("                            </td>")
                    StrBuilderText.AppendLine("                        </tr>")
                Next
                StrBuilderText.AppendLine("                    </tbody>")
                StrBuilderText.AppendLine("                </table>")
                StrBuilderText.AppendLine("            </th>")
                StrBuilderText.AppendLine("        </tr>")
            End If
        Next

        StrBuilderText.AppendLine("    </tbody>")
        StrBuilderText.AppendLine("</table>")
        ' These footnotes are fixed text appended after the tables, whatever the quote contents.
        StrBuilderText.AppendLine("<div>* Valor calculado à tabela geral.</div>")
        StrBuilderText.AppendLine("<div>** Aos valores apresentados acresce o IVA à taxa em vigor.</div>")

        Mail.Texto = StrBuilderText.ToString

        ' Sending is done by Emails.Enviar. Any failure propagates to the caller, since this
        ' method has no Try.
        Emails.Enviar(Mail)
    End Sub

    Public Shared Function getTermosEAlertaAtivos(ByVal Cliente As String) As List(Of Classes.TermoEAlerta)
        Return dalUtilizadores.GetInstance().getTermosEAlertaAtivos(Cliente)
    End Function

    Public Shared Sub AceitarTermoEAlerta(ByVal Cliente As String, ByVal Versao As String)
        dalUtilizadores.GetInstance.AceitarTermoEAlerta(Cliente, Versao)
    End Sub

    ''' <summary>
    ''' PDF generation goes to Gerar rather than the DAL. The record passed in is handed over
    ''' unchanged.
    ''' </summary>
    Public Shared Function GerarAceitacaoTermosEAlertas(ByVal umRegisto As Classes.UtilizadorTermoEAlerta) As Classes.EtiquetaPDFReturn
        Return Gerar.GerarAceitacaoTermosEAlertas(umRegisto)
    End Function

    Public Shared Sub RegistarResposta(ByVal Cliente As String, ByVal Resposta As String)
        dalUtilizadores.GetInstance.RegistoResposta(Cliente, Resposta)
    End Sub

    Public Shared Function GetSeClienteResposta(ByVal Cliente As String) As List(Of Classes.RespostaInquerito)
        Return dalUtilizadores.GetInstance().GetSeClienteResposta(Cliente)
    End Function

    ''' <summary>
    ''' Returns a DataTable like getHistoricoCartasPorte. Filtering by client and date range is left
    ''' to the DAL.
    ''' </summary>
    Public Shared Function getHistoricoRecolhas(Cliente As String, DataInicial As Date, DataFinal As Date) As DataTable
        Return dalUtilizadores.GetInstance().getHistoricoRecolhas(Cliente, DataInicial, DataFinal)
    End Function

    Public Shared Function getPermissoesSistema() As List(Of Classes.PermissaoSistema)
        Return dalUtilizadores.GetInstance.getPermissoesSistema()
    End Function

    ''' <summary>
    ''' True only when a current user is set, its permission list is not Nothing, and some entry has
    ''' the given number. Example: with permissions {3, 7}, asking for 7 gives True and asking for 5
    ''' gives False. With no current user the result is False rather than an exception.
    ''' </summary>
    Public Shared Function TemPermisssao(ByVal Permissao As Integer) As Boolean
        Return UtilizadorAtual IsNot Nothing AndAlso UtilizadorAtual.Permissoes IsNot Nothing AndAlso UtilizadorAtual.Permissoes.Where(Function(x) x.Permissao = Permissao).FirstOrDefault IsNot Nothing
    End Function

End Class
