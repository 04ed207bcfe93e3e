' Fuel vouchers (issued and received), fuelling notes, settled notes and issued documents.
Public Class NotasValesTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' Inserts an issued voucher for company 1 with a fixed period, payee and plate, and fails the
    ''' test if Incluir returns False. Number and date together tell vouchers apart: number 10 is
    ''' inserted on two dates below and both inserts succeed.
    ''' </summary>
    Private Shared Function Vale(ByVal pNumero As Integer, ByVal pData As Date, ByVal pValor As Decimal) As cMovValeAbastecimentoEmitido
        Dim v As New cMovValeAbastecimentoEmitido With {.Empresa = 1, .Numero = pNumero, .Data = pData, .Periodo = 1, .Valor = pValor, .NominalA = "Transportes D'Oeste", .PlacaOrigem = "ABC1234"}
        Assert.True(v.Incluir())
        Return v
    End Function

    ' What the program does on paying a voucher: loads the issued one and settles it.
    Private Shared Function Recebido(ByVal pNumero As Integer, ByVal pData As Date, ByVal pRecebimento As Date) As cMovValeAbastecimentoRecebido
        ' Only reads the issued voucher and saves nothing, so the caller chooses between Incluir
        ' and IncluirEmitido.
        Dim e As New cMovValeAbastecimentoEmitido()
        ' The value 40 stays only when no issued voucher matches the number and date. Number 13 in
        ' the settlement test is such a case, so its receipt, and the voucher IncluirEmitido
        ' creates from it, carry 40.
        Dim r As New cMovValeAbastecimentoRecebido With {.Empresa = 1, .Numero = pNumero, .Data = pData, .DataRecebimento = pRecebimento, .Valor = 40D}
        If e.LocalizarCodigo(1, pNumero, pData) Then r.Valor = e.Valor
        ' If(x, "") turns any origin field left as Nothing into an empty string, so a receipt for
        ' a missing voucher carries empty text.
        r.NominalA = If(e.NominalA, "") : r.NumeroDocumentoOrigem = If(e.NumeroDocumentoOrigem, "") : r.NomeEmitenteOrigem = If(e.NomeEmitenteOrigem, "")
        r.VeiculoOrigem = If(e.VeiculoOrigem, "") : r.PlacaOrigem = If(e.PlacaOrigem, "") : r.NomeMotoristaOrigem = If(e.NomeMotoristaOrigem, "")
        Return r
    End Function

    <Fact>
    Public Sub ValeEmitido_ExistentesEDatas()
        Vale(10, #3/5/2024#, 50D)
        Vale(10, #3/9/2024#, 70D)
        Vale(11, #3/7/2024#, 30D)
        Dim v As New cMovValeAbastecimentoEmitido()
        ' LocalizarCodigoExistente returns how many vouchers carry the number and leaves the
        ' object on the latest-dated one. Number 10 gives 2 and loads the 09/03 voucher with 70,
        ' and the payee's apostrophe comes back unchanged.
        Assert.Equal(2, v.LocalizarCodigoExistente(1, 10))
        Assert.Equal(#3/9/2024#, v.Data)
        Assert.Equal(70D, v.Valor)
        Assert.Equal("Transportes D'Oeste", v.NominalA)
        Assert.Equal(0, v.LocalizarCodigoExistente(1, 99))
        ' Dates come back as dd/MM/yyyy text, and a company with no vouchers gives an empty
        ' string.
        Assert.Equal("05/03/2024", v.PrimeiraData(1))
        Assert.Equal("09/03/2024", v.UltimaData(1))
        Assert.Equal("", v.PrimeiraData(2))
        Assert.Equal("", v.UltimaData(2))
        ' Browsing from a voucher that has more than 55 others of its day sorting ahead of it.
        For numero As Integer = 1 To 56
            Vale(numero, #3/8/2024#, 1D)
        Next
        ' Browsing runs by date, then number. Number 56 is the last of 08/03, so the next voucher
        ' is the one of 09/03; number 1 is the first, so the previous is number 11 of 07/03.
        Assert.True(v.LocalizarCodigo(1, 56, #3/8/2024#))
        Assert.True(v.LocalizarProximo())
        Assert.Equal(#3/9/2024#, v.Data)
        Assert.True(v.LocalizarCodigo(1, 1, #3/8/2024#))
        Assert.True(v.LocalizarAnterior())
        Assert.Equal(#3/7/2024#, v.Data)
    End Sub

    <Fact>
    Public Sub ValeRecebido_BaixaEDevolveOEmitido()
        Vale(10, #3/5/2024#, 50D)
        Vale(11, #3/6/2024#, 30D)
        Dim emitido As New cMovValeAbastecimentoEmitido()
        ' Including the receipt consumes the issued voucher, so none numbered 10 is found
        ' afterwards.
        Assert.True(Recebido(10, #3/5/2024#, #3/20/2024#).Incluir())
        Assert.Equal(0, emitido.LocalizarCodigoExistente(1, 10))
        ' Number 12 was never issued, so Incluir returns False.
        Assert.False(Recebido(12, #3/5/2024#, #3/20/2024#).Incluir())

        Dim r As New cMovValeAbastecimentoRecebido()
        ' LocalizarNumeroData matches the issue date. Value 50 and the plate reach the receipt
        ' from the issued voucher through Recebido.
        Assert.True(r.LocalizarNumeroData(1, 10, #3/5/2024#))
        Assert.Equal(#3/20/2024#, r.DataRecebimento)
        Assert.Equal(50D, r.Valor)
        Assert.Equal("ABC1234", r.PlacaOrigem)
        Assert.False(r.LocalizarNumeroData(1, 10, #3/20/2024#))
        ' Number 11 is still only issued, so it has no receipt.
        Assert.Equal(1, r.LocalizarCodigoExistente(1, 10))
        Assert.Equal(0, r.LocalizarCodigoExistente(1, 11))

        ' Undoing the payment puts the voucher back among the issued ones.
        Assert.True(r.LocalizarCodigo(1, 10, #3/20/2024#))
        ' Excluir keys receipts by receipt date. It restores the issued voucher with its value and
        ' payee, and the repeat returns False.
        Assert.True(r.Excluir(1, 10, #3/20/2024#))
        Assert.Equal(1, emitido.LocalizarCodigoExistente(1, 10))
        Assert.Equal(50D, emitido.Valor)
        Assert.Equal("Transportes D'Oeste", emitido.NominalA)
        Assert.False(r.Excluir(1, 10, #3/20/2024#))

        ' IncluirEmitido writes an issued voucher under the issue date 08/03, carrying the default
        ' 40.
        Dim avulso As cMovValeAbastecimentoRecebido = Recebido(13, #3/8/2024#, #3/8/2024#)
        Assert.True(avulso.IncluirEmitido())
        Assert.True(emitido.LocalizarCodigo(1, 13, #3/8/2024#))
        Assert.Equal(40D, emitido.Valor)
    End Sub

    ''' <summary>
    ''' Quantity is fixed at 10 and the unit price is total / 10, so 55.5 gives 5.55.
    ''' </summary>
    Private Shared Sub Nota(ByVal pData As Date, ByVal pNota As Integer, ByVal pOrdem As Short, ByVal pProduto As Integer, ByVal pTotal As Decimal, ByVal pTipo As String, Optional ByVal pCliente As Integer = 5)
        Dim n As New cMovimentoNotaAbastecimento With {.Empresa = 1, .CodigoCliente = pCliente, .DataAbastecimento = pData, .NumeroNota = pNota, .Ordem = pOrdem, .CodigoProduto2 = pProduto,
            .Periodo = "1", .Quantidade = 10D, .ValorUnitario = pTotal / 10D, .ValorTotal = pTotal, .TipoMovimento = pTipo, .Origem = "N"}
        Assert.True(n.Incluir())
    End Sub

    <Fact>
    Public Sub NotaAbastecimento_ProdutoDataNumerosETotal()
        Nota(#4/2/2024#, 7, 1, 100, 55.5D, "V")
        Nota(#4/2/2024#, 7, 2, 200, 20.25D, "V")
        Nota(#4/2/2024#, 8, 1, 100, 99D, "A", 6)
        Nota(#4/1/2024#, 3, 1, 100, 10D, "V", 6)
        Dim n As New cMovimentoNotaAbastecimento()
        Assert.True(n.ExisteProduto(1, 200))
        Assert.False(n.ExisteProduto(1, 300))
        Assert.False(n.ExisteProduto(2, 100))
        ' With customer 0 the result is 01/04, the date of customer 6's note, so 0 takes in every
        ' customer. Customer 9, who has no notes, gives an empty string.
        Assert.Equal("01/04/2024", n.PrimeiraData(1, 0))
        Assert.Equal("02/04/2024", n.PrimeiraData(1, 5))
        Assert.Equal("", n.PrimeiraData(1, 9))
        ' Note 7 in period "1" has orders 1 and 2, so the next order is 3; a note or period
        ' without rows gives 1.
        Assert.Equal(3, n.ProximaOrdem(1, #4/2/2024#, "1", 7))
        Assert.Equal(1, n.ProximaOrdem(1, #4/2/2024#, "1", 9))
        Assert.Equal(1, n.ProximaOrdem(1, #4/2/2024#, "2", 7))
        ' The day's highest note number is 8, which belongs to customer 6, and the result is 9, so
        ' all customers count. A day without notes gives 1.
        Assert.Equal(9, n.ProximoNumeroNota(1, #4/2/2024#))
        Assert.Equal(1, n.ProximoNumeroNota(1, #4/3/2024#))
        ' Only "V" rows of 02/04 in period "1" are summed: 55.5 + 20.25 = 75.75.
        Assert.Equal(75.75D, n.TotalPeriodo(1, #4/2/2024#, "1", "V"))
        Assert.Equal(99D, n.TotalPeriodo(1, #4/2/2024#, "1", "A"))
        Assert.Equal(0D, n.TotalPeriodo(1, #4/2/2024#, "2", "V"))
        ' More than 55 notes in a day: the browse still finds the neighbours of a note past the 55th row.
        For numero As Integer = 10 To 69
            Nota(#4/3/2024#, numero, 1, 100, 10D, "V")
        Next
        ' The note before customer 5's note 10 of 03/04 is customer 6's note 8 of 02/04, so
        ' browsing follows date and note number across customers.
        Assert.True(n.LocalizarCodigo(1, 5, #4/3/2024#, 10, 1, 100, "1"))
        Assert.True(n.LocalizarAnterior())
        Assert.Equal(8, n.NumeroNota)
        Assert.True(n.LocalizarCodigo(1, 5, #4/3/2024#, 68, 1, 100, "1"))
        Assert.True(n.LocalizarProximo())
        Assert.Equal(69, n.NumeroNota)
    End Sub

    <Fact>
    Public Sub BaixaNotaAbastecimento_ExisteProduto()
        Dim b As New cBaixaNotaAbastecimento With {.Empresa = 1, .CodigoCliente = 5, .DataAbastecimento = #4/2/2024#, .NumeroNota = 7, .Ordem = 1, .CodigoProduto2 = 100,
            .Periodo = "1", .ValorTotal = 55.5D, .ValorPago = 55.5D, .DataPagamento = #4/30/2024#, .DataBaixa = #4/30/2024#, .TipoMovimento = "V", .Origem = "N"}
        Assert.True(b.Incluir())
        ' The same object is saved again under a new note and product, which makes a second row.
        b.NumeroNota = 8 : b.CodigoProduto2 = 200
        Assert.True(b.Incluir())
        Assert.True(New cBaixaNotaAbastecimento().ExisteProduto(1, 200))
        Assert.False(New cBaixaNotaAbastecimento().ExisteProduto(1, 300))
        Assert.False(New cBaixaNotaAbastecimento().ExisteProduto(2, 100))
        b = New cBaixaNotaAbastecimento With {.Empresa = 1, .CodigoCliente = 5, .DataAbastecimento = #4/2/2024#, .NumeroNota = 9, .Ordem = 2, .CodigoProduto2 = 100,
            .Periodo = "1", .ValorTotal = 20D, .TipoMovimento = "V", .Origem = "N", .KM = 1234D}   ' not paid yet: no payment or settlement date
        Assert.True(b.Incluir())
        Dim lida As New cBaixaNotaAbastecimento()
        ' The unpaid note is found by its full key, and KM comes back as 1234.
        Assert.True(lida.LocalizarCodigo(1, 5, #4/2/2024#, 9, 2, 100, "1"))
        Assert.Equal(1234D, lida.KM)
    End Sub

    ''' <summary>
    ''' Passing Nothing as the receipt date leaves the document open.
    ''' </summary>
    Private Shared Sub Documento(ByVal pData As Date, ByVal pCliente As Integer, ByVal pNumero As Integer, ByVal pRecebimento As Date)
        Dim d As New cMovimentoDocumentoEmissao With {.Empresa = 1, .Data = pData, .CodigoCliente = pCliente, .NumeroDocumento = pNumero, .Valor = 80D, .DataRecebimento = pRecebimento}
        Assert.True(d.Incluir())
    End Sub

    <Fact>
    Public Sub DocumentoEmissao_ExistentesPorSituacaoENavegacao()
        Documento(#5/1/2024#, 5, 100, Nothing)
        Documento(#5/3/2024#, 6, 100, #5/10/2024#)
        Documento(#5/2/2024#, 7, 100, Nothing)
        Documento(#5/2/2024#, 5, 101, Nothing)
        Dim d As New cMovimentoDocumentoEmissao()
        ' False counts open documents: those numbered 100 are customer 5's of 01/05 and customer
        ' 7's of 02/05, and the later one is loaded. True finds the one settled on 10/05.
        Assert.Equal(2, d.LocalizarCodigoExistente(1, 100, False))
        Assert.Equal(#5/2/2024#, d.Data)
        Assert.Equal(7, d.CodigoCliente)
        Assert.Equal(1, d.LocalizarCodigoExistente(1, 100, True))
        Assert.Equal(#5/10/2024#, d.DataRecebimento)
        Assert.Equal(0, d.LocalizarCodigoExistente(1, 999, False))

        ' Open documents in Data, customer, number order; the settled one is not among them.
        d.Empresa = 1
        ' LocalizarPrimeiro takes no company, which is why Empresa is set just before.
        Assert.True(d.LocalizarPrimeiro(False))
        Assert.True(d.LocalizarProximo(False))
        Assert.Equal(101, d.NumeroDocumento)
        Assert.True(d.LocalizarProximo(False))
        Assert.Equal(7, d.CodigoCliente)
        Assert.False(d.LocalizarProximo(False))
        Assert.True(d.LocalizarAnterior(False))
        Assert.Equal(101, d.NumeroDocumento)
        Assert.True(d.LocalizarAnterior(False))
        Assert.Equal(#5/1/2024#, d.Data)
        Assert.False(d.LocalizarAnterior(False))
        ' More than 30 open documents on one day: the browse still finds the neighbours past the 30th row.
        For cliente As Integer = 10 To 40
            Documento(#5/2/2024#, cliente, 200, Nothing)
        Next
        Documento(#5/4/2024#, 5, 102, Nothing)
        Assert.True(d.LocalizarCodigo(1, #5/2/2024#, 5, 101))
        Assert.True(d.LocalizarAnterior(False))
        Assert.Equal(#5/1/2024#, d.Data)
        ' Customer 40 is the last of 02/05, and the next open document is on 04/05 because the
        ' settled one of 03/05 is skipped.
        Assert.True(d.LocalizarCodigo(1, #5/2/2024#, 40, 200))
        Assert.True(d.LocalizarProximo(False))
        Assert.Equal(#5/4/2024#, d.Data)
    End Sub

    <Fact>
    Public Sub ValeRecebido_LeOrigemEmBrancoENavegaAlemDos55()
        Vale(20, #3/5/2024#, 50D)
        ' Saving this receipt directly succeeds because voucher 20 was issued just before.
        ' NominalA is never set and reads back as Nothing.
        Assert.True(New cMovValeAbastecimentoRecebido With {.Empresa = 1, .Numero = 20, .Data = #3/5/2024#, .DataRecebimento = #3/20/2024#, .Valor = 50D, .ValorDocumentoOrigem = 12.5D}.Incluir())
        Dim r As New cMovValeAbastecimentoRecebido()
        Assert.True(r.LocalizarNumeroData(1, 20, #3/5/2024#))
        Assert.Equal(12.5D, r.ValorDocumentoOrigem)
        Assert.Null(r.NominalA)
        ' The receipt saved with no issue date (stored as Null) reads back with the date empty.
        r.Data = Nothing
        ' Alterar finds the row by receipt date, so clearing the issue date does not stop the
        ' update.
        Assert.True(r.Alterar(1, 20, #3/20/2024#))
        Dim semData As New cMovValeAbastecimentoRecebido()
        Assert.True(semData.LocalizarCodigo(1, 20, #3/20/2024#))
        ' CDate("00:00:00") equals the default Date value.
        Assert.Equal(CDate("00:00:00"), semData.Data)
        Assert.Equal(50D, semData.Valor)
        For i As Integer = 1 To 60
            Vale(100 + i, #3/6/2024#, 10D)
            Assert.True(Recebido(100 + i, #3/6/2024#, #3/21/2024#).Incluir())
        Next
        ' Number 157 leads to 158, and 103 steps back to 102, among the 60 receipts of 21/03.
        Assert.True(r.LocalizarCodigo(1, 157, #3/21/2024#))
        Assert.True(r.LocalizarProximo())
        Assert.Equal(158, r.Numero)
        Assert.True(r.LocalizarCodigo(1, 103, #3/21/2024#))
        Assert.True(r.LocalizarAnterior())
        Assert.Equal(102, r.Numero)
        Assert.Empty(Mensagens)
    End Sub

End Class
