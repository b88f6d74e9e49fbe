' Validates consignment-note requests and hands them to the DAL.PedidosCartaPorte singleton, one
' at a time or as a batch where invalid entries are dropped after a message box. The listing and
' error-registration calls pass straight through to the same singleton. ConverterPedidoCartaPorte
' maps one request onto a clsCartas_Porte with one package per box, splitting the total weight
' evenly. It reads both addresses without checking them, so it relies on the non-Nothing addresses
' that Valida demands.
Imports DAL
Imports Classes

Public Class PedidosCartaPorte

    ''' <summary>
    ''' Throws on the first missing address, checking the sender before the recipient, and otherwise
    ''' returns True. It never returns False, so callers learn of a failure only through the
    ''' exception.
    ''' </summary>
    Shared Function Valida(ByVal Pedido As PedidoCartaPorte) As Boolean
        Dim Erros As String = ""

        If Pedido.MoradaRemetente Is Nothing Then
            Throw New Exception("Morada do remetente inválida")
        End If

        If Pedido.MoradaDestinatario Is Nothing Then
            Throw New Exception("Morada do destinatário inválida")
        End If

        If Erros <> "" Then Throw New Exception(Erros)

        Return True

    End Function

    ''' <summary>
    ''' Each request is validated on its own and a failure is shown in a message box. Only the
    ''' requests that pass are then passed to the data layer.
    ''' </summary>
    Shared Sub Inserir(ByVal Lista As List(Of PedidoCartaPorte))
        Dim Validos As New List(Of PedidoCartaPorte)
        Lista.ForEach(Sub(Pedido As PedidoCartaPorte)
                          Try
                              Valida(Pedido)
                              Validos.Add(Pedido)
                          Catch ex As Exception
                              ' IndexOf gives the zero-based position of the first matching entry
                              ' in Lista, so the first request in the list is reported as 0.
                              MsgBox("Erro no pedido: " & Lista.IndexOf(Pedido) & Environment.NewLine & ex.Message)
                          End Try
                      End Sub)

        ' Runs even when every request failed, and then passes an empty list.
        DAL.PedidosCartaPorte.GetInstance.Inserir(Validos)
    End Sub

    ''' <summary>
    ''' Unlike the batch overload, a validation failure here propagates to the caller and nothing is
    ''' inserted.
    ''' </summary>
    Shared Sub Inserir(ByVal Pedido As PedidoCartaPorte)
        Valida(Pedido)
        DAL.PedidosCartaPorte.GetInstance.Inserir(Pedido)
    End Sub

    Shared Function ListaPendentes() As List(Of PedidoCartaPorte)
        Return DAL.PedidosCartaPorte.GetInstance.ListaPendentes()
    End Function

    Shared Function ListaPendentesEmErro() As List(Of PedidoCartaPorte)
        Return DAL.PedidosCartaPorte.GetInstance.ListaPendentesEmErro()
    End Function

    Shared Sub RegistarErros(ByVal Erros As List(Of PedidoCartaPorte))
        DAL.PedidosCartaPorte.GetInstance.RegistarErros(Erros)
    End Sub

    ''' <summary>
    ''' A Nothing request gives back Nothing rather than throwing.
    ''' </summary>
    Shared Function ConverterPedidoCartaPorte(ByVal umPedido As PedidoCartaPorte) As clsCartas_Porte
        Dim res As clsCartas_Porte = Nothing

        If umPedido IsNot Nothing Then
            res = New clsCartas_Porte
            res.Pacotes = New List(Of clsCP_Pacotes)

            res.CartaPorte = umPedido.CartaPorte
            ' The last five characters of CartaPorte become the numeric note number and the first
            ' three the series, so "ABC00042" gives series "ABC" and number 42. CInt throws if
            ' those five characters are not numeric.
            res.Carta_Porte = CInt(Right(umPedido.CartaPorte, 5))
            res.Serie = Left(umPedido.CartaPorte, 3)
            res.Utilizador = "casa"
            res.Cliente = umPedido.Cliente
            res.Servico = umPedido.Servico

            res.NomeRemetente = umPedido.MoradaRemetente.Nome
            res.De = umPedido.MoradaRemetente.Contacto
            res.TelefoneRemetente = umPedido.MoradaRemetente.Telefone
            res.Morada1Remetente = umPedido.MoradaRemetente.Morada1
            res.Morada2Remetente = umPedido.MoradaRemetente.Morada2
            res.PaisRemetente = umPedido.MoradaRemetente.Pais
            res.CodigoPostalRemetente = umPedido.MoradaRemetente.CodigoPostal
            res.CidadeRemetente = umPedido.MoradaRemetente.Cidade
            res.USA_EstadoRemetente = umPedido.MoradaRemetente.Estado
            res.EmailRemetente = umPedido.MoradaRemetente.Email

            res.NomeDestinatario = umPedido.MoradaDestinatario.Nome
            res.Para = umPedido.MoradaDestinatario.Contacto
            res.TelefoneDestinatario = umPedido.MoradaDestinatario.Telefone
            res.Morada1Destinatario = umPedido.MoradaDestinatario.Morada1
            res.Morada2Destinatario = umPedido.MoradaDestinatario.Morada2
            res.PaisDestinatario = umPedido.MoradaDestinatario.Pais
            res.CodigoPostalDestinatario = umPedido.MoradaDestinatario.CodigoPostal
            res.CidadeDestinatario = umPedido.MoradaDestinatario.Cidade
            res.USA_EstadoDestinatario = umPedido.MoradaDestinatario.Estado
            res.EmailDestinatario = umPedido.MoradaDestinatario.Email
            res.Tipo_Destinatario = "E"c

            ' Any positive COD marks the note as cash on delivery, and the amount is copied to
            ' Valor whatever its sign.
            res.Contra_Reembolso = umPedido.COD > 0
            res.Valor = umPedido.COD

            res.Total_Kgs = umPedido.PesoTotal
            res.Total_Pacotes = umPedido.NCaixas

            res.ReferenciaCliente = umPedido.Referencia
            res.Pedido_Documento = umPedido.DAC
            res.Pedido_Documento_Observacoes = umPedido.Observacoes
            res.Tipo_Pacote = umPedido.TipoPacote

            ' Packages are numbered from 1. When NCaixas is 0 or less the loop never runs, so the
            ' division below is never reached with a zero count and the note has no packages.
            For x = 0 To umPedido.NCaixas - 1
                Dim pack As New clsCP_Pacotes

                pack.Id_Pacote = x + 1
                pack.Descricao = umPedido.DescricaoVolumes
                ' The value is divided by 100, so 40 becomes 0.4.
                pack.Altura = umPedido.Altura / 100
                pack.Comprimento = umPedido.Altura / 100
                pack.Largura = umPedido.Altura / 100
                ' The total weight is split evenly, so 10 over 4 boxes gives 2.5 per package.
                pack.Peso = umPedido.PesoTotal / umPedido.NCaixas
                pack.Tipo_Pacote = umPedido.TipoPacote

                res.Pacotes.Add(pack)
            Next
        End If

        Return res
    End Function
End Class
