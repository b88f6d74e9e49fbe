' Entry point for service data that mostly forwards calls to dalServicos unchanged. Some members
' store the GetInstance() result in the shared field first, while others call GetInstance()
' inline; both reach the same data-layer methods. Only GravarServicoPacotePesos and
' GravarServicoZona check their input, and they throw an Exception with a user-facing message
' before the data layer is reached. ImprimirTabela is the one member that passes data-layer output
' on to TransReports.Gerar and returns what that builds.
Imports System.Collections.Generic
Imports Classes
Imports DAL

Public Class bllServicos
    Inherits bllBase

    ''' <summary>
    ''' Only the members that assign this field use it, and each reassigns it before use. Members
    ''' that call GetInstance() inline leave it untouched.
    ''' </summary>
    Private Shared adp_aux As dalServicos

    Public Shared Sub Inserir(ByVal umServico As clsServicos)
        adp_aux = dalServicos.GetInstance()
        adp_aux.Inserir(umServico)
    End Sub

    Public Shared Sub Eliminar(ByVal Servico As String)
        adp_aux = dalServicos.GetInstance()
        adp_aux.Eliminar(Servico)
    End Sub

    Public Shared Sub Alterar(ByVal umServico As clsServicos)
        adp_aux = dalServicos.GetInstance()
        adp_aux.Alterar(umServico)
    End Sub

    Public Shared Function Lista() As List(Of clsServicos)
        adp_aux = dalServicos.GetInstance()
        Return adp_aux.Lista()
    End Function

    ''' <summary>
    ''' Lista has three overloads: one with no arguments, one with an Empresa filter, and a paged
    ''' one further down that returns a clsJQLista instead of a list.
    ''' </summary>
    Public Shared Function Lista(Empresa As String) As List(Of clsServicos)
        adp_aux = dalServicos.GetInstance()
        Return adp_aux.Lista(Empresa)
    End Function

    Public Shared Function Lista_2() As List(Of clsServicos)
        adp_aux = dalServicos.GetInstance()
        Return adp_aux.Lista_2()
    End Function

    Public Shared Function ListaAtivos() As List(Of clsServicos)
        Return dalServicos.GetInstance().ListaAtivos()
    End Function

    Public Shared Function ListaAtivosETiposDeVolumes() As List(Of clsServicos)
        Return dalServicos.GetInstance().ListaAtivosETiposDeVolumes()
    End Function

    ''' <summary>
    ''' The data-layer method has a different name, getVolumetriaServico. The arguments go through
    ''' in the same order, codigo then servico.
    ''' </summary>
    Public Shared Function VolumetriaServicos(ByVal codigo As String, ByVal servico As String) As List(Of clsVolumetriaServico)
        Return dalServicos.GetInstance().getVolumetriaServico(codigo, servico)
    End Function

    ''' <summary>
    ''' Both update methods forward straight to the data layer. No range check is made here, so a
    ''' zero or negative valor or peso reaches it as given.
    ''' </summary>
    Public Shared Sub UpdateValorVolumetria(valor As Decimal, carta_porte As String, peso As Decimal)
        dalServicos.GetInstance().UpdateValorVolumetria(valor, carta_porte, peso)
    End Sub

    Public Shared Sub UpdateValorPesoCPPacotes(serie As String, carta_porte As String, peso As Decimal)
        dalServicos.GetInstance().UpdateValorPesoCPPacotes(serie, carta_porte, peso)
    End Sub

    Public Shared Function Servico_Pais(ByVal Pais As String, ByVal Cliente As String) As DataTable
        adp_aux = dalServicos.GetInstance()
        Return adp_aux.Servico_Pais(Pais, Cliente)
    End Function

    Public Shared Function Ficha(ByVal Servico As String) As clsServicos
        adp_aux = dalServicos.GetInstance()
        Return adp_aux.Ficha(Servico)
    End Function

    ''' <summary>
    ''' Pagina and Tamanho are Int16, so callers are limited to values up to 32767. The sort field,
    ''' the Boolean order and the search field, text and condition are passed through without any
    ''' check here.
    ''' </summary>
    Public Shared Function Lista(ByVal Pagina As Int16, ByVal Tamanho As Int16, ByVal Campo_Ordenacao As String, ByVal Ordem As Boolean, ByVal Pesquisa_Campo As String, ByVal Pesquisa_Texto As String, ByVal Pesquisa_Condicao As String) As clsJQLista
        adp_aux = dalServicos.GetInstance()
        Return adp_aux.Lista(Pagina, Tamanho, Campo_Ordenacao, Ordem, Pesquisa_Campo, Pesquisa_Texto, Pesquisa_Condicao)
    End Function


    Public Shared Function getServicoClientesZonas(servico As String) As List(Of clsZona_Clientes)
        Return dalServicos.GetInstance().getServicoClientesZonas(servico)
    End Function

    Public Shared Sub GravarServicoPacotePesos(ByVal umRegisto As ServicoPacotesPesos)

        ' Validation runs before the data layer is called, so nothing is written on bad input. A
        ' missing Pacote or Pesos list throws at once.
        If (String.IsNullOrEmpty(umRegisto.Pacote)) Then Throw New Exception("Tem de especificar o tipo de pacote!")
        If (umRegisto.Pesos Is Nothing) Then Throw New Exception("Tem de especificar os pesos!")
        ' Drops zero and negative weights and replaces the caller's list with the filtered copy,
        ' so the caller sees the change afterwards. For example, {0, 2.5, -1} becomes {2.5}, while
        ' {0, -1} becomes empty and throws on the next line.
        umRegisto.Pesos = umRegisto.Pesos.Where(Function(x) x > 0).ToList
        If (umRegisto.Pesos.Count = 0) Then Throw New Exception("Tem de especificar os pesos!")

        dalServicos.GetInstance().GravarServicoPacotePesos(umRegisto)

    End Sub

    ''' <summary>
    ''' Takes a Long id, unlike the String-keyed members, and no check is made on it here.
    ''' </summary>
    Public Shared Sub deleteServicoPacote(ByVal ServicoPacote As Long)

        dalServicos.GetInstance().deleteServicoPacote(ServicoPacote)

    End Sub

    Public Shared Sub GravarServicoZona(ByVal umRegisto As ServicoZona)

        ' Follows the same pattern as GravarServicoPacotePesos: Zona and Tipo must be non-empty
        ' and Paises must be present before anything is saved.
        If (String.IsNullOrEmpty(umRegisto.Zona)) Then Throw New Exception("Tem de especificar a zona!")
        If (String.IsNullOrEmpty(umRegisto.Tipo)) Then Throw New Exception("Tem de especificar o tipo de zona!")
        If (umRegisto.Paises Is Nothing) Then Throw New Exception("Tem de especificar os paises!")
        ' Keeps only entries with a non-empty Pais and writes the filtered list back onto
        ' umRegisto. If every entry has an empty Pais, the check below throws with the same
        ' message as a missing list.
        umRegisto.Paises = umRegisto.Paises.Where(Function(x) (Not String.IsNullOrEmpty(x.Pais))).ToList
        If (umRegisto.Paises.Count = 0) Then Throw New Exception("Tem de especificar os paises!")

        dalServicos.GetInstance().GravarServicoZona(umRegisto)

    End Sub

    Public Shared Sub deleteServicoZona(ByVal ServicoZona As Long)

        dalServicos.GetInstance().deleteServicoZona(ServicoZona)

    End Sub

    Public Shared Function getModosFaturacao() As List(Of ModoFaturacao)

        Return dalServicos.GetInstance().getModosFaturacao()

    End Function

    Public Shared Function getCustosAdicionais() As List(Of ServicoCustoAdicional)

        Return dalServicos.GetInstance().getCustosAdicionais()

    End Function

    Public Shared Function ServicosPaisCodigoPostal(PaisOrigem As String, ByVal PaisDestino As String, ByVal Cliente As String, ByVal CodigoPostalOrigem As String, ByVal CodigoPostalDestino As String, ByVal ServicoAtual As String) As List(Of clsServicos)

        Return dalServicos.GetInstance().ServicosPaisCodigoPostal(PaisOrigem, PaisDestino, Cliente, CodigoPostalOrigem, CodigoPostalDestino, ServicoAtual)

    End Function

    Public Shared Function getServicoPesosECustosAdicionais(ByVal Servico As String, ByVal Cliente As String) As ClienteServicoPrecos

        Return dalServicos.GetInstance().getServicoPesosECustosAdicionais(Servico, Cliente)

    End Function

    ''' <summary>
    ''' Operador is forwarded alongside the record, and neither is validated in this layer.
    ''' </summary>
    Public Shared Sub gravarServicoClientePesosECustosAdicionaisPrecos(ByVal umRegisto As ClienteServicoPrecos, ByVal Operador As String)

        dalServicos.GetInstance().gravarServicoClientePesosECustosAdicionaisPrecos(umRegisto, Operador)

    End Sub

    Public Shared Function ImprimirTabela(ByVal Cliente As String, ByVal Servicos As List(Of String), ByVal Tipo As String, ByVal Agrupar As Boolean) As Classes.EtiquetaPDFReturn

        ' Tipo is used twice: once to select the price tables here, and again as an argument to
        ' the report generator together with Agrupar.
        Dim modelosTrabalho As List(Of EmpresaClienteServicoPrecos) = dalServicos.GetInstance().getEmpresaClienteTabelaPrecos(Cliente, Servicos, Tipo)

        Return TransReports.Gerar.ImprimirTabela(modelosTrabalho, Tipo, Agrupar)

    End Function

    Public Shared Function getServicosTaxas() As List(Of clsSimples)
        Return dalServicos.GetInstance().getServicosTaxas
    End Function


    ''' <summary>
    ''' All eight values, including the dimensions and the volume count, reach the data layer
    ''' unchanged, so zero or negative sizes are not rejected here.
    ''' </summary>
    Public Shared Function ver_Precos(ByVal Cliente As String,
                                      ByVal Pais As String,
                                      ByVal Tipo_Pacote As String,
                                      ByVal Peso As Decimal,
                                      ByVal comprimento As Decimal,
                                      ByVal largura As Decimal,
                                      ByVal altura As Decimal,
                                      ByVal Volumes As Integer) As DataTable
        Return dalServicos.GetInstance().ver_Precos(Cliente, Pais, Tipo_Pacote, Peso, comprimento, largura, altura, Volumes)
    End Function


    Public Shared Sub GravarServicoTipoVolumeExtra(ByVal umRegisto As ServicoTipoVolumeExtra)
        dalServicos.GetInstance().GravarServicoTipoVolumeExtra(umRegisto)
    End Sub

    Public Shared Sub EliminarServicoTipoVolumeExtra(ByVal umRegisto As ServicoTipoVolumeExtra)
        dalServicos.GetInstance().EliminarServicoTipoVolumeExtra(umRegisto)
    End Sub


    ''' <summary>
    ''' Valor and Operador are forwarded with the service and cost keys, and no check on Valor is
    ''' done here.
    ''' </summary>
    Public Shared Sub AlterarCustoAdicionalValorTodosClientes(ByVal Servico As String, ByVal CustoAdicional As String, ByVal Valor As Decimal, Operador As String)
        dalServicos.GetInstance().AlterarCustoAdicionalValorTodosClientes(Servico, CustoAdicional, Valor, Operador)
    End Sub

    Public Shared Function Pesquisa_Nome(ByVal Servico As String) As clsSimples
        Return dalServicos.GetInstance().Pesquisa_Nome(Servico)

    End Function


    ''' <summary>
    ''' The two percentages and the Boolean flags are forwarded positionally in declared order, so
    ''' that order must match the data-layer signature. Nothing here stops ClienteOrigem from
    ''' equalling ClienteDestino or rejects an empty Servicos list.
    ''' </summary>
    Public Shared Sub CopiarTabelas(ByVal ClienteOrigem As String, ByVal ClienteDestino As String, ByVal Servicos As List(Of String), ByVal EliminarTabelas As Boolean, ByVal PercentagemImportacao As Decimal, ByVal PercentagemExportacao As Decimal, TiposVolumesExtras As Boolean, CustosAdicionais As Boolean, Pesos As Boolean, PesosAdicionais As Boolean, Desconto As Boolean)
        dalServicos.GetInstance().CopiarTabelas(ClienteOrigem, ClienteDestino, Servicos, EliminarTabelas, PercentagemImportacao, PercentagemExportacao, TiposVolumesExtras, CustosAdicionais, Pesos, PesosAdicionais, Desconto)

    End Sub

End Class
