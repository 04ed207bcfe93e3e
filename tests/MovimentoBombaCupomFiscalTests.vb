' The fiscal printer records: tax rates, printers, sale adjustments, receipts and their items and
' the daily summary map.
Public Class MovimentoBombaCupomFiscalTests
    Inherits CombustivelBase

    <Fact>
    Public Sub Aliquota_Cadastro()
        ' Three rates are inserted out of key order to check the sorting of the browse.
        For Each a As Object() In {New Object() {"ECF2", 1S, 12D}, New Object() {"ECF1", 2S, 17.5D}, New Object() {"ECF1", 1S, 7D}}
            Assert.True(New cAliquota With {.SerieECF = a(0), .Codigo = a(1), .CodigoFiscal = "T" & a(1), .Nome = "ICMS " & a(2), .Aliquota = a(2)}.Incluir())
        Next
        Dim aliq As New cAliquota()
        ' The browse sorts by series and then by code: ECF1/1 (7), ECF1/2 (17.5), then ECF2/1
        ' (12).
        Assert.True(aliq.LocalizarPrimeiro())
        Assert.Equal(7D, aliq.Aliquota)
        Assert.False(aliq.LocalizarAnterior())
        Assert.True(aliq.LocalizarProximo())
        Assert.Equal(17.5D, aliq.Aliquota)
        Assert.True(aliq.LocalizarProximo())
        Assert.Equal("ECF2", aliq.SerieECF)
        Assert.False(aliq.LocalizarProximo())
        ' LocalizarUltimo takes no series and goes to the last rate over all series.
        Assert.True(aliq.LocalizarUltimo())
        Assert.True(aliq.LocalizarAnterior())
        Assert.Equal(CShort(2), aliq.Codigo)
        ' Looks up by code alone across series; only ECF1 holds code 2 here.
        Assert.True(aliq.LocalizarCodigoAliquota(2))
        Assert.Equal("ECF1", aliq.SerieECF)
        ' A code with no rate returns False.
        Assert.False(aliq.LocalizarCodigoAliquota(9))
        ' The name look-up needs the series as well as the name.
        Assert.True(aliq.LocalizarNome("ECF2", "ICMS 12"))
        Assert.True(aliq.LocalizarCodigo("ECF1", 2))
        aliq.Aliquota = 18D
        ' Alterar takes series and code, rewriting the row from the loaded fields with the new
        ' rate of 18.
        Assert.True(aliq.Alterar("ECF1", 2))
        Assert.True(aliq.Excluir("ECF2", 1))
        Assert.False(aliq.LocalizarCodigo("ECF2", 1))
        Assert.True(aliq.LocalizarCodigo("ECF1", 2))
        Assert.Equal(18D, aliq.Aliquota)
        ' Deleting ECF2/1 leaves the two ECF1 rates.
        Assert.Equal(2, aliq.MontaDS("SELECT * FROM Aliquota").Tables("Aliquota").Rows.Count)
        ' More than 99 rates in a series: the browse still finds the neighbours of a rate past the 99th row.
        For codigo As Short = 10 To 119
            ' 110 rates for series ECF3, codes 10 to 119, all with the same name and rate.
            Assert.True(New cAliquota With {.SerieECF = "ECF3", .Codigo = codigo, .CodigoFiscal = "T", .Nome = "ICMS", .Aliquota = 1D}.Incluir())
        Next
        Assert.True(aliq.LocalizarCodigo("ECF3", 10))
        ' The rate before ECF3/10 is ECF1/2, since series ECF2 was deleted.
        Assert.True(aliq.LocalizarAnterior())
        Assert.Equal("ECF1", aliq.SerieECF)
        Assert.True(aliq.LocalizarCodigo("ECF3", 118))
        Assert.True(aliq.LocalizarProximo())
        Assert.Equal(CShort(119), aliq.Codigo)
        SemErros()
    End Sub

    <Fact>
    Public Sub Ecf_CadastroPorSerieEIp()
        For codigo As Short = 1 To 2
            ' Two printers for company 1, each with its own serial number, island and PDV address.
            Assert.True(New cEcf With {.Empresa = 1, .Codigo = codigo, .NumeroSerie = "BE0" & codigo, .Ilha = codigo, .IPPdv = "10.0.0." & codigo, .Modelo = "MP-4000"}.Incluir())
        Next
        Dim ecf As New cEcf()
        ' The serial-number look-up loads the printer's code.
        Assert.True(ecf.LocalizarNumeroSerie(1, "BE02"))
        Assert.Equal(CShort(2), ecf.Codigo)
        Assert.False(ecf.LocalizarNumeroSerie(1, "XX"))
        Assert.True(ecf.LocalizarIpPdv(1, "10.0.0.1"))
        Assert.Equal("BE01", ecf.NumeroSerie)
        ' The PDV address is looked up within a company, so company 2 finds nothing.
        Assert.False(ecf.LocalizarIpPdv(2, "10.0.0.1"))
        ecf.Ilha = 5
        Assert.True(ecf.Alterar(1, 1))
        Assert.True(ecf.Excluir(1, 2))
        Assert.False(ecf.LocalizarCodigo(1, 2))
        Assert.True(ecf.LocalizarCodigo(1, 1))
        Assert.Equal(CShort(5), ecf.Ilha)
        ' Alterar also succeeds from a freshly built object with no prior look-up and no model
        ' set.
        Assert.True(New cEcf With {.Empresa = 1, .Codigo = 1, .NumeroSerie = "BE01", .Ilha = 5, .IPPdv = "10.0.0.1"}.Alterar(1, 1))
        ' Only printer 1 remains after the delete and the rewrite.
        Assert.Equal(1, ecf.MontaDS("SELECT * FROM Ecf").Tables("Ecf").Rows.Count)
        SemErros()
    End Sub

    <Fact>
    Public Sub AcertoVendaECF_Cadastro()
        ' Three adjustments with the same price, quantity and total, inserted out of key order.
        For Each a As Object() In {New Object() {D2, "GC"}, New Object() {D1, "GC"}, New Object() {D1, "DS"}}
            Assert.True(New cAcertoVendaECF With {.Empresa = 1, .Data = a(0), .TipoCombustivel = a(1), .Operacao = "E", .PrecoVenda = 5.999D, .Quantidade = 10D,
                                                  .ValorTotal = 59.99D, .Observacao = ""}.Incluir())
        Next
        Dim acerto As New cAcertoVendaECF With {.Empresa = 1}
        ' The browse sorts by date and then by fuel type: D1/DS, D1/GC, then D2/GC.
        Assert.True(acerto.LocalizarPrimeiro())
        Assert.Equal("DS", acerto.TipoCombustivel)
        Assert.False(acerto.LocalizarAnterior())
        Assert.True(acerto.LocalizarProximo())
        Assert.Equal("GC", acerto.TipoCombustivel)
        Assert.True(acerto.LocalizarProximo())
        Assert.Equal(D2, acerto.Data)
        Assert.False(acerto.LocalizarProximo())
        Assert.True(acerto.LocalizarUltimo(1))
        Assert.True(acerto.LocalizarAnterior())
        Assert.Equal(D1, acerto.Data)
        Assert.Equal(59.99D, acerto.ValorTotal)
        acerto.Operacao = "S"
        ' Alterar and Excluir take company, date and fuel type as the key.
        Assert.True(acerto.Alterar(1, D1, "GC"))
        Assert.True(acerto.Excluir(1, D2, "GC"))
        Assert.False(acerto.LocalizarCodigo(1, D2, "GC"))
        Assert.True(acerto.LocalizarCodigo(1, D1, "GC"))
        Assert.Equal("S", acerto.Operacao)
        ' Two adjustments remain after D2/GC is deleted.
        Assert.Equal(2, acerto.MontaDS("SELECT * FROM AcertoVendaECF").Tables("AcertoVendaECF").Rows.Count)
        SemErros()
    End Sub

    <Fact>
    Public Sub AcertoVendaECF_NavegaEntreMaisDeDezNoMesmoDia()
        For i As Integer = 10 To 21
            ' Twelve adjustments on the same date, fuel types C10 to C21, with no price, quantity
            ' or total set.
            Assert.True(New cAcertoVendaECF With {.Empresa = 1, .Data = D1, .TipoCombustivel = "C" & i, .Operacao = "E", .Observacao = ""}.Incluir())
        Next
        Dim acerto As New cAcertoVendaECF With {.Empresa = 1}
        ' The walk must step through every one of the twelve in order, both forward and back, with
        ' none skipped or repeated.
        Assert.True(acerto.LocalizarPrimeiro())
        For i As Integer = 11 To 21
            Assert.True(acerto.LocalizarProximo())
            Assert.Equal("C" & i, acerto.TipoCombustivel)
        Next
        Assert.False(acerto.LocalizarProximo())
        For i As Integer = 20 To 10 Step -1
            Assert.True(acerto.LocalizarAnterior())
            Assert.Equal("C" & i, acerto.TipoCombustivel)
        Next
        Assert.False(acerto.LocalizarAnterior())
        SemErros()
    End Sub

    ''' <summary>
    ''' Inserts one receipt item priced at 6 a unit, with total 6 times the quantity and payment
    ''' form 1, and returns the object so its fields can be reused.
    ''' </summary>
    Private Shared Function NovoCupom(ByVal pNumero As Integer, ByVal pData As Date, ByVal pOrdem As Short, ByVal pProduto As Integer, ByVal pQtd As Decimal,
                                      Optional ByVal pCancelado As Boolean = False, Optional ByVal pEcf As Short = 1) As cMovimentoCupomFiscal
        Dim cupom As New cMovimentoCupomFiscal With {.Empresa = 1, .NumeroCupom = pNumero, .Data = pData, .DataCupom = pData, .Ordem = pOrdem, .Hora = #9:30:00 AM#,
                                                     .Periodo = "1", .TipoMovimento = "V", .CodigoProduto = pProduto, .ValorUnitario = 6D, .Quantidade = pQtd,
                                                     .ValorTotal = 6D * pQtd, .FormaPagamento = 1, .NumeroCheque = "", .Telefone = "", .CupomCancelado = pCancelado,
                                                     .Nome = "", .CPFCNPJ = "", .TipoCombustivel = "GC", .CodigoEcf = pEcf}
        Assert.True(cupom.Incluir())
        Return cupom
    End Function

    <Fact>
    Public Sub MovimentoCupomFiscal_CadastroETotais()
        ' Five items on two printers, inserted out of key order; receipt 12 is cancelled.
        NovoCupom(11, D2, 1, 101, 30D)
        NovoCupom(10, D1, 2, 202, 1D)
        NovoCupom(10, D1, 1, 101, 20.5D)
        NovoCupom(12, D2, 1, 101, 40D, True)
        NovoCupom(11, D2, 1, 202, 3D, False, 2)
        ' ECF/receipt/order in key order: the walk visits every item of every printer once each way
        Dim chaves() As String = {"1/10/1", "1/10/2", "1/11/1", "1/12/1", "2/11/1"}
        Dim cupom As New cMovimentoCupomFiscal With {.Empresa = 1}
        Assert.True(cupom.LocalizarPrimeiro())
        For i As Integer = 0 To 4
            If i > 0 Then Assert.True(cupom.LocalizarProximo())
            Assert.Equal(chaves(i), cupom.CodigoEcf & "/" & cupom.NumeroCupom & "/" & cupom.Ordem)
        Next
        Assert.False(cupom.LocalizarProximo())
        Assert.True(cupom.LocalizarUltimo(1))
        For i As Integer = 4 To 0 Step -1
            If i < 4 Then Assert.True(cupom.LocalizarAnterior())
            Assert.Equal(chaves(i), cupom.CodigoEcf & "/" & cupom.NumeroCupom & "/" & cupom.Ordem)
        Next
        Assert.False(cupom.LocalizarAnterior())
        ' Product 101 from D1 to D2 sums 20.5 + 30 = 50.5; the 40 of cancelled receipt 12 is left
        ' out.
        Assert.Equal(50.5D, cupom.TotalQtdCodigoData(1, 101, D1, D2))   ' the cancelled receipt is left out
        ' Product 202 on D1 gives only the 1 of receipt 10; the 3 on printer 2 is dated D2.
        Assert.Equal(1D, cupom.TotalQtdCodigoData(1, 202, D1, D1))
        ' A date with no items sums to 0.
        Assert.Equal(0D, cupom.TotalQtdCodigoData(1, 101, D3, D3))
        Assert.True(cupom.ExisteProduto(1, 202))
        Assert.False(cupom.ExisteProduto(1, 303))
        cupom.FormaPagamento = 3
        cupom.CodigoCliente = 55
        cupom.ValorRecebido = 200D
        ' Sets the payment form, customer and amount received on every item of receipt 10 of
        ' printer 1, so both of its items change.
        Assert.True(cupom.AlterarFormaPagamento(1, 1, 10, D1))
        Assert.Equal(2L, Banco("SELECT COUNT(*) FROM Movimento_Cupom_Fiscal WHERE [Forma de Pagamento] = 3 AND [Codigo do Cliente] = 55"))
        ' The key is company, printer, receipt, date and order.
        Assert.True(cupom.LocalizarCodigo(1, 1, 10, D1, 2))
        cupom.Quantidade = 2D
        Assert.True(cupom.Alterar(1, 1, 10, D1, 2))
        Assert.True(cupom.Excluir(1, 1, 12, D2, 1))
        Assert.False(cupom.LocalizarCodigo(1, 1, 12, D2, 1))
        Assert.True(cupom.LocalizarCodigo(1, 1, 10, D1, 2))
        Assert.Equal(2D, cupom.Quantidade)
        Assert.Equal(CShort(3), cupom.FormaPagamento)
        ' A receipt at midnight with no receipt date is stored with Null in both and reads back whole.
        cupom.Hora = #12:00:00 AM#
        cupom.DataCupom = Nothing
        Assert.True(cupom.Alterar(1, 1, 10, D1, 2))
        Dim meiaNoite As New cMovimentoCupomFiscal()
        Assert.True(meiaNoite.LocalizarCodigo(1, 1, 10, D1, 2))
        ' The midnight hour and the empty receipt date both read back as the time value 00:00:00.
        Assert.Equal(CDate("00:00:00"), meiaNoite.DataCupom)
        Assert.Equal(CDate("00:00:00"), meiaNoite.Hora)
        Assert.Equal(2D, meiaNoite.Quantidade)
        ' Four items remain after receipt 12 is deleted.
        Assert.Equal(4, cupom.MontaDS("SELECT * FROM Movimento_Cupom_Fiscal").Tables("Movimento_Cupom_Fiscal").Rows.Count)
        SemErros()
        ' A receipt with no items makes the payment update return False.
        Assert.False(cupom.AlterarFormaPagamento(1, 1, 99, D1))
    End Sub

    <Fact>
    Public Sub MovimentoCupomFiscalItem_Cadastro()
        Dim item As New cMovimentoCupomFiscalItem With {.Empresa = 1, .NumeroCupom = 10, .Data = D1, .Ordem = 1, .CodigoProduto = 101, .ValorUnitario = 6D,
                                                         .Quantidade = 20D, .ValorTotal = 120D, .Periodo = 1, .TipoCombustivel = "GC", .CodigoEcf = 1, .CodigoAliquota = 2}
        Assert.True(item.Incluir())
        ' The second item reuses the object with order 2, product 202, no fuel type and the
        ' cancelled flag.
        item.Ordem = 2 : item.CodigoProduto = 202 : item.TipoCombustivel = Nothing : item.ItemCancelado = True
        Assert.True(item.Incluir())
        item = New cMovimentoCupomFiscalItem()
        ' The key of an item is company, printer, date, receipt and order, in a different order
        ' from the receipt's own look-up.
        Assert.True(item.LocalizarCodigo(1, 1, D1, 10, 1))
        Assert.Equal("GC", item.TipoCombustivel)
        Assert.Equal(CShort(2), item.CodigoAliquota)
        Assert.True(item.LocalizarCodigo(1, 1, D1, 10, 2))   ' an item of no fuel keeps its fuel type empty
        Assert.Null(item.TipoCombustivel)
        Assert.True(item.ItemCancelado)
        Assert.Equal(CShort(1), item.CodigoEcf)
        item.Quantidade = 1D
        Assert.True(item.Alterar(1, 1, D1, 10, 2))
        ' The empty fuel type is stored as NULL, and the quantity change reached that row.
        Assert.Equal(1L, Banco("SELECT COUNT(*) FROM Movimento_Cupom_Fiscal_Item WHERE [Tipo de Combustivel] IS NULL AND Quantidade = 1"))
        Assert.True(item.Excluir(1, 1, D1, 10, 1))
        Assert.False(item.LocalizarCodigo(1, 1, D1, 10, 1))
        ' Deleting a row that no longer exists returns False.
        Assert.False(item.Excluir(1, 1, D1, 10, 1))
        Assert.Equal(1, item.MontaDS("SELECT * FROM Movimento_Cupom_Fiscal_Item").Tables("Movimento_Cupom_Fiscal_Item").Rows.Count)
        SemErros()
        ' A NULL where a value is expected is not reported as read: the error is shown and the look-up fails.
        Banco("UPDATE Movimento_Cupom_Fiscal_Item SET [Valor do Desconto] = NULL")
        Assert.False(item.LocalizarCodigo(1, 1, D1, 10, 2))
        Assert.Single(Mensagens)
    End Sub

    <Fact>
    Public Sub MovimentoMapaResumo_CadastroELocalizarData()
        For Each m As Object() In {New Object() {D2, 2}, New Object() {D1, 1}, New Object() {D2, 3}}
            ' The operation count and grand total are scaled by the map number: map 2 has 200 and
            ' 12345.67 × 2 = 24691.34.
            Assert.True(New cMovimentoMapaResumo With {.Empresa = 1, .Data = m(0), .Numero = m(1), .ECFNumero = 1, .ContagemOperacaoInicial = 100 * m(1),
                                                       .TotalizadorGeralFinal = 12345.67D * m(1), .ValorContabil = 999.99D, .ICMS17 = 170D,
                                                       .Observacao1 = "", .Observacao2 = ""}.Incluir())
        Next
        Dim mapa As New cMovimentoMapaResumo With {.Empresa = 1}
        ' Two maps share D2, and the date look-up returns map 2, not 3.
        Assert.True(mapa.LocalizarData(1, D2))
        Assert.Equal(2, mapa.Numero)
        Assert.Equal(24691.34D, mapa.TotalizadorGeralFinal)
        ' A date with no map returns False.
        Assert.False(mapa.LocalizarData(1, D1.AddDays(-1)))
        Assert.True(mapa.LocalizarPrimeiro())   ' maps 2 and 3 share a date: the walk visits both
        Assert.Equal(D1, mapa.Data)
        Assert.False(mapa.LocalizarAnterior())
        For Each n As Integer In {2, 3}
            Assert.True(mapa.LocalizarProximo())
            Assert.Equal(n, mapa.Numero)
        Next
        Assert.False(mapa.LocalizarProximo())
        ' The last map is number 3 on D2, and the walk back passes 2, then 1.
        Assert.True(mapa.LocalizarUltimo(1))
        Assert.Equal(3, mapa.Numero)
        For Each n As Integer In {2, 1}
            Assert.True(mapa.LocalizarAnterior())
            Assert.Equal(n, mapa.Numero)
        Next
        Assert.False(mapa.LocalizarAnterior())
        Assert.True(mapa.LocalizarCodigo(1, D2, 2))
        mapa.ICMS12 = 12D
        ' Alterar takes company, date and number as the key.
        Assert.True(mapa.Alterar(1, D2, 2))
        Assert.True(mapa.Excluir(1, D2, 3))
        Assert.False(mapa.LocalizarCodigo(1, D2, 3))
        Assert.True(mapa.LocalizarCodigo(1, D2, 2))
        Assert.Equal(12D, mapa.ICMS12)
        Assert.Equal(999.99D, mapa.ValorContabil)
        ' Maps 1 and 2 remain after map 3 is deleted.
        Assert.Equal(2, mapa.MontaDS("SELECT * FROM Mapa_Resumo").Tables("Mapa_Resumo").Rows.Count)
        ' A map whose remarks are NULL reads back whole, not with the last map's later fields.
        Banco("UPDATE Mapa_Resumo SET [Observacao 1] = NULL, [Observacao 2] = NULL WHERE Numero = 1")
        ' Map 1 has no ICMS12, so it reads 0 rather than keeping the 12 loaded from map 2.
        Assert.True(mapa.LocalizarCodigo(1, D1, 1))
        Assert.Equal("", mapa.Observacao2)
        Assert.Equal(0D, mapa.ICMS12)
        SemErros()
    End Sub

End Class
