''' <summary>
''' Calls the library as a caller would: a country, a service and a client, an in-house waybill
''' with two parcels, its label as a PDF file, and its tracking.
''' </summary>
Module Program

    Sub Main()
        ' The time as HHmmss (for example "143005") makes the codes below differ from run to run.
        Dim sufixo = DateTime.Now.ToString("HHmmss")

        ' The country code takes only the last two digits, so "143005" gives "X05", while the name
        ' uses all six.
        bllPaises.Inserir(New clsPaises With {.Pais = "X" & sufixo.Substring(4), .Nome = "País " & sufixo})
        Console.WriteLine("País: " & bllPaises.Ficha("X" & sufixo.Substring(4)).Nome)

        ' The same "S" code is used again as the waybill's Servico below.
        bllServicos.Inserir(New clsServicos With {.Servico = "S" & sufixo, .Descricao = "Normal", .Ativo = True, .Empresa = "", .Conversao = 0.0002D,
            .N_Volumes_MAX = 9, .Peso_Max = 30, .Peso_Max_CP = 300, .Volumetria_MAX = 999, .Volumetria_Max_CP = 999,
            .Largura_MAX = 2, .Comprimento_MAX = 2, .Altura_MAX = 2, .PerimetroMAX = 9})
        Console.WriteLine("Serviço: " & bllServicos.Ficha("S" & sufixo).Servico)

        ' This username is used as both Cliente and Utilizador on the waybill.
        bllUtilizadores.Inserir(New clsUtilizadores With {.Username = "C" & sufixo, .Nome = "Cliente Exemplo", .Codigo_Postal = "1000-001",
            .Localidade = "Lisboa", .Pais = "PT", .Filial = "sede", .Particular = False})
        Console.WriteLine("Cliente: " & bllUtilizadores.Ficha("C" & sufixo).Nome)

        ' Carta_Porte and Serie are not set here. The lookup after Inserir reads them from this
        ' same object.
        Dim carta As New clsCartas_Porte With {.Cliente = "C" & sufixo, .Utilizador = "C" & sufixo, .Servico = "S" & sufixo, .Tipo_Pacote = "PKG",
            .NomeRemetente = "Loja", .Morada1Remetente = "Rua A 1", .CodigoPostalRemetente = "1000-001", .CidadeRemetente = "Lisboa", .PaisRemetente = "PT",
            .NomeDestinatario = "Ana", .TelefoneDestinatario = "910000000", .Morada1Destinatario = "Rua B 2", .CodigoPostalDestinatario = "4000-001",
            .CidadeDestinatario = "Porto", .PaisDestinatario = "PT", .Pacotes = New List(Of clsCP_Pacotes) From {
                New clsCP_Pacotes With {.Descricao = "Livros", .Peso = 3, .Altura = 0.3D, .Largura = 0.2D, .Comprimento = 0.4D},
                New clsCP_Pacotes With {.Descricao = "Roupa", .Peso = 1.5D, .Altura = 0.2D, .Largura = 0.2D, .Comprimento = 0.3D}}}
        bllCartas_Porte.Inserir(carta)
        Dim gravada = bllCartas_Porte.Ficha(carta.Carta_Porte, carta.Serie)
        ' The totals and state printed here come from the stored record, not from carta.
        Console.WriteLine("Carta de porte: {0}, {1} volumes, {2} kg, estado {3}", gravada.CartaPorte, gravada.Total_Pacotes, gravada.Total_Kgs, gravada.Estado)

        ' This asks for A4 labels at position 1. First() throws if no label is returned.
        Dim etiquetas = bllCartas_Porte.Carta_Porte_Etiqueta(carta.Carta_Porte, carta.Serie, FormatoEtiqueta.A4, 1)
        Dim ficheiro = IO.Path.Combine(IO.Path.GetTempPath(), gravada.CartaPorte & ".pdf")
        IO.File.WriteAllBytes(ficheiro, etiquetas.First().PDF)
        Console.WriteLine("Etiquetas: {0}, a primeira em {1}", etiquetas.Count, ficheiro)

        ' Tracking is asked for with the destination postal code as well as the number and series.
        For Each estado In bllCP_Estados.Tracking(carta.Carta_Porte, carta.Serie, carta.CodigoPostalDestinatario)
            Console.WriteLine("Tracking: {0:yyyy-MM-dd HH:mm} {1}", estado.Data, estado.Estado)
        Next
    End Sub

End Module
