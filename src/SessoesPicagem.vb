''' <summary>
''' Gives scanning sessions a business layer. It forwards inserts of sessions, readings, boxes and
''' errors, plus lookups, closing and removal of a consignment note, to the DAL.SessoesPicagem
''' singleton. Imprimir picks the printout by the session's company code. For one code it builds
''' sender and centre addresses from the branch; otherwise it produces a single session report.
''' InserirCaixa and InserirErro are instance methods, so they need a SessoesPicagem object, while
''' the rest are shared.
''' </summary>
Public Class SessoesPicagem
    Inherits bllBase

    Shared adp_aux As DAL.SessoesPicagem

    Shared Sub Inserir(ByVal umaSesso As Classes.SessaoPicagem)
        adp_aux = DAL.SessoesPicagem.GetInstance
        adp_aux.Inserir(umaSesso)
    End Sub

    Shared Sub InserirLeitura(ByVal umaLeitura As Classes.Picagem)
        adp_aux = DAL.SessoesPicagem.GetInstance
        adp_aux.InserirLeitura(umaLeitura)
    End Sub

    ''' <summary>
    ''' Unlike InserirLeitura, this takes a batch and returns the DAL's list of ErroPicagem.
    ''' </summary>
    Shared Function InserirLeituras(ByVal leituras As List(Of Classes.Picagem)) As List(Of Classes.ErroPicagem)
        Return DAL.SessoesPicagem.GetInstance.InserirLeituras(leituras)
    End Function

    Sub InserirCaixa(ByVal umaCaixa As Classes.SessaoPicagemCaixa)
        adp_aux = DAL.SessoesPicagem.GetInstance
        adp_aux.InserirCaixa(umaCaixa)
    End Sub

    Sub InserirErro(ByVal umErro As Classes.SessaoPicagemErro)
        adp_aux = DAL.SessoesPicagem.GetInstance
        adp_aux.InserirErro(umErro)
    End Sub

    Shared Function Ficha(ByVal Sessao As String) As Classes.SessaoPicagem
        Return DAL.SessoesPicagem.GetInstance.Ficha(Sessao)
    End Function

    Shared Function Lista(ByVal Empresa As String, ByVal Filial As String) As List(Of Classes.SessaoPicagem)
        Return DAL.SessoesPicagem.GetInstance.Lista(Empresa, Filial)
    End Function

    ''' <summary>
    ''' Dia is a nullable date and is passed to the DAL unchanged.
    ''' </summary>
    Shared Function Lista(ByVal Empresa As String, ByVal Dia As Date?, ByVal Filial As String) As List(Of Classes.SessaoPicagem)
        Return DAL.SessoesPicagem.GetInstance.Lista(Empresa, Dia, Filial)
    End Function

    Shared Sub Fechar(ByVal Sessao As String)
        DAL.SessoesPicagem.GetInstance.Fechar(Sessao)
    End Sub

    Shared Function Imprimir(ByVal umaSessao As Classes.SessaoPicagem, ByVal umaFilial As Classes.Filial) As List(Of Classes.EtiquetaPDFReturn)
        Dim Etiquetas As List(Of Classes.EtiquetaPDFReturn)

        ' ToUpper makes the comparison ignore case, so "cttex" also matches.
        If umaSessao.Empresa.ToUpper = "CTTEX" Then
            ' Only name, first address line, postcode, city, phone and email are copied from the
            ' branch into new clsMorada objects, so the other fields keep their defaults.
            Dim Remetente As New Classes.clsMorada

            Remetente.Nome = umaFilial.Morada.Nome
            Remetente.Morada1 = umaFilial.Morada.Morada1
            Remetente.CodigoPostal = umaFilial.Morada.CodigoPostal
            Remetente.Cidade = umaFilial.Morada.Cidade
            Remetente.Telefone = umaFilial.Morada.Telefone
            Remetente.Email = umaFilial.Morada.Email

            Dim Centro As New Classes.clsMorada

            Centro.Nome = umaFilial.Centro.Nome
            Centro.Morada1 = umaFilial.Centro.Morada1
            Centro.CodigoPostal = umaFilial.Centro.CodigoPostal
            Centro.Cidade = umaFilial.Centro.Cidade
            Centro.Telefone = umaFilial.Centro.Telefone
            Centro.Email = umaFilial.Centro.Email

            ' This path can return several labels, while the other wraps one report in a
            ' single-item list.
            Etiquetas = TransReports.Gerar.GerarCTTFecho(umaSessao, Remetente, Centro)
        Else
            Etiquetas = {TransReports.Gerar.ImprimirSessao(umaSessao)}.ToList()
        End If

        Return Etiquetas
    End Function

    Shared Sub EliminarCartaPorte(ByVal SessaoPicagem As String, ByVal CartaPorte As String, ByVal Operador As String)
        DAL.SessoesPicagem.GetInstance.EliminarCartaPorte(SessaoPicagem, CartaPorte, Operador)
    End Sub

End Class
