''' <summary>
''' Resolves each scanned barcode to a waybill, stores the scans that resolve and returns the rest
''' as errors. Registar does the work for a whole list inside one EmTransacao call, and both Inserir
''' and SessoesPicagem.InserirLeituras call it. VerificarBarCodePicagem is a separate read that
''' reports which of a set of barcodes already have scans within a date range.
''' </summary>
Public Class Picagens
    Inherits dalBase

    Public Shared Function GetInstance() As Picagens
        Return New Picagens()
    End Function

    ''' <summary>
    ''' Stores each scan whose barcode names a waybill (its number, external number or a parcel's
    ''' barcode); the others come back as errors, kept with their session when they have one.
    ''' </summary>
    Friend Shared Function Registar(ByVal Lista As List(Of Picagem)) As List(Of ErroPicagem)
        Dim erros As New List(Of ErroPicagem)
        EmTransacao(Sub() Lista.ForEach(Sub(p)
                                            ' The barcode may match the waybill number, its
                                            ' external number or, through the LEFT JOIN, any
                                            ' parcel barcode of that waybill. A waybill with
                                            ' several parcels can yield several rows, so LIMIT 1
                                            ' keeps one. A Nothing barcode is sent as an empty
                                            ' string.
                                            p.CartaPorte = CStr(Valor("SELECT c.cartaporte FROM cartas_porte c LEFT JOIN cp_pacotes k ON k.carta_porte = c.carta_porte AND k.serie = c.serie " &
                                                                      "WHERE c.cartaporte = @p0 OR c.num_carta_porte_ext = @p0 OR k.barcode = @p0 LIMIT 1", If(p.BarCode, "")))
                                            If p.CartaPorte IsNot Nothing Then
                                                ' The scan's key is read back from the "picagem"
                                                ' column of the row that was inserted.
                                                p.Picagem = CLng(InserirEntidade("picagens", p)("picagem"))
                                                Return
                                            End If
                                            Dim umErro As New ErroPicagem With {.BarCode = p.BarCode, .Erro = "Carta de porte não encontrada"}
                                            erros.Add(umErro)
                                            ' Errors are stored only for scans that carry a
                                            ' session; without one they appear only in the
                                            ' returned list.
                                            If Not String.IsNullOrEmpty(p.Sessao) Then Executar("INSERT INTO sessoes_picagem_erros (sessao, barcode, erro) VALUES (@p0, @p1, @p2)", p.Sessao, p.BarCode, umErro.Erro)
                                        End Sub))
        Return erros
    End Function

    Public Function Inserir(ByVal Lista As List(Of Picagem)) As List(Of ErroPicagem)
        Return Registar(Lista)
    End Function

    Public Function VerificarBarCodePicagem(ByVal Lista As List(Of String), ByVal DataInicio As Date, ByVal DataFim As Date) As List(Of String)
        ' Each barcode appears once. The end day is inclusive: DataFim of 3 Jan admits data up to,
        ' but not including, 4 Jan 00:00.
        Return Coluna(Of String)("SELECT DISTINCT barcode FROM picagens WHERE barcode = ANY(@p0) AND data >= @p1::date AND data < @p2::date + 1 ORDER BY barcode",
                                 Lista.ToArray(), DataInicio, DataFim)
    End Function

End Class
