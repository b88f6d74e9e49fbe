Imports Classes

Public Class ReferenciasTests

    <Fact>
    Public Sub Series_CRUD()
        Dim s = Chave("SR")
        ' The lambda changes Numero from 7 to 8; s follows as the key argument.
        Ciclo(GetType(bllSeries), New clsSeries With {.Serie = s, .Descricao = "Faturas", .Numero = 7}, Sub(x) x.Numero = 8, s)
    End Sub

    <Fact>
    Public Sub RegrasIva_CRUD()
        ' CharLivre is given every existing Codigo.
        Dim c = CharLivre(bllRegras_Iva.Lista().Select(Function(x) x.Codigo))
        Ciclo(GetType(bllRegras_Iva), New clsRegras_Iva With {.Codigo = c, .Descricao = "Normal", .Taxa = 23D}, Sub(x) x.Taxa = 6D, c)
    End Sub

    <Fact>
    Public Sub RegistoClientes_CRUD_ExisteRegistos()
        Dim id = Chave("R")
        Ciclo(GetType(bllRegisto_Clientes), New clsRegisto_Clientes With {.ID = id, .Nome = "Ana", .Email = "ana@exemplo.pt"},
            Sub(x)
                Assert.True(bllRegisto_Clientes.Existe_Registos())
                x.Email = "outro@exemplo.pt"
            End Sub, id)
    End Sub

    <Fact>
    Public Sub Mencad_CRUD()
        Dim cp = Chave("", 5)
        ' This record's key is two values, the country "ES" and the postcode cp.
        Ciclo(GetType(bllMencad), New clsMencad With {.Pais = "ES", .Codigo_Postal = cp, .Localidade = "Ceuta"}, Sub(x) x.Localidade = "Melilla", "ES", cp)
    End Sub

    <Fact>
    Public Sub Cargos_CRUD()
        Dim c = Chave("CG")
        Ciclo(GetType(bllCargos), New clsCargos With {.Cargo = c, .Descricao = "Motorista"}, Sub(x) x.Descricao = "Estafeta", c)
    End Sub

    <Fact>
    Public Sub Estados_CRUD_Listas()
        Dim e = Chave("ES")
        ' The internal state is created outside Ciclo, so it is deleted explicitly at the end.
        bllEstados.Inserir(New clsEstados With {.Estado = e & "I", .Interno = True})
        Ciclo(GetType(bllEstados), New clsEstados With {.Estado = e, .Descricao = "Ausente", .PDA = True, .TipoIncidencia = TiposIncidencia.Entrega},
            Sub(x)
                ' Only the PDA state is listed for PDAs; the internal one is not.
                Assert.Contains(bllEstados.ListaPDAs(), Function(y) y.Estado = e)
                Assert.DoesNotContain(bllEstados.ListaPDAs(), Function(y) y.Estado = e & "I")
                ' Incidences are filtered by type: Entrega lists e, and Recolha does not.
                Assert.DoesNotContain(bllEstados.ListaIncidencias(TiposIncidencia.Recolha), Function(y) y.Estado = e)
                Assert.Contains(bllEstados.ListaEstadosInternos(), Function(y) y.Estado = e & "I")
                Assert.Contains(bllEstados.ListaIncidencias(TiposIncidencia.Entrega), Function(y) y.Estado = e AndAlso y.Descricao = "Ausente")
                ' e is not internal until the lambda sets Interno = True below.
                Assert.DoesNotContain(bllEstados.ListaEstadosInternos(), Function(y) y.Estado = e)
                x.Interno = True
            End Sub, e)
        bllEstados.Eliminar(e & "I")
    End Sub

    <Fact>
    Public Sub Configuracao_CRUD()
        Dim p = Chave("CFG")
        Ciclo(GetType(bllConfiguracao), New clsConfiguracao With {.Propriedade = p, .Valor = "1"}, Sub(x) x.Valor = "2", p)
    End Sub

    <Fact>
    Public Sub Parametros_GuardaELeAsPastas()
        ' Other tests read these folders: the values stay the same folders, and change on every run.
        Dim antes = bllConfiguracao.Parametros()
        Dim t = IO.Directory.CreateDirectory("/tmp/transportes-tabelas").FullName
        Dim a = IO.Directory.CreateDirectory("/tmp/transportes-anexos").FullName
        ' Appending "/" when the stored value already names this folder makes the new value differ
        ' from the previous one. For example, a stored "/tmp/transportes-tabelas" becomes
        ' "/tmp/transportes-tabelas/", and on the next run the original path is written back.
        Dim novo As New clsParametros With {.PastaTabelas = If(antes.PastaTabelas = t, t & "/", t), .PastaAnexos = If(antes.PastaAnexos = a, a & "/", a)}
        bllConfiguracao.Inserir(novo)
        Dim lidos = bllConfiguracao.Parametros()
        Assert.Equal(novo.PastaTabelas, lidos.PastaTabelas)
        Assert.Equal(novo.PastaAnexos, lidos.PastaAnexos)
    End Sub

    <Fact>
    Public Sub Pesos_CRUD()
        Dim s = Chave("S")
        ' The key is made of the service, the package and the weight.
        Ciclo(GetType(bllPesos), New clsPesos With {.Servico = s, .Pacote = "CX", .Peso = 5D, .Descricao = "Até 5 kg"}, Sub(x) x.Descricao = "5 kg", s, "CX", 5D)
    End Sub

    <Fact>
    Public Sub TiposPacote_CRUD_Lista2()
        Dim p = Chave("PC")
        Ciclo(GetType(bllTipos_Pacote), New clsTipos_Pacote With {.Pacote = p, .Descricao = "Caixa"},
            Sub(x)
                ' Lista_2 returns a table; Select() with no filter gives all its rows.
                Assert.Contains(bllTipos_Pacote.Lista_2().Select(), Function(r) r("pacote") = p)
                x.Descricao = "Envelope"
            End Sub, p)
    End Sub

    <Fact>
    Public Sub TipoServico_CRUD_Lista2()
        ' CharLivre is given every existing Tipo.
        Dim t = CharLivre(bllTipo_Servico.Lista().Select(Function(x) x.Tipo))
        Ciclo(GetType(bllTipo_Servico), New clsTipo_Servico With {.Tipo = t, .Descricao = "Nacional"},
            Sub(x)
                Assert.Contains(bllTipo_Servico.Lista_2().Select(), Function(r) r("tipo") = t)
                x.Descricao = "Internacional"
            End Sub, t)
    End Sub

    <Fact>
    Public Sub TiposDestinatario_CRUD()
        ' CharLivre is given every existing TipoDestinatario.
        Dim t = CharLivre(bllTiposDestinatario.Lista().Select(Function(x) x.TipoDestinatario))
        Ciclo(GetType(bllTiposDestinatario), New clsTiposDestinatario With {.TipoDestinatario = t, .Descricao = "Empresa"}, Sub(x) x.Descricao = "Particular", t)
    End Sub

    <Fact>
    Public Sub ServicoPacotes_CRUD()
        Dim s = Chave("S")
        ' The key is the service and the package; the change made is setting Predefinido.
        Ciclo(GetType(bllServico_Pacotes), New clsServico_Pacotes With {.Servico = s, .Pacotes = "CX"}, Sub(x) x.Predefinido = True, s, "CX")
    End Sub

    <Fact>
    Public Sub Empresas_CRUD_Ativas()
        Dim e = Chave("E")
        Ciclo(GetType(bllEmpresas), New clsEmpresas With {.Empresa = e, .Nome = "Empresa " & e, .Ativo = True},
            Sub(x)
                ' An active company is listed by ListaAtivas at once, but ListaEmpresasAtivas also
                ' needs a service with Seguimento.
                Assert.Contains(bllEmpresas.ListaAtivas(), Function(y) y.Empresa = e)
                Assert.DoesNotContain(bllEmpresas.ListaEmpresasAtivas(), Function(y) y.Empresa = e)
                bllEmpresa_Servicos.Inserir(New clsEmpresa_Servicos With {.Empresa = e, .Servico = "S1", .Seguimento = True})
                Assert.Contains(bllEmpresas.ListaEmpresasAtivas(), Function(y) y.Empresa = e)
                ' The tracked service comes back with its code in Codigo.
                Assert.Equal("S1", bllEmpresas.getEmpresaServicosSeguimento(e).Single().Codigo)
                ' The service is removed before the lambda deactivates the company.
                bllEmpresa_Servicos.Eliminar(e, "S1")
                x.Ativo = False
            End Sub, e)
    End Sub

    <Fact>
    Public Sub EmpresaServicos_CRUD_Seguimento()
        Dim e = Chave("E")
        Ciclo(GetType(bllEmpresa_Servicos), New clsEmpresa_Servicos With {.Empresa = e, .Servico = "S1", .Descricao = "Normal"},
            Sub(x)
                ' Seguimento is unset at first, so no tracked services are returned, and an
                ' unknown company lists no services.
                Assert.Empty(bllEmpresas.getEmpresaServicosSeguimento(e))
                Assert.Empty(bllEmpresa_Servicos.Lista(e & "X"))
                x.Seguimento = True
            End Sub, e, "S1")
    End Sub

    <Fact>
    Public Sub ListaAtivasTodas_ComecaPorTodas()
        Dim e = Chave("E")
        bllEmpresas.Inserir(New clsEmpresas With {.Empresa = e, .Nome = "Empresa " & e, .Ativo = True})
        ' The second company does not set Ativo, so it must not be listed.
        bllEmpresas.Inserir(New clsEmpresas With {.Empresa = e & "X", .Nome = "Inativa"})
        Dim lista = bllEmpresas.ListaAtivasTodas()
        Assert.DoesNotContain(lista, Function(x) x.Empresa = e & "X")
        ' ListaAtivasTodas puts an entry "Todas" with an empty code first, ahead of the real
        ' companies.
        Assert.Equal("", lista(0).Empresa)
        Assert.Equal("Todas", lista(0).Nome)
        Assert.Contains(lista.Skip(1), Function(x) x.Empresa = e)
        bllEmpresas.Eliminar(e)
        bllEmpresas.Eliminar(e & "X")
    End Sub

End Class
