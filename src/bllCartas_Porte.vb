' Checks and normalises a consignment note (carta de porte) before it is stored, and can swap its
' service for an internal one. Validar_Carta_Porte checks the note's fields. It also fills in
' derived values: the note type, the package numbers, the total weight and the defaults.
' ValidarCartaPorteServico and ValidarCartaPortePacotes then match the note against its
' Servico_Ficha, so that record must be loaded before either is called. The postal-code converters
' look the sender or recipient up in cached internal postal-code lists. Every method reports
' failure by throwing an Exception whose message holds one or more lines of text for the user.
Imports Classes
Imports Transportes.Global.Common
Imports System.Data.SqlClient
Imports Integration.Correos
Imports Integration.Fornecedores.Envialia
Imports Integration.Fornecedores.Envialia.Classes.ImprimirEtiquetas
Imports Integration.Fornecedores.Envialia.Classes.Magnus
Imports Integration.Fornecedores.Envialia.Classes.ServicioRest
Imports Integration.Fornecedores.Envialia.Classes.SocketProviders
Imports Integration.Fornecedores.CTTExpresso.Classes.AgregacaoDepositada
Imports Integration.Fornecedores.Envialia.Classes.Clientes
Imports Integration.Fornecedores.Correos.ws.Identificador
Imports System.IO.Path
Imports Transportes.abstractTransportes
Imports System.Globalization.CultureInfo
Imports System.Math
Partial Public Class bllCartas_Porte
    Inherits bllBase

    Private Shared adp_aux As DAL.dalCartas_Porte
    Private Shared _ServicoInterno As String
    Public Shared Property ContasUPS As List(Of clsContaTerceiros)
    Public Shared Property VolumetriaServico As Decimal

    ''' <summary>
    ''' Reads the "ServicoInterno" configuration entry on the first call and keeps its value in the
    ''' shared field for all later callers. It throws when the entry does not exist. A value that is
    ''' still empty is fetched again on every call, because the cache test uses IsNullOrEmpty.
    ''' </summary>
    Private Shared Function ServicoInterno() As String
        If (String.IsNullOrEmpty(_ServicoInterno)) Then
            Dim configServicoInterno = bllConfiguracao.Ficha("ServicoInterno")
            If (configServicoInterno Is Nothing) Then
                Throw New Exception("Falta definir o serviço interno.")
            Else
                _ServicoInterno = configServicoInterno.Valor
            End If
        End If
        Return _ServicoInterno
    End Function

    ''' <summary>
    ''' Appends each problem found to Erro and throws them all together at the end as one exception,
    ''' so the caller sees every error at once. The one exception to this is a missing Tipo_Pacote,
    ''' which throws straight away. The method also changes the note: it sets the type, the state,
    ''' the totals and the package numbers, and it clears fields that do not apply.
    ''' </summary>
    Public Shared Function Validar_Carta_Porte(ByRef umaCarta_Porte As Classes.clsCartas_Porte) As Boolean
        Dim Erro As String = ""
        ' Counts the packages before a missing list is replaced by an empty one further down, so a
        ' Nothing list gives a count of 0.
        umaCarta_Porte.Total_Pacotes = If(umaCarta_Porte.Pacotes Is Nothing, 0, umaCarta_Porte.Pacotes.Count)

        'Validar remetente e destinatário - Paises
        If (umaCarta_Porte.PaisRemetente.ToUpper = "PT") AndAlso umaCarta_Porte.PaisDestinatario.ToUpper = "PT" Then
            umaCarta_Porte.Tipo = "N"c
        ElseIf umaCarta_Porte.PaisRemetente.ToUpper = "PT" OrElse
            umaCarta_Porte.PaisRemetente.ToUpper = umaCarta_Porte.PaisDestinatario.ToUpper Then
            umaCarta_Porte.Tipo = "E"c
        ElseIf umaCarta_Porte.PaisDestinatario.ToUpper = "PT" Then
            umaCarta_Porte.Tipo = "I"c
        End If

        ' The note is reset to "Aberta" every time it is validated, whatever its state was before.
        umaCarta_Porte.Estado = "Aberta"

        If umaCarta_Porte.Tipo = Nothing Then
            Erro &= "Pelo menos um dos endereços tem de ser em Portugal." & Environment.NewLine
        End If

        ' This must throw at once, because later checks call Tipo_Pacote.ToLower, which needs a
        ' value.
        If String.IsNullOrEmpty(umaCarta_Porte.Tipo_Pacote) Then
            Throw New Exception("Tem de especificar o tipo de pacote.")
        End If

        umaCarta_Porte.Total_Kgs = 0
        'Validar Pacotes


        If umaCarta_Porte.Pacotes Is Nothing Then umaCarta_Porte.Pacotes = New List(Of clsCP_Pacotes)


        ' The package counter gives the packages the numbers 1 to n in list order, so any
        ' Id_Pacote values already there are overwritten.
        Dim Id_Pacote As Short = 0
        ' Descricao works as a flag. It starts as "." and becomes "" once any package has no
        ' description, so a single missing description causes the error. With no packages the flag
        ' stays "." and only the "at least 1 package" error applies.
        Dim Descricao As String = "."

        For Each umPacote As clsCP_Pacotes In umaCarta_Porte.Pacotes
            Id_Pacote += 1
            umPacote.Id_Pacote = Id_Pacote
            ' Each weight is rounded to two decimals before it is added, so Total_Kgs is the sum
            ' of the rounded weights. For example, 1.234 and 2.345 are stored as 1.23 and 2.35
            ' (Math.Round rounds halves to even), giving 3.58.
            umPacote.Peso = Round(umPacote.Peso, 2)
            umaCarta_Porte.Total_Kgs += umPacote.Peso

            ' Every package takes the note's Tipo_Pacote, so a package type that differs from the
            ' note is overwritten.
            umPacote.Tipo_Pacote = umaCarta_Porte.Tipo_Pacote

            If String.IsNullOrEmpty(umPacote.Descricao) Then
                Descricao = ""
            End If
        Next

        If String.IsNullOrEmpty(Descricao) Then
            Erro &= "Tem de especificar a descrição da mercadoria." & Environment.NewLine
        End If

        ' Envelopes ("ltr") are allowed a total weight of zero, but the next checks limit them to
        ' one volume.
        If umaCarta_Porte.Total_Kgs <= 0 AndAlso umaCarta_Porte.Tipo_Pacote.ToLower <> "ltr" Then
            Erro &= "O peso da expedição tem de ser superior a 0." & Environment.NewLine
        End If
        If umaCarta_Porte.Pacotes.Count = 0 Then
            Erro = Erro & "Tem de ter pelo menos 1 pacote." & Environment.NewLine
        End If

        If umaCarta_Porte.Tipo_Pacote.ToLower = "ltr" AndAlso umaCarta_Porte.Pacotes.Count > 1 Then
            Erro = Erro & "No envio de envelopes só pode conter um 1 volume." & Environment.NewLine
        End If
        If umaCarta_Porte.Tipo_Destinatario = Nothing OrElse umaCarta_Porte.Tipo_Destinatario = "" Then
            umaCarta_Porte.Tipo_Destinatario = "E"c
        End If
        '-----Validar remetente
        If String.IsNullOrEmpty(umaCarta_Porte.NomeRemetente) Then
            Erro = Erro & "Tem de preencher o remetente." & Environment.NewLine
        End If
        If String.IsNullOrEmpty(umaCarta_Porte.Morada1Remetente) Then
            Erro = Erro & "Tem de preencher a morada na origem." & Environment.NewLine
        End If
        If String.IsNullOrEmpty(umaCarta_Porte.CodigoPostalRemetente) Then
            Erro = Erro & "Tem de preencher o código postal na origem." & Environment.NewLine
        End If
        If String.IsNullOrEmpty(umaCarta_Porte.CidadeRemetente) Then
            Erro = Erro & "Tem de preencher a cidade na origem." & Environment.NewLine
        End If

        If String.IsNullOrEmpty(umaCarta_Porte.PaisRemetente) Then
            Erro = Erro & "Tem de preencher o país na origem." & Environment.NewLine
        End If

        ' The sender email is trimmed first. It is rejected if EmailCleanInput would change it in
        ' any way, or if EmailsValid fails. Email is optional for the sender, but a non-empty
        ' value must pass both checks.
        If Not String.IsNullOrEmpty(umaCarta_Porte.EmailRemetente) Then
            umaCarta_Porte.EmailRemetente = umaCarta_Porte.EmailRemetente.TrimStart.TrimEnd
            If umaCarta_Porte.EmailRemetente <> ValidatorHelper.EmailCleanInput(umaCarta_Porte.EmailRemetente) _
                OrElse Not ValidatorHelper.EmailsValid(umaCarta_Porte.EmailRemetente) Then
                Erro = Erro & "O email do remetente é inválido" & Environment.NewLine
            End If
        End If
        ' The sender phone is optional and only has its spaces removed. The recipient phone below
        ' is required.
        If Not String.IsNullOrEmpty(umaCarta_Porte.TelefoneRemetente) Then
            umaCarta_Porte.TelefoneRemetente = umaCarta_Porte.TelefoneRemetente.Replace(" ", "")
        End If
        '-----Validar destinatário
        If String.IsNullOrEmpty(umaCarta_Porte.NomeDestinatario) Then
            Erro = Erro & "Tem de preencher o destinatário." & Environment.NewLine
        End If
        If String.IsNullOrEmpty(umaCarta_Porte.TelefoneDestinatario) Then
            Erro = Erro & "Tem de preencher o telefone do destinatário." & Environment.NewLine
        Else
            umaCarta_Porte.TelefoneDestinatario = umaCarta_Porte.TelefoneDestinatario.Replace(" ", "")

        End If
        If String.IsNullOrEmpty(umaCarta_Porte.Morada1Destinatario) Then
            Erro = Erro & "Tem de preencher a morada no destino." & Environment.NewLine
        End If

        If String.IsNullOrEmpty(umaCarta_Porte.CodigoPostalDestinatario) Then
            Erro = Erro & "Tem de preencher o código postal no destino." & Environment.NewLine
        End If

        If String.IsNullOrEmpty(umaCarta_Porte.CidadeDestinatario) Then
            Erro = Erro & "Tem de preencher a cidade no destino." & Environment.NewLine
        End If
        If String.IsNullOrEmpty(umaCarta_Porte.PaisDestinatario) Then
            Erro = Erro & "Tem de preencher o país no destino." & Environment.NewLine
        End If

        If Not String.IsNullOrEmpty(umaCarta_Porte.EmailDestinatario) Then
            umaCarta_Porte.EmailDestinatario = umaCarta_Porte.EmailDestinatario.TrimStart.TrimEnd

            'Validar email de destinatário
            If umaCarta_Porte.EmailDestinatario <> ValidatorHelper.EmailCleanInput(umaCarta_Porte.EmailDestinatario) _
                OrElse Not ValidatorHelper.EmailsValid(umaCarta_Porte.EmailDestinatario) Then
                Erro = Erro & "O email do destinário é inválido" & Environment.NewLine
            End If
        End If

        '--validar seguro
        If umaCarta_Porte.Seguro AndAlso umaCarta_Porte.Valor_Mercadoria <= 0 Then
            Erro = Erro & "Tem de definir o valor da mercadoria." & Environment.NewLine
        End If


        '------validação do servico
        If String.IsNullOrEmpty(umaCarta_Porte.Servico) Then
            Erro = Erro & "Tem de escolher o serviço." & Environment.NewLine
        End If

        If String.IsNullOrEmpty(umaCarta_Porte.Cliente) Then
            Erro = Erro & "Tem de escolher o cliente." & Environment.NewLine
        End If

        If String.IsNullOrEmpty(umaCarta_Porte.Utilizador) Then
            Erro = Erro & "Tem de escolher o utilizador." & Environment.NewLine
        End If

        ' A pickup note needs both Data_Recolha and DataRecolhaFinal, and neither may be earlier
        ' than today's date. Both checks add the same message, so a note with both dates wrong
        ' shows it twice.
        If umaCarta_Porte.CartaPorteRecolha AndAlso (Not umaCarta_Porte.Data_Recolha.HasValue OrElse umaCarta_Porte.Data_Recolha < Now.Date) Then
            Erro &= "Data de recolha inválida" & Environment.NewLine
        End If

        If umaCarta_Porte.CartaPorteRecolha AndAlso (Not umaCarta_Porte.DataRecolhaFinal.HasValue OrElse umaCarta_Porte.DataRecolhaFinal < Now.Date) Then
            Erro &= "Data de recolha inválida" & Environment.NewLine
        End If

        ' The country codes are compared exactly here, with no ToUpper, so only "US" and "CA"
        ' require a state. For any other value, including lower-case codes, the state is cleared.
        If umaCarta_Porte.PaisDestinatario <> "US" AndAlso umaCarta_Porte.PaisDestinatario <> "CA" Then
            umaCarta_Porte.USA_EstadoDestinatario = ""
        ElseIf String.IsNullOrEmpty(umaCarta_Porte.USA_EstadoDestinatario) Then
            Erro &= "Tem de escolher o estado de destino." & Environment.NewLine
        End If

        If umaCarta_Porte.PaisRemetente <> "US" AndAlso umaCarta_Porte.PaisRemetente <> "CA" Then
            umaCarta_Porte.USA_EstadoRemetente = ""
        ElseIf String.IsNullOrEmpty(umaCarta_Porte.USA_EstadoRemetente) Then
            Erro = Erro & "Tem de escolher o estado de envio." & Environment.NewLine
        End If

        ' Cash on delivery needs a non-zero Valor. Without cash on delivery, Valor is forced to 0
        ' so that no stale amount is kept.
        If umaCarta_Porte.Contra_Reembolso AndAlso umaCarta_Porte.Valor = 0 Then
            Erro = Erro & "Tem de especificar o valor do contra reembolso." & Environment.NewLine
        End If

        If Not umaCarta_Porte.Contra_Reembolso Then
            umaCarta_Porte.Valor = 0
        End If
        ' A note whose pickup has already been exported cannot be validated again.
        If umaCarta_Porte.Recolha_Exportada Then
            Erro = Erro & "A recolha já foi exportada." & Environment.NewLine
        End If

        If Not umaCarta_Porte.Seguro Then
            umaCarta_Porte.Valor_Mercadoria = 0
        End If

        ' A PT recipient whose postal code starts with "9", with service T21, has its service
        ' replaced by "NilhasM". This happens before any service record is loaded for the note.
        If umaCarta_Porte.PaisDestinatario.ToUpper = "PT" AndAlso umaCarta_Porte.CodigoPostalDestinatario.StartsWith("9") AndAlso umaCarta_Porte.Servico.ToUpper = "T21" Then
            umaCarta_Porte.Servico = "NilhasM"
        End If

        ' Sets the rules for the delivery window. With no start, the end is cleared. With a start
        ' and no end, the end becomes the start. The two values must fall on the same day. If they
        ' are on the same day but in the wrong order, they are swapped: a start of 14:00 and an
        ' end of 10:00 become 10:00 to 14:00.
        If Not umaCarta_Porte.DataEntregaInicial.HasValue Then
            umaCarta_Porte.DataEntregaFinal = Nothing
        Else
            If Not umaCarta_Porte.DataEntregaFinal.HasValue Then
                umaCarta_Porte.DataEntregaFinal = umaCarta_Porte.DataEntregaInicial
            Else
                If umaCarta_Porte.DataEntregaInicial.Value.Date <> umaCarta_Porte.DataEntregaFinal.Value.Date Then
                    Erro &= "A data de recolha inicial tem de ser mesmo dia que a final." & Environment.NewLine
                Else
                    If umaCarta_Porte.DataEntregaInicial.Value > umaCarta_Porte.DataEntregaFinal.Value Then
                        Dim ReservaAux As Date = umaCarta_Porte.DataEntregaInicial.Value
                        umaCarta_Porte.DataEntregaInicial = umaCarta_Porte.DataEntregaFinal
                        umaCarta_Porte.DataEntregaFinal = ReservaAux
                    End If
                End If
            End If
        End If

        ' Delivery to an access point needs the recipient's email and an address object. An
        ' address with no Morada id gets a new Guid, which is also copied into AccessPointMoradaID
        ' so the two stay linked.
        If Not String.IsNullOrEmpty(umaCarta_Porte.AccessPointID) Then
            If String.IsNullOrEmpty(umaCarta_Porte.EmailDestinatario) Then
                Erro &= "Nas entregas em Access Point é necessário indicar o email do destinatário"
            End If
            If umaCarta_Porte.AccessPointMorada Is Nothing Then
                Erro &= "Nas entregas em Access Point é necessário indicar a morada do Access Point"
            ElseIf Not umaCarta_Porte.AccessPointMorada.Morada.HasValue Then
                umaCarta_Porte.AccessPointMorada.Morada = Guid.NewGuid()
                umaCarta_Porte.AccessPointMoradaID = umaCarta_Porte.AccessPointMorada.Morada
            End If
        End If

        If Not String.IsNullOrEmpty(Erro) Then
            Throw New Exception(Erro)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies the company and the external service from Servico_Ficha and clears any earlier
    ''' external number. Options the service does not support are handled in two ways. Saturday
    ''' delivery, return pickup, delivery and pickup scheduling, and cash collection are switched
    ''' off without an error. Cash on delivery with Valor &gt; 0, document signature and insurance
    ''' throw instead.
    ''' </summary>
    Public Shared Sub ValidarCartaPorteServico(ByRef umaCarta_Porte As clsCartas_Porte, umcliente As clsUtilizadores)
        If umaCarta_Porte.Servico_Ficha Is Nothing Then Throw New Exception("Serviço Inválido.")
        If Not umaCarta_Porte.Servico_Ficha.Ativo Then Throw New Exception("O serviço está desativado.")
        umaCarta_Porte.Num_Carta_Porte_Ext = ""
        umaCarta_Porte.Empresa_Externa = umaCarta_Porte.Servico_Ficha.Empresa
        umaCarta_Porte.Servico_Ext = umaCarta_Porte.Servico_Ficha.Empresa_Servico
        If Not umaCarta_Porte.Servico_Ficha.Entrega_Sabado Then
            umaCarta_Porte.EntregaSabado = False
        End If
        If Not umaCarta_Porte.Servico_Ficha.Cobranca AndAlso umaCarta_Porte.Valor > 0 Then Throw New Exception("O serviço não permite contra reembolso!")
        If Not umaCarta_Porte.Servico_Ficha.DAC AndAlso umaCarta_Porte.Pedido_Documento Then Throw New Exception("O serviço não permite assinatura de documentos.")
        If Not umaCarta_Porte.Servico_Ficha.Seguro AndAlso umaCarta_Porte.Seguro Then Throw New Exception("O serviço não permite seguro.")
        If Not umaCarta_Porte.Servico_Ficha.Recolha_Entrega Then
            umaCarta_Porte.Recolha_Entrega = False
            umaCarta_Porte.Recolha_Pacotes = 0
        End If
        If Not umaCarta_Porte.Servico_Ficha.AgendamentoEntrega Then
            umaCarta_Porte.DataEntregaInicial = Nothing
            umaCarta_Porte.DataEntregaFinal = Nothing
        End If
        If Not umaCarta_Porte.Servico_Ficha.AgendamentoRecolha Then
            umaCarta_Porte.CartaPorteRecolha = False
            umaCarta_Porte.Data_Recolha = Nothing
            umaCarta_Porte.DataRecolhaFinal = Nothing
            umaCarta_Porte.DataRecolhaInicial2 = Nothing
            umaCarta_Porte.DataRecolhaFinal2 = Nothing
        End If
        If Not umaCarta_Porte.Servico_Ficha.CobrancaDinheiro Then
            umaCarta_Porte.CobrancaDinheiro = False
        End If
        ' Only two companies get account data from the client. "TRANS" copies the client's account
        ' code. "CTTEX" reads the cached CTT Expresso record for the client's account. When that
        ' record is missing, only the authentication id and the user id are cleared; the client id
        ' and contract id keep whatever values they had.
        Select Case umaCarta_Porte.Empresa_Externa.ToUpper
            Case "TRANS"
                umaCarta_Porte.TalnoNixAccountCode = umcliente.TalnoNixConta
            Case "CTTEX"
                Dim ficha = CTTExpresso.FichaCach(umcliente.CTTExpressoConta)
                If (ficha IsNot Nothing) Then
                    umaCarta_Porte.CTTExpressoAuthenticationID = ficha.AuthenticationID
                    umaCarta_Porte.CTTExpressoClientId = ficha.ClientId
                    umaCarta_Porte.CTTExpressoContractId = ficha.ContractId
                    umaCarta_Porte.CTTExpressoUserId = ficha.UserID
                Else
                    umaCarta_Porte.CTTExpressoAuthenticationID = Nothing
                    umaCarta_Porte.CTTExpressoUserId = Nothing
                End If
        End Select

        ' The destination branch falls back to the client's branch only when none is set, so a
        ' branch chosen earlier is kept.
        If String.IsNullOrEmpty(umaCarta_Porte.FilialDestino) Then
            umaCarta_Porte.FilialDestino = umcliente.Filial
        End If

    End Sub

    ''' <summary>
    ''' Expects Pacotes to be a list, which Validar_Carta_Porte guarantees. If the number of volumes
    ''' is above N_Volumes_MAX, the per-package checks are skipped and only that message is thrown.
    ''' </summary>
    Public Shared Sub ValidarCartaPortePacotes(ByRef umaCarta_Porte As clsCartas_Porte)
        If umaCarta_Porte.Servico_Ficha Is Nothing Then Throw New Exception("Serviço Inválido.")
        Dim Msg As String = ""
        With umaCarta_Porte.Servico_Ficha
            If umaCarta_Porte.Pacotes.Count > .N_Volumes_MAX Then
                Msg &= "Este serviço não permite ter mais de " & .N_Volumes_MAX & " volumes " & vbNewLine
            Else
            Dim VolumetriaPacote As Decimal = 0
            Dim TotalPesos As Decimal = 0
            Dim TotalVolumetria As Decimal = 0
            Dim i As Integer = 0

            For Each umPacote As clsCP_Pacotes In umaCarta_Porte.Pacotes
                i += 1

                ' The package volume is height × width × length, and PesoV is that volume ×
                ' Conversao. For example, 10 × 20 × 30 gives 6000, and PesoV is 6000 × Conversao.
                ' Volumetria_MAX is compared with the raw volume, not with PesoV.
                VolumetriaPacote = umPacote.Altura * umPacote.Largura * umPacote.Comprimento
                umPacote.PesoV = VolumetriaPacote * .Conversao
                If (umPacote.Peso > .Peso_Max) Then Msg &= $"Excedeu o limite de Kgs ({.Peso_Max}) no volume {i}{vbNewLine}"
                If VolumetriaPacote > .Volumetria_MAX Then Msg &= $"Excedeu o limite de volumetria ({.Volumetria_MAX}) no volume {i}{vbNewLine}"
                If (umPacote.Largura > .Largura_MAX) Then Msg &= $"Excedeu a largura máxima ({.Largura_MAX}) no volume {i}{vbNewLine}"
                If (umPacote.Comprimento > .Comprimento_MAX) Then Msg &= $"Excedeu a comprimento máximo ({.Comprimento_MAX}) no volume {i}{vbNewLine}"
                If (umPacote.Altura > .Altura_MAX) Then Msg &= $"Excedeu a altura máxima ({.Altura_MAX}) no volume {i}{vbNewLine}"
                ' There are two perimeter formulas. With height 10, length 30 and width 20,
                ' SomaTodosLados gives 10 + 30 + 20 = 60, and Parisiemans gives (10 + 20) × 2 + 30
                ' = 90. Each result is compared with PerimetroMAX.
                If .PerimetroFormulaCalculo = PerimetroFormulasCalculo.SomaTodosLados AndAlso
                    umPacote.Altura + umPacote.Comprimento + umPacote.Largura > .PerimetroMAX Then Msg &= $"Excedeu o perimetro máximo ({.PerimetroMAX}) no volume {i}{vbNewLine}"
                If .PerimetroFormulaCalculo = PerimetroFormulasCalculo.Parisiemans AndAlso
                        ((umPacote.Altura + umPacote.Largura) * 2) + umPacote.Comprimento > .PerimetroMAX Then Msg &= $"Excedeu o perimetro máximo ({.PerimetroMAX}) no volume {i}{vbNewLine}"

                If umaCarta_Porte.Servico_Ficha.ForcaMedidas AndAlso
                        (umPacote.Comprimento <= 0 OrElse umPacote.Largura <= 0 OrElse umPacote.Altura <= 0) Then Msg &= $"As medidas do volume {i} são inválidas{vbNewLine}"

                If (umPacote.Peso <= 0) Then Msg &= $"O peso do volume {i} é inválido {vbNewLine}"

                TotalPesos += umPacote.Peso
                TotalVolumetria += VolumetriaPacote

                ' Throws after the first package that has any problem, so later packages are not
                ' checked. The note-wide totals are only tested when every package has passed.
                If String.IsNullOrEmpty(Msg) = False Then Throw New Exception(Msg)


            Next
            ' The weights and raw volumes summed in the loop are checked against the per-note
            ' limits of the service. Exceeding them means the volumes must be split over several
            ' notes.
            If (TotalPesos > .Peso_Max_CP) Then Msg &= "Excedeu o limite de Kgs (" & .Peso_Max_CP & ") permitidos por cartas de porte neste serviço divida os volumes por 2 ou mais cartas de porte!" & vbNewLine
            If (TotalVolumetria > .Volumetria_Max_CP) Then Msg &= "Excedeu o limite de volumetria (" & .Volumetria_Max_CP & ") permitidos por cartas de porte neste serviço divida os volumes por 2 ou mais cartas de porte!" & vbNewLine
            End If
        End With
        If String.IsNullOrEmpty(Msg) = False Then Throw New Exception(Msg)
    End Sub

    ''' <summary>
    ''' Clears Serie when a note is given, then passes the note and label type to InserirManual. The
    ''' label type defaults to Carta_Porte.
    ''' </summary>
    Public Shared Sub Inserir(ByVal umaCarta_Porte As Classes.clsCartas_Porte, Optional ByVal Etiqueta As TipoEtiqueta = TipoEtiqueta.Carta_Porte)
        If (umaCarta_Porte IsNot Nothing) Then
            umaCarta_Porte.Serie = Nothing
        End If
        InserirManual(umaCarta_Porte, Etiqueta)
    End Sub

    ''' <summary>
    ''' Applies only to notes from PT to PT. It looks for the recipient in the internal postal-code
    ''' list that excludes the ES route. The postal code must match exactly, and the city is matched
    ''' without regard to case. When a match is found, the service is replaced by its ServicoInterno
    ''' and FilialDestino is taken from the list entry.
    ''' </summary>
    Private Shared Sub ConverterServico(umaCarta_Porte As clsCartas_Porte)

        Dim lista As List(Of CodigoPostalInterno) = bllCodigos_Postais.ListaInternosSemRotaESCach


        Dim umCliente As clsUtilizadores = bllUtilizadores.FichaCompleta(umaCarta_Porte.Utilizador)
        Dim EntidadeCliente = Entidades.Ficha(umCliente.Entidade.Value).Codigo
        If lista IsNot Nothing AndAlso
            umaCarta_Porte.PaisDestinatario.ToUpper = "PT" AndAlso
            umaCarta_Porte.PaisRemetente.ToUpper = "PT" Then

            Dim cp As CodigoPostalInterno = lista.Where(Function(c) c.CodigoPostal = umaCarta_Porte.CodigoPostalDestinatario AndAlso c.Localidade.ToUpper = umaCarta_Porte.CidadeDestinatario.ToUpper).FirstOrDefault


            If cp IsNot Nothing Then
                ' A postal code that appears more than once in the list, for example for two
                ' towns, is ambiguous. In that case the note is left unchanged.
                Dim numCP As Integer = lista.Where(Function(c) c.CodigoPostal = umaCarta_Porte.CodigoPostalDestinatario).Count

                If numCP > 1 Then Return

                Dim ServicoFichaCP As clsServicos = bllServicos.Ficha(umaCarta_Porte.Servico)
                If ServicoFichaCP Is Nothing Then
                    Throw New Exception("O serviço selecionado é inválido: " & umaCarta_Porte.Servico)
                End If
                'serviço malha servicoInterno
                umaCarta_Porte.ServicoFaturacao = If(ServicoFichaCP.Servico <> ServicoFichaCP.ServicoInterno, umaCarta_Porte.Servico, umaCarta_Porte.ServicoFaturacao)
                umaCarta_Porte.Servico = ServicoFichaCP.ServicoInterno
                umaCarta_Porte.FilialDestino = cp.Filial
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does the same conversion on the sender side, using the ES-route list. Only the sender has to
    ''' be in PT; the recipient's country is not checked. FilialDestino is still set from the branch
    ''' of the sender's postal-code entry.
    ''' </summary>
    Private Shared Sub ConverterServicoRotaES(umaCarta_Porte As clsCartas_Porte)
        Dim lista As List(Of CodigoPostalInterno) = bllCodigos_Postais.ListaInternosCachRotaES()

        If (lista Is Nothing OrElse umaCarta_Porte.PaisRemetente.ToUpper <> "PT") Then Return
        Dim cp = lista.Where(Function(c) c.CodigoPostal = umaCarta_Porte.CodigoPostalRemetente AndAlso c.Localidade.ToUpper = umaCarta_Porte.CidadeRemetente.ToUpper).FirstOrDefault()
        If (cp Is Nothing) Then Return
        Dim numCP = lista.Where(Function(c) c.CodigoPostal = umaCarta_Porte.CodigoPostalRemetente).Count()
        If (numCP > 1) Then Return
        Dim servicoFicha = bllServicos.Ficha(umaCarta_Porte.Servico)
        If (servicoFicha Is Nothing) Then Throw New Exception("O serviço selecionado é inválido: " & umaCarta_Porte.Servico)

        'serviço malha servicoInterno
        umaCarta_Porte.ServicoFaturacao = If(servicoFicha.Servico <> servicoFicha.ServicoInterno, umaCarta_Porte.Servico, umaCarta_Porte.ServicoFaturacao)
        umaCarta_Porte.Servico = servicoFicha.ServicoInterno
        umaCarta_Porte.FilialDestino = cp.Filial

    End Sub

    Private Shared Sub AlterarServico(umaCarta_Porte As clsCartas_Porte, umCliente As clsUtilizadores)
    End Sub

    ''' <summary>
    ''' Returns true when the sender's name, postal code and city all exactly match the client's
    ''' registered name, postal code and locality, with case taken into account.
    ''' </summary>
    Private Shared Function MoradaRecolha(umaCarta_Porte As clsCartas_Porte, Cliente As clsUtilizadores) As Boolean
        Return umaCarta_Porte.NomeRemetente = Cliente.Nome AndAlso
            umaCarta_Porte.CodigoPostalRemetente = Cliente.Codigo_Postal AndAlso
            umaCarta_Porte.CidadeRemetente = Cliente.Localidade
    End Function

End Class
