' Business-layer entry points for logistics boxes, packing lists and their labels and reports.
' Nearly all of them forward to the dalCaixas instance returned by GetInstance. Insert and update
' paths first run Valida, which collects every missing-field message and throws them together, so
' a failing box never reaches the data layer. ValidaPackingList merges box counts read from the
' data layer into a caller's packing lists. Enviar_Email turns such lists into an HTML table of
' mismatches and mails it to the client's configured addresses. Label and report methods hand data
' to TransReports.Gerar and return its EtiquetaPDFReturn.
Imports Classes
Imports Classes.Logistica

Namespace Logistica
Public Class bllCaixas
    Inherits bllBase


    ''' <summary>
    ''' Shared by all methods and holds whatever GetInstance returned last. Each method that uses it
    ''' reassigns it first, so nothing depends on an earlier call having set it. Some methods call
    ''' GetInstance directly and leave it untouched.
    ''' </summary>
    Private Shared adp_aux As DAL.Logistica.dalCaixas

    ''' <summary>
    ''' Checks the client code, localizador, packing list and logistics position. Each failure
    ''' appends a CRLF-terminated message, and all messages are thrown together as one Exception. It
    ''' never returns False, so the callers' If tests either pass or see an exception.
    ''' </summary>
    Public Shared Function Valida(ByVal umCaixa As Classes.Logistica.clsCaixa) As Boolean
        Dim strErro As String = ""

        If String.IsNullOrEmpty(umCaixa.Cliente) Then
            strErro &= "Tem de preencher o código do cliente." & vbCrLf
        End If

        If String.IsNullOrEmpty(umCaixa.Localizador) Then
            strErro &= "Tem de preencher o localizador." & vbCrLf
        End If

        If String.IsNullOrEmpty(umCaixa.PackingList) Then
            strErro &= "Tem de preencher o packinglist." & vbCrLf
        End If

        ' OrElse short-circuits, so a missing Posicao_Logistica object is reported without its
        ' inner Posicao_Logistica property being read.
        If umCaixa.Posicao_Logistica Is Nothing OrElse String.IsNullOrEmpty(umCaixa.Posicao_Logistica.Posicao_Logistica) Then
            strErro &= "Tem de preencher a posição logistica." & vbCrLf
        End If

        If strErro <> "" Then
            Throw New Exception(strErro)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Validates every box before the single DAL insert. The first invalid box throws out of
    ''' ForEach, so this call inserts none of the list.
    ''' </summary>
    Public Shared Sub Inserir(ByRef Lista As List(Of Classes.Logistica.clsCaixa))
        Lista.ForEach(Sub(x)
                          Valida(x)
                      End Sub)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        adp_aux.Inserir(Lista)
    End Sub

    Public Shared Sub Inserir(ByVal umCaixa As Classes.Logistica.clsCaixa)

        If Valida(umCaixa) Then
            adp_aux = DAL.Logistica.dalCaixas.GetInstance
            adp_aux.Inserir(umCaixa)
        End If
    End Sub

    Public Shared Sub Eliminar(ByVal Caixa As Guid)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        adp_aux.Eliminar(Caixa)
    End Sub

    Public Shared Sub Eliminar(ByVal Lista As List(Of Guid))
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        adp_aux.Eliminar(Lista)
    End Sub

    Public Shared Sub Alterar(ByVal umCaixa As Classes.Logistica.clsCaixa)

        If Valida(umCaixa) Then
            adp_aux = DAL.Logistica.dalCaixas.GetInstance
            adp_aux.Alterar(umCaixa)
        End If
    End Sub

    ''' <summary>
    ''' Both filters default to empty strings; how an empty value is treated is decided by
    ''' dalCaixas.Lista.
    ''' </summary>
    Public Shared Function Lista(Optional ByVal Cliente As String = "", Optional Localizacao As String = "") As List(Of Classes.Logistica.clsCaixa)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        Return adp_aux.Lista(Cliente, Localizacao)
    End Function

    ''' <summary>
    ''' Fills in the box counts stored for this client on the caller's packing lists and returns the
    ''' same list instance it was given. Each input packing list is matched to a stored one ignoring
    ''' case. Each of its input localizadores gets the summed stored NCaixas in Picadas, and stored
    ''' localizadores the caller did not list are appended. Input packing lists with no stored match
    ''' come back unchanged.
    ''' </summary>
    Public Shared Function ValidaPackingList(Cliente As String, PackingLists As List(Of PackingListCaixas)) As List(Of PackingListCaixas)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        ' Builds the distinct names sent to the data layer. Distinct compares case-sensitively,
        ' while the matching below ignores case.
        Dim PLlist = PackingLists.Select(Function(x) New String(CType(x.PackingList, Char()))).Distinct.ToList
        Dim PL As List(Of PackingListCaixas) = adp_aux.Lista(Cliente, PLlist)

        For Each x In PackingLists
            ' Because of FirstOrDefault, if several stored lists differ only by case, only the
            ' first is used.
            Dim PlBD = PL.Where(Function(p) p.PackingList.ToLower = x.PackingList.ToLower).FirstOrDefault
            If Not PlBD Is Nothing Then

                For Each loc As clsLocalizadorNCaixas In x.Localizadores
                    Dim locBD = PlBD.Localizadores.Where(Function(y) y.Localizador.ToLower = loc.Localizador.ToLower)

                    ' Sums every stored entry whose localizador equals this one ignoring case; for
                    ' example, stored "L1" with 3 and "l1" with 2 gives Picadas 5. The sum goes
                    ' through a string into Short.TryParse, so a total outside the Short range
                    ' fails the parse and sets Picadas to 0. With no matching entries the sum is
                    ' 0.
                    Short.TryParse(CStr(locBD.Select(Function(a) a.NCaixas).Sum(Function(n) CInt(n))), loc.Picadas)
                    ' Removing the matched stored entries leaves only the localizadores the caller
                    ' did not send, and the next loop appends those. This changes the list
                    ' returned by the data layer, so a later input packing list matching the same
                    ' stored one no longer sees the removed entries.
                    PlBD.Localizadores.RemoveAll(Function(a) a.Localizador.ToLower = loc.Localizador.ToLower)
                Next
                For Each localizadorbd In PlBD.Localizadores
                    ' Appended entries take the stored NCaixas as their Picadas; their other
                    ' fields keep default values.
                    x.Localizadores.Add(New clsLocalizadorNCaixas With {.Localizador = localizadorbd.Localizador, .Picadas = localizadorbd.NCaixas})
                Next
            End If
        Next
        Return PackingLists
    End Function

    ''' <summary>
    ''' The defaults here and in the next two methods are an empty client and Saidas False; their
    ''' effect on the query is applied by dalCaixas.
    ''' </summary>
    Public Shared Function getClienteLocalizadores(Optional ByVal Cliente As String = "", Optional ByVal Saidas As Boolean = False) As List(Of String)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        Return adp_aux.getClienteLocalizadores(Cliente, Saidas)
    End Function

    Public Shared Function getClientePedidos(Optional ByVal Cliente As String = "", Optional ByVal Saidas As Boolean = False) As List(Of String)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        Return adp_aux.getClientePedidos(Cliente, Saidas)
    End Function

    Public Shared Function getClientePackingLists(Optional ByVal Cliente As String = "", Optional ByVal Saidas As Boolean = False) As List(Of String)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        Return adp_aux.getClientePackingLists(Cliente, Saidas)
    End Function

    Public Shared Function getClientePackingListEntradaCaixas(Cliente As String) As List(Of String)
        Return DAL.Logistica.dalCaixas.GetInstance.getClientePackingListEntradaCaixas(Cliente)
    End Function

    ''' <summary>
    ''' Forwards every filter unchanged to dalCaixas; the dates are nullable, so Nothing is passed
    ''' on as an absent bound.
    ''' </summary>
    Public Shared Function getClientesLocalizadorCaixas(Optional ByVal Cliente As String = "", Optional ByVal Localizacao As String = "",
                                                        Optional ByVal PedidoCliente As String = "", Optional ByVal PackingList As String = "",
                                                        Optional ByVal Saidas As Boolean = False,
                                                        Optional DataInicio As Date? = Nothing, Optional DataFim As Date? = Nothing,
                                                        Optional Pesquisa As String = Nothing) As List(Of Classes.Logistica.clsClienteLocalizadores)

        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        Return adp_aux.getClientesLocalizadorCaixas(Cliente, Localizacao, PedidoCliente, PackingList, Saidas, DataInicio, DataFim, Pesquisa)
    End Function

    Public Shared Function Ficha(ByVal Caixa As Guid) As Classes.Logistica.clsCaixa
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        Return adp_aux.Ficha(Caixa)
    End Function

    ''' <summary>
    ''' Builds a label PDF directly from the given boxes without touching the data layer.
    ''' </summary>
    Public Shared Function Etiquetas(Dados As List(Of Classes.Logistica.clsCaixa)) As EtiquetaPDFReturn
        Return TransReports.Gerar.GerarEtiquetaLogisticaPDF(Dados)
    End Function

    ''' <summary>
    ''' Reads packing-list entry data from the data layer first, then renders labels from it.
    ''' EtiquetasEntradaCaixas, by contrast, hands only the packing-list name to the report
    ''' generator.
    ''' </summary>
    Public Shared Function EtiquetasLogisticaPackingListPDF(PackingList As String) As EtiquetaPDFReturn
        Dim PLDados = DAL.Logistica.dalCaixas.GetInstance.getPackingListaEntradaCaixas(PackingList)
        Return TransReports.Gerar.GerarEtiquetaLogisticaPackingListPDF(PLDados)
    End Function

    Public Shared Function EtiquetasEntradaCaixas(Packinglist As String) As EtiquetaPDFReturn
        Return TransReports.Gerar.GerarEtiquetaEntradaCaixaPDF(PackingList)
    End Function

    ''' <summary>
    ''' This and the following barcode operations forward their strings with no checks in this
    ''' layer; any validation of barcode, packing list or position happens in dalCaixas.
    ''' </summary>
    Public Shared Sub RegistarPosicaoLogistica(Barcode As String, PosicaoLogistica As String)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        adp_aux.RegistarPosicaoLogistica(Barcode, PosicaoLogistica)
    End Sub

    Public Shared Sub PicarCaixa(Barcode As String)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        adp_aux.PicarCaixa(Barcode)
    End Sub

    Public Shared Sub InserirCaixaBarcode(PackingList As String, PosicaoLogistica As String, Barcode As String)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        adp_aux.InserirCaixaBarcode(PackingList, PosicaoLogistica, Barcode)
    End Sub

    Public Shared Function PedidoClienteCaixas(Cliente As String, PedidoCliente As String) As List(Of clsLocalizadorNCaixas)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        Return adp_aux.PedidoClienteCaixas(Cliente, PedidoCliente)
    End Function

    Public Shared Sub FinalizarPackingList(PackingList As String, Barcode As String)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        adp_aux.FinalizarPackingList(PackingList, Barcode)
    End Sub

    Public Shared Function getPackingListNotSend(Cliente As String) As List(Of PackingListBarcodes)
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        Return adp_aux.getPackingListNotSend(Cliente)
    End Function

    Public Shared Sub setPackingListsSendData(Cliente As String, PackingLists As List(Of String))
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        adp_aux.setPackingListsSendData(Cliente, PackingLists)
    End Sub

    Public Shared Sub saveBarcodePedidoCliente(Cliente As String, BarCodesPedidosCliente As List(Of BarCodePedidoCliente))
        adp_aux = DAL.Logistica.dalCaixas.GetInstance
        adp_aux.saveBarcodePedidoCliente(Cliente, BarCodesPedidosCliente)
    End Sub

    ''' <summary>
    ''' Builds one HTML table per packing list, listing only localizadores whose documented count
    ''' NCaixas differs from Picadas, and sends all tables in a single email. It throws before
    ''' building anything if bllUtilizadores.Ficha finds no user for the client code.
    ''' </summary>
    Public Shared Sub Enviar_Email(Cliente As String, PackingList As List(Of Classes.Logistica.PackingListCaixas), emailUtilizador As String, Operador As String)

        Dim existemDivergencias As Boolean = False
        Dim UtilizadorInstance As Classes.clsUtilizadores = bllUtilizadores.Ficha(Cliente)
        If UtilizadorInstance Is Nothing Then
            Throw New Exception("O cliente não foi encontrado")
        End If

        Dim strtabla As String = ""
        Dim Contador As Integer = 1

        For Each PL In PackingList
            ' Reset for each packing list, so the "no divergences" row depends only on the current
            ' list's localizadores.
            existemDivergencias = False
            strtabla &= "<br />"

            ' The style block is emitted again for each packing list, inside the same body.
            strtabla &= "<style>table, td, th{border:1px solid black; border-spacing:0;border-collapse:collapse;}th{background-color:blue;color:white;}</style>"
            strtabla &= "<table><tr>"
            strtabla &= "<th style=""width:100px"">Packinglist</th>"
            strtabla &= "<th style=""width:100px"">Localizador</th>"
            strtabla &= "<th style=""width:80px"">Documentadas</th>"
            strtabla &= "<th style=""width:80px"">Picadas</th>"
            strtabla &= "<th style=""width:50px""><></th>"
            strtabla &= "</tr>"

            For Each loc As clsLocalizadorNCaixas In PL.Localizadores
                If loc.NCaixas <> loc.Picadas Then
                    ' Contador runs across all tables, so row shading alternates through the whole
                    ' email. It starts at 1, so odd rows, including the first, get the grey
                    ' background.
                    strtabla &= "<tr " & IIf(Contador Mod 2 = 0, "", " style=""background-color: #EAEAEA"" ") & ">"
                    strtabla &= "<td>" & PL.PackingList & "</td>"
                    strtabla &= "<td>" & loc.Localizador & "</td>"
                    strtabla &= "<td>" & loc.NCaixas & "</td>"
                    strtabla &= "<td>" & loc.Picadas & "</td>"
                    ' The difference column is NCaixas minus Picadas; for example, 10 documented
                    ' and 8 counted shows 2, and more counted than documented gives a negative
                    ' value.
                    strtabla &= "<td>" & loc.NCaixas - loc.Picadas & "</td>"
                    strtabla &= "</tr>"
                    existemDivergencias = True
                    Contador += 1
                End If
            Next

            If Not existemDivergencias Then
                strtabla &= "<tr " & IIf(Contador Mod 2 = 0, "", " style=""background-color: #EAEAEA"" ") & ">"
                strtabla &= "<td>" & PL.PackingList & "</td>"
                strtabla &= "<td colspan=""4"">Não foram encontradas divergências.</td>"
                strtabla &= "</tr>"
                Contador += 1
            End If

            strtabla &= "</table>"
        Next

        Dim email As Classes.Email
        email = New Classes.Email
        email.Assunto = "Validação de entrada de mercadoria"
        email.Texto = strtabla
        email.Operador = Operador

        ' Recipients come from the client's EmailsValidacaoPackingList, split on semicolons.
        email.ToList = UtilizadorInstance.EmailsValidacaoPackingList.Split(";").ToList
        If Not String.IsNullOrEmpty(emailUtilizador) Then
            ' The caller's address is added to ToList; CCList is only set to a new empty list.
            email.CCList = New List(Of String)
            email.ToList.Add(emailUtilizador)
        End If

        Emails.Enviar(email)
    End Sub

    Public Shared Function LocalizadorPosicoes(Cliente As String, Localizador As String) As List(Of clsPosicao_Logistica)
        Return DAL.Logistica.dalCaixas.GetInstance.LocalizadorPosicoes(Cliente, Localizador)
    End Function

    Public Shared Function CaixaLocalizadorPosicoes(Barcode As String) As List(Of clsPosicao_Logistica)
        Return DAL.Logistica.dalCaixas.GetInstance.CaixaLocalizadorPosicoes(Barcode)
    End Function

    ''' <summary>
    ''' Returns the data layer's list of errors for the entry instead of throwing; no Valida call is
    ''' made here.
    ''' </summary>
    Public Shared Function InserirEntradaCaixas(Entrada As EntradaCaixas) As List(Of EntradaCaixaErro)
        Return DAL.Logistica.dalCaixas.GetInstance.InserirEntradaCaixas(Entrada)
    End Function

    Public Shared Function CriarPackingListCaixas(Cliente As String) As String
        Return DAL.Logistica.dalCaixas.GetInstance.CriarPackingListCaixas(Cliente)
    End Function


    Public Shared Function getEntradaStocksReport(PickingList As String) As DataTable
        Return DAL.Logistica.dalCaixas.GetInstance.getEntradaStockReportDados(PickingList)
    End Function

End Class
End Namespace
