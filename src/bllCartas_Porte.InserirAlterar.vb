' Inserts and updates waybills: each one is validated, its service is normalised for the client,
' and it is then saved locally or routed to an external carrier integration chosen by
' Empresa_Externa. InserirManual and Alterar run the same sequence: validation, client lookup,
' service conversion, loading the service record, service and package checks, then carrier
' dispatch. The carrier helpers receive the local insert or update as an Action and pass it into
' the carrier client. They then record the labels or barcodes that come back. When Serie is empty,
' a number is assigned before any carrier call.
Imports Classes
Imports System.Net.Mail
Imports System.Data
Imports DAL
Imports TransReports
Imports System.Drawing
Imports Integration.Fornecedores

Partial Public Class bllCartas_Porte
    Inherits bllBase

#Region "[Inserir]"
    ''' <summary>
    ''' If Validar_Carta_Porte returns False, nothing is saved and no error is raised; the later
    ''' checks throw instead.
    ''' </summary>
    Public Shared Sub InserirManual(umaCarta_Porte As clsCartas_Porte, Optional Etiqueta As TipoEtiqueta = TipoEtiqueta.PDF)

        If Validar_Carta_Porte(umaCarta_Porte) = False Then
            Exit Sub
        End If

        ' The comparison ignores case: for example, client "A0076" with service "b2c" becomes
        ' "CTT19B2C" before any conversion below sees it.
        If Not String.IsNullOrEmpty(umaCarta_Porte.Cliente) AndAlso umaCarta_Porte.Cliente.ToLower() = "a0076" AndAlso Not String.IsNullOrEmpty(umaCarta_Porte.Servico) AndAlso umaCarta_Porte.Servico.ToLower() = "b2c" Then
            umaCarta_Porte.Servico = "CTT19B2C"
        End If

        Dim userCliente As clsUtilizadores = bllUtilizadores.FichaCompleta(umaCarta_Porte.Cliente)

        If userCliente Is Nothing Then
            Throw New Exception("O cliente da carta de porte não foi encontrado!")
        End If

        ' The Boolean from MoradaRecolha gates both conversions below, so an incomplete pickup
        ' address leaves the service unconverted.
        Dim is_moradacompleta As Boolean = MoradaRecolha(umaCarta_Porte, userCliente)
        If (userCliente.ConverterInterno) Then

            If is_moradacompleta = True Then
                ConverterServico(umaCarta_Porte)
            End If
        End If

        ' This runs after ConverterServico, so it sees the already converted service. It applies
        ' only when the client's Filial is "sede", in any letter case.
        If userCliente.ConverterInterno = True Then
            If is_moradacompleta = True Then
                If userCliente.Filial.ToLower = "sede" Then
                    ConverterServicoRotaES(umaCarta_Porte)
                End If
            End If
        End If

        ' AlterarServico runs after the conversions, and Servico_Ficha is loaded afterwards, so
        ' the service record matches the final service code.
        AlterarServico(umaCarta_Porte, userCliente)

        umaCarta_Porte.EmailQuantumView = userCliente.EmailQuantumView

        umaCarta_Porte.Servico_Ficha = bllServicos.Ficha(umaCarta_Porte.Servico)

        ValidarCartaPorteServico(umaCarta_Porte, userCliente)

        ValidarCartaPortePacotes(umaCarta_Porte)

        Validar(umaCarta_Porte)

        ' Each carrier case wraps Inserir_CP_Operacao in a lambda, so the local insert goes
        ' through the carrier helper; an empty or unknown company uses InserirCP directly.
        If Not String.IsNullOrEmpty(umaCarta_Porte.Empresa_Externa) Then
            Select Case umaCarta_Porte.Empresa_Externa.ToUpper
                Case "UPS"
                    InserirUPS(umaCarta_Porte, Sub() Inserir_CP_Operacao(umaCarta_Porte), userCliente, Etiqueta)
                Case "ENVIA"
                    InserirEnvialia(umaCarta_Porte, Sub() Inserir_CP_Operacao(umaCarta_Porte), userCliente)
                Case "CTTEX"
                    InserirCTTExpresso(umaCarta_Porte, Sub() Inserir_CP_Operacao(umaCarta_Porte))
                Case "CORRE"
                    InserirCorreos(umaCarta_Porte, Sub() Inserir_CP_Operacao(umaCarta_Porte))
                Case Else
                    InserirCP(umaCarta_Porte)
            End Select
        Else
            InserirCP(umaCarta_Porte)
        End If

    End Sub
    ''' <summary>
    ''' Requires a client with an Envialia agency code, which is copied onto the waybill with the
    ''' client code before the external call.
    ''' </summary>
    Private Shared Sub InserirEnvialia(umaCarta_Porte As clsCartas_Porte, Operacao As Action, umUtilizador As clsUtilizadores)

        If umUtilizador Is Nothing Then
            Throw New Exception("O cliente não foi encontrado!")
        End If

        If String.IsNullOrEmpty(umUtilizador.AgenciaEnvialia) Then
            Throw New Exception("Código da agência não definido!")
        End If

        ' The number is assigned first so the external request and the stored labels carry Serie
        ' and Carta_Porte.
        If String.IsNullOrEmpty(umaCarta_Porte.Serie) Then
            getNextNumber(umaCarta_Porte)
        End If

        umaCarta_Porte.AgenciaEnvialia = umUtilizador.AgenciaEnvialia
        umaCarta_Porte.CodigoClienteEnvialia = umUtilizador.CodigoClienteEnvialia

        ' The returned table holds one row per package, with ID and CartaPorte columns; when it is
        ' Nothing, no external data or labels are recorded.
        Using dtAux As DataTable = Integration.Fornecedores.Envialia.Client.Inserir_Carta_Porte(umaCarta_Porte, Sub() Operacao())

            If Not dtAux Is Nothing Then

                ' Persists the external company, external number and external service held on the
                ' waybill.
                Alterar_Carta_Porte_Empresa_Ext(umaCarta_Porte.Serie, umaCarta_Porte.Carta_Porte, umaCarta_Porte.Empresa_Externa, umaCarta_Porte.Num_Carta_Porte_Ext, umaCarta_Porte.Servico_Ext)

                Dim EtiquetaList As New List(Of clsEtiqueta)
                For Each dr As DataRow In dtAux.Rows
                    ' Labels are stored as URL type with empty text; ID must parse as a GUID, and
                    ' each package ID must fit in a Short (at most 32767).
                    EtiquetaList.Add(New clsEtiqueta With {.Carta_Porte = New Guid(umaCarta_Porte.ID), .Pacote = CShort(dr("ID")), .Etiqueta = "", .Carta_Porte_Ext = CStr(dr("CartaPorte")), .Tipo = TipoEtiqueta.URL})
                Next

                ' adp_aux is a shared field, so this assignment replaces the instance any other
                ' caller holds.
                adp_aux = dalCartas_Porte.GetInstance()
                adp_aux.Inserir_Etiquetas(EtiquetaList)
            End If
        End Using

    End Sub
    ''' <summary>
    ''' All four CTT Expresso credentials must be present, or the method throws before a number is
    ''' assigned.
    ''' </summary>
    Private Shared Sub InserirCTTExpresso(umaCarta_Porte As clsCartas_Porte, Operacao As Action)

        If Not umaCarta_Porte.CTTExpressoAuthenticationID.HasValue Then
            Throw New Exception("Código de autenticação não definido!")
        End If

        If String.IsNullOrEmpty(umaCarta_Porte.CTTExpressoClientId) Then
            Throw New Exception("Código de cliente não definido!")
        End If

        If String.IsNullOrEmpty(umaCarta_Porte.CTTExpressoContractId) Then
            Throw New Exception("Código do contrato não definido!")
        End If

        If Not umaCarta_Porte.CTTExpressoUserId.HasValue Then
            Throw New Exception("Código do utilizador não definido!")
        End If

        ' For the two "femacarga" services, the client and contract ids and the billing service
        ' are overwritten. This happens after the credential checks, so these values replace what
        ' was validated.
        If umaCarta_Porte.Servico.ToLower() = "femacargavol" Then
            umaCarta_Porte.CTTExpressoClientId = "CTT_CLIENT_ID_PLACEHOLDER"
            umaCarta_Porte.CTTExpressoContractId = "CTT_CONTRACT_ID_PLACEHOLDER"
            umaCarta_Porte.ServicoFaturacao = "BrarotraCargaVol"
        End If

        If umaCarta_Porte.Servico.ToLower() = "femacargaplt" Then
            umaCarta_Porte.CTTExpressoClientId = "CTT_CLIENT_ID_PLACEHOLDER"
            umaCarta_Porte.CTTExpressoContractId = "CTT_CONTRACT_ID_PLACEHOLDER"
            umaCarta_Porte.ServicoFaturacao = "BrarotraCargaPLT"
        End If

        ' For these services, a cash-on-delivery waybill is switched to cash collection if it is
        ' not already set.
        If umaCarta_Porte.Servico.ToLower() = "femacargavol" AndAlso umaCarta_Porte.Contra_Reembolso AndAlso Not umaCarta_Porte.CobrancaDinheiro Then
            umaCarta_Porte.CobrancaDinheiro = True
        End If

        If umaCarta_Porte.Servico.ToLower() = "femacargaplt" AndAlso umaCarta_Porte.Contra_Reembolso AndAlso Not umaCarta_Porte.CobrancaDinheiro Then
            umaCarta_Porte.CobrancaDinheiro = True
        End If
        If String.IsNullOrEmpty(umaCarta_Porte.Serie) Then
            getNextNumber(umaCarta_Porte)
        End If
        ' Same label recording as Envialia, but the external company fields are not persisted
        ' here.
        Using dtAux As DataTable = Integration.Fornecedores.CTTExpresso.CTTExpressoHelper.Inserir(umaCarta_Porte, Sub() Operacao())
            If Not dtAux Is Nothing Then
                Dim EtiquetaList As New List(Of clsEtiqueta)
                For Each dr As DataRow In dtAux.Rows
                    EtiquetaList.Add(New clsEtiqueta With {.Carta_Porte = New Guid(umaCarta_Porte.ID), .Pacote = CShort(dr("ID")), .Etiqueta = "", .Carta_Porte_Ext = CStr(dr("CartaPorte")), .Tipo = TipoEtiqueta.URL})
                Next

                adp_aux = dalCartas_Porte.GetInstance()
                adp_aux.Inserir_Etiquetas(EtiquetaList)
            End If
        End Using

    End Sub
    ''' <summary>
    ''' No credential checks are done for Correos; only numbering happens before the helper call.
    ''' </summary>
    Private Shared Sub InserirCorreos(umaCarta_Porte As clsCartas_Porte, Operacao As Action)

        If String.IsNullOrEmpty(umaCarta_Porte.Serie) Then
            getNextNumber(umaCarta_Porte)
        End If

        ' The helper's result is only held for disposal. Barcodes are read from the waybill's own
        ' Pacotes after the helper has run, and each one is stored by series, number and package
        ' id.
        Using Correos.CorreosHelper.Inserir(umaCarta_Porte, Sub() Operacao())
            For Each pacote In umaCarta_Porte.Pacotes
                Dim adp As dalCartas_Porte = dalCartas_Porte.GetInstance()
                adp.Alterar_Correos(umaCarta_Porte.Serie, CStr(umaCarta_Porte.Carta_Porte), pacote.BarCode, pacote.Id_Pacote)
            Next

        End Using

    End Sub

#End Region
#Region "[Alterar]"

    ''' <summary>
    ''' An exported waybill (Num_Carta_Porte_Ext set) cannot be changed. A state other than "aberta"
    ''' (any case) goes straight to AlterarCP, skipping service conversion and carrier dispatch.
    ''' </summary>
    Public Shared Sub Alterar(umaCarta_Porte As clsCartas_Porte, Operador As String, Optional Etiqueta As TipoEtiqueta = TipoEtiqueta.PDF, Optional forcarServico As Boolean = False)
        If Not String.IsNullOrEmpty(umaCarta_Porte.Num_Carta_Porte_Ext) Then
            Throw New Exception("A carta de porte não pode ser alterada porque já foi exportada para o operador!")
        End If

        If Validar_Carta_Porte(umaCarta_Porte) = False Then
            Exit Sub
        End If

        If umaCarta_Porte.Estado.ToLower <> "aberta" Then
            AlterarCP(umaCarta_Porte, Operador)
            Exit Sub
        End If

        Dim umUtilizador As clsUtilizadores = bllUtilizadores.FichaCompleta(umaCarta_Porte.Cliente)
        If umUtilizador Is Nothing Then
            Throw New Exception("O cliente da carta de porte não foi encontrado!")
        End If
        ' When forcarServico is True, the caller's service is kept, because both conversions are
        ' skipped. Unlike insertion, there is no pickup-address gate and no
        ' ConverterServicoRotaES.
        If Not forcarServico AndAlso umUtilizador.ConverterInterno Then
            ConverterServico(umaCarta_Porte)
        End If

        If Not forcarServico Then
            AlterarServico(umaCarta_Porte, umUtilizador)
        End If

        umaCarta_Porte.Servico_Ficha = bllServicos.Ficha(umaCarta_Porte.Servico)

        ValidarCartaPorteServico(umaCarta_Porte, umUtilizador)

        ValidarCartaPortePacotes(umaCarta_Porte)

        ' An empty CartaPorte is built by concatenation: for example, Serie "A" and Carta_Porte
        ' 123 give "A123".
        If String.IsNullOrEmpty(umaCarta_Porte.CartaPorte) Then
            umaCarta_Porte.CartaPorte = umaCarta_Porte.Serie & umaCarta_Porte.Carta_Porte
        End If

        Validar(umaCarta_Porte)

        ' There is no CORRE case, so Correos waybills are updated through AlterarCP.
        If Not String.IsNullOrEmpty(umaCarta_Porte.Empresa_Externa) Then
            Select Case umaCarta_Porte.Empresa_Externa.ToUpper
                Case "UPS"
                    InserirUPS(umaCarta_Porte, Sub() Alterar_CP_Operacao(umaCarta_Porte, Operador), umUtilizador, Etiqueta)
                Case "ENVIA"
                    InserirEnvialia(umaCarta_Porte, Sub() Alterar_CP_Operacao(umaCarta_Porte, Operador), umUtilizador)
                Case "CTTEX"
                    InserirCTTExpresso(umaCarta_Porte, Sub() Alterar_CP_Operacao(umaCarta_Porte, Operador))
                Case Else
                    AlterarCP(umaCarta_Porte, Operador)
            End Select
        Else
            AlterarCP(umaCarta_Porte, Operador)
        End If

    End Sub

#End Region
#Region "[Correos]"

    ''' <summary>
    ''' Stores one package barcode directly, with no validation of the arguments.
    ''' </summary>
    Public Shared Sub AlterarCorreos(id_pacote As Integer, carta_porte As String, serie As String, barcode As String)
        Dim adp As dalCartas_Porte = dalCartas_Porte.GetInstance()
        adp.Alterar_Correos(serie, carta_porte, barcode, id_pacote)
    End Sub


#End Region

End Class
