' Decides which UPS account bills a carta and who pays its freight, then sends the carta to the
' UPS integration and stores the labels it returns. For client-paid cartas, six rule blocks run in
' a fixed order. Each block reads and may overwrite both umUtilizador.UPS_Conta and the carta's
' ContaTerceiros, so every later block sees the choices of the earlier ones. Three Y6W565 blocks
' may then reset the payment type. Next, the billing account and, unless customs payment is Outro,
' the duties account are looked up in getContasUPS and then in the user's own ContasTerceiros, and
' each must end with account, postal code and country set. Last, a series number is drawn if
' missing, and UPS.Service.Insert gets the carta, the credentials, both accounts and the Operacao
' callback.
Partial Public Class bllCartas_Porte
    Inherits bllBase

#Region "UPS"
    ''' <summary>
    ''' Changes the passed user object as well as the carta: the UPS_Conta that the rules leave on
    ''' umUtilizador is the account sent to UPS, so callers that reuse the user object afterwards
    ''' see the rewritten value. Operacao is never run directly here once the user has a UPS
    ''' account; it is handed to the UPS integration as a callback.
    ''' </summary>
    Private Shared Sub InserirUPS(ByVal umaCarta_Porte As Classes.clsCartas_Porte, ByVal Operacao As Action, ByVal umUtilizador As Classes.clsUtilizadores, ByVal Etiqueta As Classes.TipoEtiqueta)

        ' A missing user is rejected first because every later rule and the final insert read its
        ' UPS account and credentials.
        If umUtilizador Is Nothing Then
            Throw New Exception("O cliente não foi encontrado!")
        End If
        ' With no UPS account on the user, only Operacao runs and the method returns, so no rule,
        ' lookup, numbering, UPS call or label insert happens.
        If String.IsNullOrEmpty(umUtilizador.UPS_Conta) Then
            Operacao()
            Exit Sub
        End If


        ' First block, for femastandard only. A single package of at most 32 kg, outside extended
        ' zones and within the size limits, moves to 1A559W unless the user is on Y5523Y.
        ' Otherwise the service file's ContaUPS replaces both accounts when it is set, and when it
        ' is empty both stay as they were.
        If umaCarta_Porte.PagamentoPortes = Classes.PagamentoPortesTipo.Cliente Then

            ' Package totals sum every package in the carta. With no packages each sum is 0 and
            ' all size limits pass. Values are summed as Single before conversion to Decimal, so
            ' limits are compared after Single rounding.
            ' Each package adds twice its height plus twice its width. Adding the total length
            ' gives the size measure tested against 3. For one package 0.3 high, 0.2 wide and 0.5
            ' long: 0.6 + 0.4 = 1.0, plus 0.5 = 1.5, which is under 3.
            Dim umTotalAlturaMaisLarguraMaisComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle((x.Altura * 2) + (x.Largura * 2))), Decimal)
            ' Length, width and height are summed across all packages, so the at-most-1 limits
            ' apply to the totals. Two packages 0.6 long each give a total length of 1.2, which
            ' fails the length limit even though each package alone would pass.
            Dim umTotalComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Comprimento)), Decimal)
            Dim umTotalLargura As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Largura)), Decimal)
            Dim umTotalAltura As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Altura)), Decimal)


            Dim existeZonasExtendidas As Boolean
            ' The extended-zone flag comes from the data layer, by destination postal code, city
            ' and country. Each client-paid block repeats this query, so one carta can trigger it
            ' up to six times.
            existeZonasExtendidas = DAL.dalCartas_Porte.GetInstance.getSeZonaExtentidaUPS(umaCarta_Porte.CodigoPostalDestinatario, umaCarta_Porte.CidadeDestinatario, umaCarta_Porte.PaisDestinatario)
            ' Total_Pacotes is the carta's own field, not the count of Pacotes, so the
            ' single-package test trusts that field. Total_Kgs at exactly 32 still passes because
            ' the test is at most, not below.
            If umaCarta_Porte.Servico.ToLower = "femastandard" AndAlso umUtilizador.UPS_Conta <> "Y5523Y" AndAlso
                umaCarta_Porte.Total_Pacotes = 1 AndAlso umaCarta_Porte.Total_Kgs <= 32 AndAlso Not existeZonasExtendidas AndAlso
                (umTotalAlturaMaisLarguraMaisComprimento + umTotalComprimento < 3 AndAlso (umTotalComprimento <= 1) AndAlso umTotalLargura <= 1 AndAlso umTotalAltura <= 1) Then

                ' UPS_Conta is set on the user object too, because the later blocks that move
                ' accounts to 4778V7 test umUtilizador.UPS_Conta, not the carta.
                umUtilizador.UPS_Conta = "1A559W"
                umaCarta_Porte.ContaTerceiros = "1A559W"

            ElseIf Not String.IsNullOrEmpty(umaCarta_Porte.Servico_Ficha.ContaUPS) Then
                umUtilizador.UPS_Conta = umaCarta_Porte.Servico_Ficha.ContaUPS
                umaCarta_Porte.ContaTerceiros = umaCarta_Porte.Servico_Ficha.ContaUPS
            End If
        End If

        ' Second block, for eurosaver. It sets 1A559W for light letters (LTR) to listed countries,
        ' or for small non-LTR parcels. Failing that, it applies the service file's ContaUPS when
        ' set.
        If umaCarta_Porte.PagamentoPortes = Classes.PagamentoPortesTipo.Cliente Then
            ' PesoV is summed over all packages. The rules compare Math.Max(Total_Kgs, this sum),
            ' so whichever of actual and volumetric weight is larger must meet the cap.
            Dim umTotalPesoVolumétrico As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.PesoV)), Decimal)
            Dim existeZonasExtendidas As Boolean
            existeZonasExtendidas = DAL.dalCartas_Porte.GetInstance.getSeZonaExtentidaUPS(umaCarta_Porte.CodigoPostalDestinatario, umaCarta_Porte.CidadeDestinatario, umaCarta_Porte.PaisDestinatario)
            Dim umTotalAlturaMaisLarguraMaisComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle((x.Altura * 2) + (x.Largura * 2))), Decimal)
            Dim umTotalComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Comprimento)), Decimal)
            Dim umTotalLargura As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Largura)), Decimal)
            Dim umTotalAltura As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Altura)), Decimal)

            ' The day of the month of the carta's Data selects the non-LTR weight cap: days 1 to 8
            ' and 17 to 24 use 5 kg, and every other day uses 10 kg. For example, a carta dated on
            ' the 20th is held to 5 kg, and one dated on the 12th to 10 kg.
            If (umaCarta_Porte.Data.Day() >= 1 AndAlso umaCarta_Porte.Data.Day() <= 8) OrElse
                (umaCarta_Porte.Data.Day() >= 17 AndAlso umaCarta_Porte.Data.Day() <= 24) Then

                ' LTR branch: at most 0.5 kg, not in an extended zone, the user not on Y5523Y or
                ' Y6W565, and the destination in the listed codes, compared after ToUpper. CH and
                ' IC are not in this list, so letters to them fall through to the ContaUPS
                ' fallback.
                If umaCarta_Porte.Servico.ToLower = "eurosaver" AndAlso umUtilizador.UPS_Conta <> "Y5523Y" AndAlso
                    umUtilizador.UPS_Conta <> "Y6W565" AndAlso
                    umaCarta_Porte.Tipo_Pacote.ToUpper = "LTR" AndAlso
                    Not existeZonasExtendidas AndAlso umaCarta_Porte.Total_Kgs <= 0.5 AndAlso
                   {"ES", "AT", "BE", "DE", "FR", "GB", "IT", "LU", "MC", "NL", "SF", "CZ", "HR", "HU", "PL", "SI", "BG", "CY", "EE", "LT", "LV", "MT", "RO", "AL", "BA",
                    "BR", "BY", "KG", "KZ", "LY", "MA", "MD", "ME", "MK", "MZ", "RS", "RU", "TJ", "TM", "TR", "UA", "UZ", "AE", "AR", "AU", "BH", "CL", "CM", "CN", "CV",
                    "EG", "GA", "HK", "HT", "ID", "IL", "IN", "IQ", "JO", "JP", "KR", "KW", "LB", "MR", "MX", "MY", "NG", "NZ", "PE", "PH", "PS", "SA", "SG", "SK", "SN",
                    "TH", "TN", "VE", "ZA", "AF", "AG", "AI", "AM", "AO", "AS", "AW", "AZ", "BB", "BD", "BF", "BI", "BJ", "BL", "BM", "BN", "BO", "BQ", "BS", "BT", "BW",
                    "BZ", "CD", "CF", "CG", "CI", "CK", "CO", "CR", "CU", "CW", "DJ", "DM", "DO", "EC", "ER", "ET", "FJ", "FM", "GD", "GE", "GF", "GH", "GM", "GN", "GP",
                    "GQ", "GT", "GU", "GY", "HN", "JM", "KE", "KH", "KI", "KM", "KN", "KY", "LA", "LC", "LK", "LR", "LS", "MG", "MH", "ML", "MM", "MN", "MO", "MP", "MQ",
                    "MS", "MU", "MV", "MW", "NA", "NC", "NE", "NI", "NP", "OM", "PA", "PF", "PG", "PK", "PW", "PY", "QA", "RE", "RW", "SB", "SC", "SL", "SR", "SV", "SX",
                    "SZ", "TC", "TD", "TG", "TL", "TO", "TT", "TV", "TZ", "UG", "UY", "VC", "VG", "VI", "VN", "VU", "WF", "WS", "YE", "YT", "ZM", "ZW"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) Then

                    umUtilizador.UPS_Conta = "1A559W"
                    umaCarta_Porte.ContaTerceiros = "1A559W"

                ElseIf umaCarta_Porte.Servico.ToLower = "eurosaver" AndAlso umUtilizador.UPS_Conta <> "Y5523Y" AndAlso
                                        umUtilizador.UPS_Conta <> "Y6W565" AndAlso
                                        umaCarta_Porte.Tipo_Pacote.ToUpper <> "LTR" AndAlso
                                        Not existeZonasExtendidas AndAlso
                                        umaCarta_Porte.Total_Kgs <= 5 AndAlso
                                        Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) <= 5 AndAlso
                                        umaCarta_Porte.PaisDestinatario.ToUpper <> "CH" AndAlso
                                        umaCarta_Porte.PaisDestinatario.ToUpper <> "IC" AndAlso
                    (umTotalAlturaMaisLarguraMaisComprimento + umTotalComprimento < 3 AndAlso umTotalComprimento <= 1 AndAlso umTotalLargura <= 1 AndAlso umTotalAltura <= 1) Then
                    ' Non-LTR parcels outside CH and IC, capped at 5 kg on both actual and
                    ' volumetric weight, with the same size limits as the first block. For
                    ' example, Total_Kgs 3 with a PesoV sum of 6 gives a maximum of 6, which is
                    ' over 5, so this branch is skipped.
                    umUtilizador.UPS_Conta = "1A559W"
                    umaCarta_Porte.ContaTerceiros = "1A559W"
                ElseIf umaCarta_Porte.Servico.ToLower = "eurosaver" AndAlso umUtilizador.UPS_Conta <> "Y5523Y" AndAlso
                                    umUtilizador.UPS_Conta <> "Y6W565" AndAlso
                                    umaCarta_Porte.Tipo_Pacote.ToUpper <> "LTR" AndAlso
                                    Not existeZonasExtendidas AndAlso
                                    umaCarta_Porte.Total_Kgs <= 5 AndAlso
                                    Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) <= 5 AndAlso
                                    {"CH"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) AndAlso
                                    umaCarta_Porte.Total_Pacotes = 1 AndAlso
                                    (umTotalAlturaMaisLarguraMaisComprimento + umTotalComprimento < 3 AndAlso umTotalComprimento <= 1 AndAlso umTotalLargura <= 1 AndAlso umTotalAltura <= 1) Then
                    ' CH gets its own branch because it must also be a single package; a
                    ' multi-package CH parcel drops to the fallback.
                    umUtilizador.UPS_Conta = "1A559W"
                    umaCarta_Porte.ContaTerceiros = "1A559W"
                Else

                    ' Reached when no eurosaver rule matched, including for every other service.
                    ' An empty ContaUPS leaves both accounts unchanged.
                    If Not String.IsNullOrEmpty(umaCarta_Porte.Servico_Ficha.ContaUPS) Then
                        umUtilizador.UPS_Conta = umaCarta_Porte.Servico_Ficha.ContaUPS
                        umaCarta_Porte.ContaTerceiros = umaCarta_Porte.Servico_Ficha.ContaUPS
                    End If
                End If
            Else

                '110/2019
                If umaCarta_Porte.Servico.ToLower = "eurosaver" AndAlso umUtilizador.UPS_Conta <> "Y5523Y" AndAlso
                        umUtilizador.UPS_Conta <> "Y6W565" AndAlso
                        umaCarta_Porte.Tipo_Pacote.ToUpper = "LTR" AndAlso
                        Not existeZonasExtendidas AndAlso umaCarta_Porte.Total_Kgs <= 0.5 AndAlso
                       {"ES", "AT", "BE", "DE", "FR", "GB", "IT", "LU", "MC", "NL", "SF", "CZ", "HR", "HU", "PL", "SI", "BG", "CY", "EE", "LT", "LV", "MT", "RO", "AL", "BA",
                        "BR", "BY", "KG", "KZ", "LY", "MA", "MD", "ME", "MK", "MZ", "RS", "RU", "TJ", "TM", "TR", "UA", "UZ", "AE", "AR", "AU", "BH", "CL", "CM", "CN", "CV",
                        "EG", "GA", "HK", "HT", "ID", "IL", "IN", "IQ", "JO", "JP", "KR", "KW", "LB", "MR", "MX", "MY", "NG", "NZ", "PE", "PH", "PS", "SA", "SG", "SK", "SN",
                        "TH", "TN", "VE", "ZA", "AF", "AG", "AI", "AM", "AO", "AS", "AW", "AZ", "BB", "BD", "BF", "BI", "BJ", "BL", "BM", "BN", "BO", "BQ", "BS", "BT", "BW",
                        "BZ", "CD", "CF", "CG", "CI", "CK", "CO", "CR", "CU", "CW", "DJ", "DM", "DO", "EC", "ER", "ET", "FJ", "FM", "GD", "GE", "GF", "GH", "GM", "GN", "GP",
                        "GQ", "GT", "GU", "GY", "HN", "JM", "KE", "KH", "KI", "KM", "KN", "KY", "LA", "LC", "LK", "LR", "LS", "MG", "MH", "ML", "MM", "MN", "MO", "MP", "MQ",
                        "MS", "MU", "MV", "MW", "NA", "NC", "NE", "NI", "NP", "OM", "PA", "PF", "PG", "PK", "PW", "PY", "QA", "RE", "RW", "SB", "SC", "SL", "SR", "SV", "SX",
                        "SZ", "TC", "TD", "TG", "TL", "TO", "TT", "TV", "TZ", "UG", "UY", "VC", "VG", "VI", "VN", "VU", "WF", "WS", "YE", "YT", "ZM", "ZW"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) Then
                    ' Outside the two day windows, the LTR rule and its country list are the same
                    ' as inside them, so both copies must be edited together.
                    umUtilizador.UPS_Conta = "1A559W"
                    umaCarta_Porte.ContaTerceiros = "1A559W"

                ElseIf umaCarta_Porte.Servico.ToLower = "eurosaver" AndAlso umUtilizador.UPS_Conta <> "Y5523Y" AndAlso
                                   umUtilizador.UPS_Conta <> "Y6W565" AndAlso
                                   umaCarta_Porte.Tipo_Pacote.ToUpper <> "LTR" AndAlso
                                   Not existeZonasExtendidas AndAlso
                                   umaCarta_Porte.Total_Kgs <= 10 AndAlso
                                   Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) <= 10 AndAlso
                                   umaCarta_Porte.PaisDestinatario.ToUpper <> "CH" AndAlso
                                   umaCarta_Porte.PaisDestinatario.ToUpper <> "IC" AndAlso
                                        umTotalAlturaMaisLarguraMaisComprimento + umTotalComprimento < 3 AndAlso (umTotalComprimento <= 1) AndAlso umTotalLargura <= 1 AndAlso umTotalAltura <= 1 Then

                    ' Same shape as the window branch but with a 10 kg cap. Total_Kgs 8 with a
                    ' volumetric sum of 9.5 gives a maximum of 9.5, which passes here but would
                    ' fail the 5 kg cap on days 1 to 8.
                    umUtilizador.UPS_Conta = "1A559W"
                    umaCarta_Porte.ContaTerceiros = "1A559W"
                ElseIf umaCarta_Porte.Servico.ToLower = "eurosaver" AndAlso umUtilizador.UPS_Conta <> "Y5523Y" AndAlso
                                    umUtilizador.UPS_Conta <> "Y6W565" AndAlso
                                    umaCarta_Porte.Tipo_Pacote.ToUpper <> "LTR" AndAlso
                                    Not existeZonasExtendidas AndAlso
                                    umaCarta_Porte.Total_Kgs <= 10 AndAlso
                                    Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) <= 10 AndAlso
                                    {"CH"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) AndAlso
                                    umaCarta_Porte.Total_Pacotes = 1 AndAlso
                                    umTotalAlturaMaisLarguraMaisComprimento + umTotalComprimento < 3 AndAlso (umTotalComprimento <= 1) AndAlso umTotalLargura <= 1 AndAlso umTotalAltura <= 1 Then
                    ' CH again needs a single package and the 10 kg cap on both weights.
                    umUtilizador.UPS_Conta = "1A559W"
                    umaCarta_Porte.ContaTerceiros = "1A559W"

                ElseIf Not String.IsNullOrEmpty(umaCarta_Porte.Servico_Ficha.ContaUPS) Then
                    umUtilizador.UPS_Conta = umaCarta_Porte.Servico_Ficha.ContaUPS
                    umaCarta_Porte.ContaTerceiros = umaCarta_Porte.Servico_Ficha.ContaUPS
                End If
            End If
        End If

        ' Third block, for euroexpress. The cap is 35 kg, GB, SF, WL and IC are left out, and the
        ' client codes 729, 8151, 805 and A805 never move to 1A559W here.
        If umaCarta_Porte.PagamentoPortes = Classes.PagamentoPortesTipo.Cliente Then

            Dim umTotalPesoVolumétrico As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.PesoV)), Decimal)
            Dim existeZonasExtendidas As Boolean
            existeZonasExtendidas = DAL.dalCartas_Porte.GetInstance.getSeZonaExtentidaUPS(umaCarta_Porte.CodigoPostalDestinatario, umaCarta_Porte.CidadeDestinatario, umaCarta_Porte.PaisDestinatario)
            Dim umTotalAlturaMaisLarguraMaisComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle((x.Altura * 2) + (x.Largura * 2))), Decimal)
            Dim umTotalComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Comprimento)), Decimal)
            Dim umTotalLargura As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Largura)), Decimal)
            Dim umTotalAltura As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Altura)), Decimal)


            ' Cliente is matched by exact string against the four codes, so a code with different
            ' casing or padding is not excluded.
            If umaCarta_Porte.Servico.ToLower = "euroexpress" AndAlso umUtilizador.UPS_Conta <> "Y5523Y" AndAlso
                 umUtilizador.UPS_Conta <> "Y6W565" AndAlso
                 umaCarta_Porte.Tipo_Pacote.ToUpper <> "LTR" AndAlso
                 Not existeZonasExtendidas AndAlso
                 umaCarta_Porte.Total_Kgs <= 35 AndAlso
                 Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) <= 35 AndAlso
                 umTotalAlturaMaisLarguraMaisComprimento + umTotalComprimento < 3 AndAlso (umTotalComprimento <= 1) AndAlso umTotalLargura <= 1 AndAlso umTotalAltura <= 1 AndAlso
                 Not {"GB", "SF", "WL", "IC"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) AndAlso
                 Not {"729", "8151", "805", "A805"}.Contains(umaCarta_Porte.Cliente) Then

                umUtilizador.UPS_Conta = "1A559W"
                umaCarta_Porte.ContaTerceiros = "1A559W"
            ElseIf umaCarta_Porte.Servico.ToLower = "euroexpress" AndAlso umUtilizador.UPS_Conta <> "Y5523Y" AndAlso
                                                                              umUtilizador.UPS_Conta <> "Y6W565" AndAlso
                                                                              umaCarta_Porte.Tipo_Pacote.ToUpper <> "LTR" AndAlso
                                                                              Not existeZonasExtendidas AndAlso
                                                                              umaCarta_Porte.Total_Kgs <= 35 AndAlso
                                                                              Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) <= 35 AndAlso
                                                                              umTotalAlturaMaisLarguraMaisComprimento + umTotalComprimento < 3 AndAlso
                                                                              umaCarta_Porte.Total_Pacotes = 1 AndAlso
                                                                              (umTotalComprimento <= 1 AndAlso umTotalLargura <= 1 AndAlso umTotalAltura <= 1) AndAlso
                                                                              {"CH"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) AndAlso
                                                                              Not {"729", "8151", "805", "A805"}.Contains(umaCarta_Porte.Cliente) Then
                ' The CH branch repeats the 35 kg and size limits and adds the single-package
                ' test.
                umUtilizador.UPS_Conta = "1A559W"
                umaCarta_Porte.ContaTerceiros = "1A559W"

            ElseIf umaCarta_Porte.Servico.ToLower = "euroexpress" AndAlso umUtilizador.UPS_Conta <> "Y5523Y" AndAlso
                                        umUtilizador.UPS_Conta <> "Y6W565" AndAlso
                                        umaCarta_Porte.Tipo_Pacote.ToUpper = "LTR" AndAlso
                                        Not existeZonasExtendidas AndAlso
                                        (umaCarta_Porte.Total_Kgs Or Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico)) <= 0.5 AndAlso
                                        {"ES", "AT", "BE", "DE", "FR", "IT", "LU", "MC", "NL", "CZ", "HR", "HU", "PL", "SI", "SK", "BG", "CY", "EE", "LT",
                                        "LV", "MT", "RO", "AL", "BA", "BR", "BY", "DZ", "KG", "KV", "KZ", "MA", "MD", "ME", "MK", "RS", "RU", "TR", "UA",
                                        "AE", "AR", "AU", "BH", "CL", "CN", "EG", "HK", "ID", "IL", "IN", "JO", "JP", "KW", "LB", "MR", "MX", "MY", "NG",
                                        "NZ", "PE", "PH", "RU", "SA", "SG", "SN", "TH", "TN", "TW", "ZA", "AM", "AS", "BB", "BM", "BN", "BO", "BS", "BT",
                                        "CO", "CR", "DO", "EC", "FJ", "FM", "GE", "GF", "GM", "GP", "GT", "HN", "JM", "KE", "KH", "KN", "LA", "LC", "LK",
                                        "MM", "MO", "MP", "MU", "MV", "MW", "NA", "NC", "NE", "NP", "OM", "PA", "PF", "PG", "PK", "QA", "RE", "SB", "SP",
                                        "SR", "SW", "TA", "TT", "VN", "VU", "WF", "WS"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) Then

                ' The LTR country list here differs from the eurosaver one: it leaves out GB and
                ' adds codes such as TW. The two lists must be kept separately.
                umUtilizador.UPS_Conta = "1A559W"
                umaCarta_Porte.ContaTerceiros = "1A559W"
            ElseIf Not String.IsNullOrEmpty(umaCarta_Porte.Servico_Ficha.ContaUPS) Then
                ' The fallback runs whenever this block's rules fail and ContaUPS is set, so it
                ' can overwrite a 1A559W chosen by an earlier block for a different service.
                umUtilizador.UPS_Conta = umaCarta_Porte.Servico_Ficha.ContaUPS
                umaCarta_Porte.ContaTerceiros = umaCarta_Porte.Servico_Ficha.ContaUPS
            End If

        End If


        ' Fourth block: femastandard cartas now on 1A559W move to 4778V7 when too heavy, too large
        ' or in an extended zone. This block also applies the ContaUPS fallback when its own test
        ' fails, so 1A559W survives only if ContaUPS is empty or equal to it.
        If umaCarta_Porte.PagamentoPortes = Classes.PagamentoPortesTipo.Cliente Then

            Dim umTotalPesoVolumétrico As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.PesoV)), Decimal)
            Dim existeZonasExtendidas As Boolean
            existeZonasExtendidas = DAL.dalCartas_Porte.GetInstance.getSeZonaExtentidaUPS(umaCarta_Porte.CodigoPostalDestinatario, umaCarta_Porte.CidadeDestinatario, umaCarta_Porte.PaisDestinatario)
            Dim umTotalAlturaMaisLarguraMaisComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle((x.Altura * 2) + (x.Largura * 2))), Decimal)
            Dim umTotalComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Comprimento)), Decimal)

            ' Over 40 kg on either weight moves the account. Total_Kgs 38 with a volumetric sum of
            ' 45 gives a maximum of 45, which moves it to 4778V7. The size test is strictly above
            ' 3, while the first block needed strictly below 3. A size measure of exactly 3.0
            ' therefore never gets 1A559W from the first block and never triggers the move here.
            If umaCarta_Porte.Servico.ToLower = "femastandard" AndAlso umUtilizador.UPS_Conta = "1A559W" AndAlso
                (umaCarta_Porte.Total_Kgs > 40 OrElse
                    Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) > 40 OrElse
                    ((umTotalAlturaMaisLarguraMaisComprimento + (umTotalComprimento)) > 3) OrElse
                    (existeZonasExtendidas)) Then
                umUtilizador.UPS_Conta = "4778V7"
                umaCarta_Porte.ContaTerceiros = "4778V7"


            ElseIf Not String.IsNullOrEmpty(umaCarta_Porte.Servico_Ficha.ContaUPS) Then
                umUtilizador.UPS_Conta = umaCarta_Porte.Servico_Ficha.ContaUPS
                umaCarta_Porte.ContaTerceiros = umaCarta_Porte.Servico_Ficha.ContaUPS
            End If
        End If

        ' Fifth block: eurosaver cartas on 1A559W move to 4778V7 for IC, for CH with several
        ' packages or in an extended zone, and for other countries at 60 kg or more, above size 3
        ' or in an extended zone.
        If umaCarta_Porte.PagamentoPortes = Classes.PagamentoPortesTipo.Cliente Then


            Dim umTotalPesoVolumétrico As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.PesoV)), Decimal)
            Dim existeZonasExtendidas As Boolean
            existeZonasExtendidas = DAL.dalCartas_Porte.GetInstance.getSeZonaExtentidaUPS(umaCarta_Porte.CodigoPostalDestinatario, umaCarta_Porte.CidadeDestinatario, umaCarta_Porte.PaisDestinatario)
            Dim umTotalAlturaMaisLarguraMaisComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle((x.Altura * 2) + (x.Largura * 2))), Decimal)
            Dim umTotalComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Comprimento)), Decimal)

            ' IC moves to 4778V7 unconditionally, with no weight or size test.
            If umaCarta_Porte.Servico.ToLower = "eurosaver" AndAlso umUtilizador.UPS_Conta = "1A559W" AndAlso {"IC"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) Then
                umUtilizador.UPS_Conta = "4778V7"
                umaCarta_Porte.ContaTerceiros = "4778V7"


            ElseIf umaCarta_Porte.Servico.ToLower = "eurosaver" AndAlso umUtilizador.UPS_Conta = "1A559W" AndAlso
                    {"CH"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) AndAlso umaCarta_Porte.Total_Pacotes > 1 Then
                ' Any CH carta with more than one package moves regardless of weight.
                umUtilizador.UPS_Conta = "4778V7"
                umaCarta_Porte.ContaTerceiros = "4778V7"


            ElseIf umaCarta_Porte.Servico.ToLower = "eurosaver" AndAlso umUtilizador.UPS_Conta = "1A559W" AndAlso
                    {"CH"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) AndAlso umaCarta_Porte.Total_Pacotes = 1 AndAlso
                    existeZonasExtendidas = True Then
                ' A single-package CH carta moves only when its destination is an extended zone.
                umUtilizador.UPS_Conta = "4778V7"
                umaCarta_Porte.ContaTerceiros = "4778V7"


            ElseIf umaCarta_Porte.Servico.ToLower = "eurosaver" AndAlso umUtilizador.UPS_Conta = "1A559W" AndAlso
               umaCarta_Porte.PaisDestinatario.ToUpper <> "CH" AndAlso
               umaCarta_Porte.PaisDestinatario.ToUpper <> "IC" AndAlso
                (umaCarta_Porte.Total_Kgs >= 60 OrElse
                    Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) >= 60 OrElse
                    ((umTotalAlturaMaisLarguraMaisComprimento + (umTotalComprimento)) > 3) OrElse
                    (existeZonasExtendidas)) Then
                ' The weight test here is at least 60, so exactly 60 kg moves, unlike the
                ' femastandard rule, which needs more than 40.
                umUtilizador.UPS_Conta = "4778V7"
                umaCarta_Porte.ContaTerceiros = "4778V7"


            ElseIf Not String.IsNullOrEmpty(umaCarta_Porte.Servico_Ficha.ContaUPS) Then
                umUtilizador.UPS_Conta = umaCarta_Porte.Servico_Ficha.ContaUPS
                umaCarta_Porte.ContaTerceiros = umaCarta_Porte.Servico_Ficha.ContaUPS
            End If
        End If

        ' Sixth block, for euroexpress on 1A559W. It has the same structure as the eurosaver
        ' block, but the unconditional countries are GB, SF, WL and IC.
        If umaCarta_Porte.PagamentoPortes = Classes.PagamentoPortesTipo.Cliente Then

            Dim umTotalPesoVolumétrico As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.PesoV)), Decimal)
            Dim existeZonasExtendidas As Boolean
            existeZonasExtendidas = DAL.dalCartas_Porte.GetInstance.getSeZonaExtentidaUPS(umaCarta_Porte.CodigoPostalDestinatario, umaCarta_Porte.CidadeDestinatario, umaCarta_Porte.PaisDestinatario)
            Dim umTotalAlturaMaisLarguraMaisComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle((x.Altura * 2) + (x.Largura * 2))), Decimal)
            Dim umTotalComprimento As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.Comprimento)), Decimal)

            ' Euroexpress on 1A559W moves to 4778V7 for GB, SF, WL and IC, with no weight or size
            ' test.
            If umaCarta_Porte.Servico.ToLower = "euroexpress" AndAlso umUtilizador.UPS_Conta = "1A559W" AndAlso {"GB", "SF", "WL", "IC"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) Then
                umUtilizador.UPS_Conta = "4778V7"
                umaCarta_Porte.ContaTerceiros = "4778V7"


            ElseIf umaCarta_Porte.Servico.ToLower = "euroexpress" AndAlso umUtilizador.UPS_Conta = "1A559W" AndAlso
                    {"CH"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) AndAlso umaCarta_Porte.Total_Pacotes > 1 Then
                umUtilizador.UPS_Conta = "4778V7"
                umaCarta_Porte.ContaTerceiros = "4778V7"

            ElseIf umaCarta_Porte.Servico.ToLower = "euroexpress" AndAlso umUtilizador.UPS_Conta = "1A559W" AndAlso
                    {"CH"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) AndAlso umaCarta_Porte.Total_Pacotes = 1 AndAlso
                    existeZonasExtendidas = True Then
                umUtilizador.UPS_Conta = "4778V7"
                umaCarta_Porte.ContaTerceiros = "4778V7"


            ElseIf umaCarta_Porte.Servico.ToLower = "euroexpress" AndAlso umUtilizador.UPS_Conta = "1A559W" AndAlso
                   Not {"CH", "GB", "SF", "WL", "IC"}.Contains(umaCarta_Porte.PaisDestinatario.ToUpper) AndAlso
                (umaCarta_Porte.Total_Kgs >= 60 OrElse
                    Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) >= 60 OrElse
                    ((umTotalAlturaMaisLarguraMaisComprimento + (umTotalComprimento)) > 3) OrElse
                    (existeZonasExtendidas)) Then
                ' For non-CH countries outside the unconditional list, the move needs at least 60
                ' kg, a size above 3, or an extended zone.
                umUtilizador.UPS_Conta = "4778V7"
                umaCarta_Porte.ContaTerceiros = "4778V7"


            ElseIf Not String.IsNullOrEmpty(umaCarta_Porte.Servico_Ficha.ContaUPS) Then
                umUtilizador.UPS_Conta = umaCarta_Porte.Servico_Ficha.ContaUPS
                umaCarta_Porte.ContaTerceiros = umaCarta_Porte.Servico_Ficha.ContaUPS
            End If
        End If
        ' These Y6W565 blocks run after all Cliente blocks and test the carta's ContaTerceiros, so
        ' they see the account the rules left behind.
        If umaCarta_Porte.ContaTerceiros = "Y6W565" AndAlso umaCarta_Porte.Servico.ToLower = "femastdcaixa" Then




            ' When the user is on 1A559W with ContaTerceiros Y6W565, payment is forced to Cliente
            ' and ContaTerceiros is cleared. The emptiness check further down then refills it with
            ' the user's UPS_Conta.
            If umaCarta_Porte.Servico.ToLower = "femastdcaixa" AndAlso umUtilizador.UPS_Conta = "1A559W" AndAlso umUtilizador.ContaTerceiros = "Y6W565" Then
                umUtilizador.UPS_Conta = "1A559W"
                umaCarta_Porte.PagamentoPortes = Classes.PagamentoPortesTipo.Cliente
                umaCarta_Porte.ContaTerceiros = ""


            ElseIf Not String.IsNullOrEmpty(umaCarta_Porte.Servico_Ficha.ContaUPS) Then
                ' Otherwise the service file's ContaUPS replaces both accounts when set, which
                ' takes the carta off Y6W565.
                umUtilizador.UPS_Conta = umaCarta_Porte.Servico_Ficha.ContaUPS
                umaCarta_Porte.ContaTerceiros = umaCarta_Porte.Servico_Ficha.ContaUPS
            End If
        End If


        ' For eurosaver on Y6W565, only US shipments between 1.5 kg and 18 kg on both weights stay
        ' client-paid on 1A559W.
        If umaCarta_Porte.ContaTerceiros = "Y6W565" AndAlso umaCarta_Porte.Servico.ToLower = "eurosaver" Then

            Dim umTotalPesoVolumétrico As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.PesoV)), Decimal)


            ' For example, Total_Kgs 2 with a volumetric sum of 20 gives a maximum of 20, which is
            ' over 18, so the carta takes the else branch.
            If umUtilizador.UPS_Conta = "1A559W" AndAlso umUtilizador.ContaTerceiros = "Y6W565" AndAlso
                umaCarta_Porte.Total_Kgs >= 1.5 AndAlso
                Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) >= 1.5 AndAlso
                umaCarta_Porte.Total_Kgs <= 18 AndAlso
                Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) <= 18 AndAlso
                umaCarta_Porte.PaisDestinatario.ToUpper = "US" Then
                umUtilizador.UPS_Conta = "1A559W"
                umaCarta_Porte.PagamentoPortes = Classes.PagamentoPortesTipo.Cliente
                umaCarta_Porte.ContaTerceiros = ""

            Else
                ' Every eurosaver Y6W565 carta that fails the US test copies its payment type and
                ' ContaTerceiros from the user record. This may undo the client payment the rules
                ' assumed.
                umaCarta_Porte.PagamentoPortes = umUtilizador.PagamentoPortes
                umaCarta_Porte.ContaTerceiros = umUtilizador.ContaTerceiros
            End If
        End If

        ' For euroexpress on Y6W565, the window is US and 0.5 kg to 22 kg on both weights; at
        ' exactly 0.5 or 22 the carta still qualifies.
        If umaCarta_Porte.ContaTerceiros = "Y6W565" AndAlso umaCarta_Porte.Servico.ToLower = "euroexpress" Then

            Dim umTotalPesoVolumétrico As Decimal = CType(umaCarta_Porte.Pacotes.Sum(Function(x) Convert.ToSingle(x.PesoV)), Decimal)


            ' Total_Kgs 20 with a volumetric sum of 25 gives a maximum of 25, which is over 22, so
            ' the carta keeps Y6W565 and its current payment type.
            If umUtilizador.UPS_Conta = "1A559W" AndAlso umUtilizador.ContaTerceiros = "Y6W565" AndAlso
               {"1A559W", "4778V7", "4792V5", "Y6W565"}.Contains(umaCarta_Porte.ContaTerceiros) AndAlso
                umaCarta_Porte.Total_Kgs >= 0.5 AndAlso
                Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) >= 0.5 AndAlso
                umaCarta_Porte.Total_Kgs <= 22 AndAlso
                Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) <= 22 AndAlso
                umaCarta_Porte.PaisDestinatario.ToUpper = "US" Then
                umUtilizador.UPS_Conta = "1A559W"
                umaCarta_Porte.PagamentoPortes = Classes.PagamentoPortesTipo.Cliente
                umaCarta_Porte.ContaTerceiros = ""
            ElseIf Not {"1A559W", "4778V7", "4792V5", "Y6W565"}.Contains(umaCarta_Porte.ContaTerceiros) AndAlso
                umaCarta_Porte.Total_Kgs >= 0.5 AndAlso
                Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) >= 0.5 AndAlso
                umaCarta_Porte.Total_Kgs <= 22 AndAlso
                Math.Max(umaCarta_Porte.Total_Kgs, umTotalPesoVolumétrico) <= 22 Then
                umaCarta_Porte.PagamentoPortes = Classes.PagamentoPortesTipo.Transportado

            End If

        End If

        ' An empty ContaTerceiros, whether cleared above or never set, falls back to the user's
        ' final UPS_Conta. This gives the billing validation below an account to check.
        If String.IsNullOrEmpty(umaCarta_Porte.ContaTerceiros) Then
            umaCarta_Porte.ContaTerceiros = umUtilizador.UPS_Conta
        End If

        ' Only the prepaid object is created here. The three lookup results stay Nothing until a
        ' query finds a match.
        Dim umaContaTerceirosTransportPrepaidInvoice As New Classes.clsContaTerceiros
        Dim umaContaTerceirosTransportReverseInvoice As Classes.clsContaTerceiros
        Dim umaContaTerceirosDutiesTaxesPayorInvoice As Classes.clsContaTerceiros
        Dim umaContaTerceirosDutiesTaxesReverseInvoice As Classes.clsContaTerceiros

        ' pre-paid invoice
        umaContaTerceirosTransportReverseInvoice = (From i As Classes.clsContaTerceiros In getContasUPS() Where i.Conta = umaCarta_Porte.ContaTerceiros AndAlso i.CodigoPostal = umaCarta_Porte.ContaTerceirosCodigoPostal AndAlso i.Pais = umaCarta_Porte.ContaTerceirosPais).FirstOrDefault
        ' This is matched on the account alone and is read only by the branch where the client
        ' pays customs, which takes its postal code and country from it.
        umaContaTerceirosDutiesTaxesReverseInvoice = (From i As Classes.clsContaTerceiros In getContasUPS() Where i.Conta = umUtilizador.UPS_Conta AndAlso umUtilizador.Codigo_Postal = umUtilizador.Codigo_Postal).FirstOrDefault
        ' The shared UPS account list is searched first. The user's own third-party accounts are
        ' used only when it has no entry matching account, postal code and country together.
        If umaContaTerceirosTransportReverseInvoice Is Nothing Then
            umaContaTerceirosTransportReverseInvoice = (From i As Classes.clsContaTerceiros In umUtilizador.ContasTerceiros Where i.Conta = umaCarta_Porte.ContaTerceiros AndAlso i.CodigoPostal = umaCarta_Porte.ContaTerceirosCodigoPostal AndAlso i.Pais = umaCarta_Porte.ContaTerceirosPais).FirstOrDefault
        End If
        ' On a match, the stored Conta, postal code and country are copied back onto the carta.
        ' With no match, the carta keeps the values it already had.
        If Not umaContaTerceirosTransportReverseInvoice Is Nothing Then
            umaCarta_Porte.ContaTerceiros = umaContaTerceirosTransportReverseInvoice.Conta
            umaCarta_Porte.ContaTerceirosCodigoPostal = umaContaTerceirosTransportReverseInvoice.CodigoPostal
            umaCarta_Porte.ContaTerceirosPais = umaContaTerceirosTransportReverseInvoice.Pais
        End If
        ' The billing account sent to UPS is always built fresh from the carta's final fields, not
        ' taken from the lookup object.
        umaContaTerceirosTransportPrepaidInvoice.Conta = umaCarta_Porte.ContaTerceiros
        umaContaTerceirosTransportPrepaidInvoice.CodigoPostal = umaCarta_Porte.ContaTerceirosCodigoPostal
        umaContaTerceirosTransportPrepaidInvoice.Pais = umaCarta_Porte.ContaTerceirosPais

        ' The account, postal code and country are checked in that order, and the first empty one
        ' stops the method before any number is drawn or UPS is called.
        If String.IsNullOrEmpty(umaContaTerceirosTransportPrepaidInvoice.Conta) Then
            Throw New Exception("Tem de especificar a conta de faturação.")
        End If
        If String.IsNullOrEmpty(umaContaTerceirosTransportPrepaidInvoice.CodigoPostal) Then
            Throw New Exception("Tem de especificar o código postal da conta de faturação.")
        End If
        If String.IsNullOrEmpty(umaContaTerceirosTransportPrepaidInvoice.Pais) Then
            Throw New Exception("Tem de especificar o país da conta de faturação.")
        End If

        ' When customs payment is Outro, this whole section is skipped and the duties payor stays
        ' Nothing when passed to Insert.
        If umaCarta_Porte.PagamentoDespesasAlfandegarias <> Classes.PagamentoPortesTipo.Outro Then

            ' When the client pays customs, the account is the user's UPS_Conta after all the
            ' rules, so it follows any switch to 1A559W or 4778V7.
            If umaCarta_Porte.PagamentoDespesasAlfandegarias = Classes.PagamentoPortesTipo.Cliente Then
                umaCarta_Porte.PagamentoDespesasAlfandegariasConta = umUtilizador.UPS_Conta
                umaCarta_Porte.PagamentoDespesasAlfandegariasCodigoPostal = umaContaTerceirosDutiesTaxesReverseInvoice.CodigoPostal
                umaCarta_Porte.PagamentoDespesasAlfandegariasPais = umaContaTerceirosDutiesTaxesReverseInvoice.Pais
            Else
                ' For other payers, the same two-stage lookup as for billing is used, matching the
                ' carta's customs account, postal code and country.
                umaContaTerceirosDutiesTaxesPayorInvoice = (From i As Classes.clsContaTerceiros In getContasUPS() Where i.Conta = umaCarta_Porte.PagamentoDespesasAlfandegariasConta AndAlso i.CodigoPostal = umaCarta_Porte.PagamentoDespesasAlfandegariasCodigoPostal AndAlso i.Pais = umaCarta_Porte.PagamentoDespesasAlfandegariasPais).FirstOrDefault
                If umaContaTerceirosDutiesTaxesPayorInvoice Is Nothing Then
                    umaContaTerceirosDutiesTaxesPayorInvoice = (From i As Classes.clsContaTerceiros In umUtilizador.ContasTerceiros Where i.Conta = umaCarta_Porte.PagamentoDespesasAlfandegariasConta AndAlso i.CodigoPostal = umaCarta_Porte.PagamentoDespesasAlfandegariasCodigoPostal AndAlso i.Pais = umaCarta_Porte.PagamentoDespesasAlfandegariasPais).FirstOrDefault
                End If
                If Not umaContaTerceirosDutiesTaxesPayorInvoice Is Nothing Then
                    umaCarta_Porte.PagamentoDespesasAlfandegariasConta = umaContaTerceirosDutiesTaxesPayorInvoice.Conta
                    umaCarta_Porte.PagamentoDespesasAlfandegariasCodigoPostal = umaContaTerceirosDutiesTaxesPayorInvoice.CodigoPostal
                    umaCarta_Porte.PagamentoDespesasAlfandegariasPais = umaContaTerceirosDutiesTaxesPayorInvoice.Pais
                End If
            End If

            ' As with billing, the payor object is rebuilt from the carta's customs fields whether
            ' or not a lookup matched.
            umaContaTerceirosDutiesTaxesPayorInvoice = New Classes.clsContaTerceiros
            umaContaTerceirosDutiesTaxesPayorInvoice.Conta = umaCarta_Porte.PagamentoDespesasAlfandegariasConta
            umaContaTerceirosDutiesTaxesPayorInvoice.CodigoPostal = umaCarta_Porte.PagamentoDespesasAlfandegariasCodigoPostal
            umaContaTerceirosDutiesTaxesPayorInvoice.Pais = umaCarta_Porte.PagamentoDespesasAlfandegariasPais


            ' Each empty field throws with its own message, checked in the order account, postal
            ' code, country.
            If String.IsNullOrEmpty(umaContaTerceirosDutiesTaxesPayorInvoice.Conta) Then
                Throw New Exception("Tem de especificar a conta de pagamento de taxas alfandegárias.")
            End If
            If String.IsNullOrEmpty(umaContaTerceirosDutiesTaxesPayorInvoice.CodigoPostal) Then
                Throw New Exception("Tem de especificar o código postal da conta de pagamento de taxas alfandegárias.")
            End If
            If String.IsNullOrEmpty(umaContaTerceirosDutiesTaxesPayorInvoice.Pais) Then
                Throw New Exception("Tem de especificar o país da conta de pagamento de taxas alfandegárias.")
            End If
        End If

        ' getNextNumber runs only when Serie is empty, and only after all validation has passed,
        ' so a carta rejected above draws no number.
        If String.IsNullOrEmpty(umaCarta_Porte.Serie) Then
            getNextNumber(umaCarta_Porte)
        End If

        ' Insert receives the user's possibly rewritten UPS_Conta with the user's own UPS_User and
        ' UPS_Pass, plus Servico_Ext. Operacao is wrapped in a lambda and passed as the callback.
        ' Using disposes the returned DataTable once the labels are built.
        Using resultado As DataTable = Integration.Fornecedores.UPS.Service.Insert(umaCarta_Porte, umUtilizador.UPS_Conta, umUtilizador.UPS_User, umUtilizador.UPS_Pass, umaCarta_Porte.Servico_Ext, Sub()
                                                                                                                                                                                                Operacao()
                                                                                                                                                                                            End Sub, umaContaTerceirosTransportPrepaidInvoice, Etiqueta, umaContaTerceirosDutiesTaxesPayorInvoice)
            ' A Nothing result stores no labels, and the method ends without error.
            If Not resultado Is Nothing Then
                Dim lista As New List(Of Classes.clsEtiqueta)
                For Each r As DataRow In resultado.Rows
                    ' Each row must have the ID, Imagem, CartaPorte and TipoEtiqueta columns. The
                    ' carta ID is parsed with New Guid, which throws FormatException if it is not
                    ' in Guid form.
                    lista.Add(New Classes.clsEtiqueta With {.Carta_Porte = New Guid(umaCarta_Porte.ID), .Pacote = r("ID"), .Etiqueta = r("Imagem"), .Carta_Porte_Ext = r("CartaPorte"), .Tipo = r("TipoEtiqueta")})
                Next
                With DAL.dalCartas_Porte.GetInstance
                    ' All labels from one UPS call are passed to the data layer together in a
                    ' single Inserir_Etiquetas call.
                    .Inserir_Etiquetas(lista)
                End With
            End If
        End Using
    End Sub



#End Region


End Class
