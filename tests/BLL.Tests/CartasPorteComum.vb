Imports Classes

''' <summary>Waybill set-up shared by tests: a client, a service and a note, made through the BLL.</summary>
Public Module CartasPorteComum

    ''' <summary>
    ''' Builds a client from fixed defaults and lets the caller's action change it before saving. It
    ''' then inserts the client when Ficha finds no record for the username, or updates it through
    ''' Alterar with "teste". The result is read back with FichaCompleta, so callers get the stored
    ''' record rather than the object built here.
    ''' </summary>
    Public Function NovoCliente(Optional ByVal ajustar As Action(Of clsUtilizadores) = Nothing) As clsUtilizadores
        Dim u As New clsUtilizadores With {.Username = Chave("C"), .Nome = "Cliente", .Codigo_Postal = "1000-001", .Localidade = "Lisboa", .Pais = "PT", .Filial = "sede", .Particular = False}
        If ajustar IsNot Nothing Then ajustar(u)
        ' The update branch matters when ajustar sets a fixed username, as with "a0076", which can
        ' already exist from an earlier run.
        If bllUtilizadores.Ficha(u.Username) Is Nothing Then bllUtilizadores.Inserir(u) Else bllUtilizadores.Alterar(u, "teste")
        Return bllUtilizadores.FichaCompleta(u.Username)
    End Function

    ''' <summary>A fixed name is made once, then reset.</summary>
    Public Function NovoServico(Optional ByVal Empresa As String = "", Optional ByVal Servico As String = Nothing) As clsServicos
        ' If(Servico, ...) replaces only Nothing, so an explicit name such as "CTT19B2C" is kept
        ' and an empty string would be kept too.
        Dim s As New clsServicos With {.Servico = If(Servico, Chave("S")), .Ativo = True, .Empresa = Empresa, .Empresa_Servico = "STD", .Cobranca = True, .DAC = True, .Seguro = True,
            .Conversao = 0.0002D, .N_Volumes_MAX = 9, .Peso_Max = 99, .Peso_Max_CP = 999, .Volumetria_MAX = 999, .Volumetria_Max_CP = 999, .Largura_MAX = 9, .Comprimento_MAX = 9, .Altura_MAX = 9, .PerimetroMAX = 99}
        ' Alterar rewrites an existing fixed-name service with these same flags and limits, which
        ' is the reset the summary refers to.
        If bllServicos.Ficha(s.Servico) Is Nothing Then bllServicos.Inserir(s) Else bllServicos.Alterar(s)
        Return bllServicos.Ficha(s.Servico)
    End Function

    ''' <summary>
    ''' Builds an unsaved Lisbon-to-Porto note. From Servico only the name is read, so a bare
    ''' clsServicos with just Servico set is enough. Each of the n packages weighs 2 kg, so n = 2
    ''' gives the 4 kg the tests expect as Total_Kgs.
    ''' </summary>
    Public Function NovaCarta(ByVal Cliente As clsUtilizadores, ByVal Servico As clsServicos, Optional ByVal n As Integer = 1) As clsCartas_Porte
        Dim cp As New clsCartas_Porte With {.Cliente = Cliente.Username, .Utilizador = Cliente.Username, .Servico = Servico.Servico, .Tipo_Pacote = "PKG",
            .NomeRemetente = "R", .Morada1Remetente = "Rua 1", .CodigoPostalRemetente = "1000-001", .CidadeRemetente = "Lisboa", .PaisRemetente = "PT",
            .NomeDestinatario = "D", .TelefoneDestinatario = "910 000 000", .Morada1Destinatario = "Rua 2", .CodigoPostalDestinatario = "4000-001",
            .CidadeDestinatario = "Porto", .PaisDestinatario = "PT", .ReferenciaCliente = Chave("R"), .Pacotes = New List(Of clsCP_Pacotes)}
        ' An n of zero or less leaves Pacotes empty.
        For i = 1 To n
            cp.Pacotes.Add(New clsCP_Pacotes With {.Descricao = "Caixa", .Peso = 2, .Altura = 0.2D, .Largura = 0.2D, .Comprimento = 0.2D})
        Next
        Return cp
    End Function

    ''' <summary>An in-house note stored through bllCartas_Porte.Inserir, read back.</summary>
    Public Function CartaGravada(Optional ByVal Cliente As clsUtilizadores = Nothing, Optional ByVal n As Integer = 1) As clsCartas_Porte
        ' Each call makes a fresh service, and makes a fresh client only when none is passed.
        Dim cp = NovaCarta(If(Cliente, NovoCliente()), NovoServico(), n)
        bllCartas_Porte.Inserir(cp)
        ' Inserir fills Carta_Porte and Serie on cp, and the read-back uses them.
        Return bllCartas_Porte.Ficha(cp.Carta_Porte, cp.Serie)
    End Function

End Module
