' Payables (Contas_Pagar), paid payables (Baixa_Pagar) and the credit-sales forecast.
Public Class FinanceiroPagarTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' Inserts a payable for company 1 with fixed March dates and document "NF" plus the record
    ''' number, and fails the test at once if Incluir returns False, so later asserts never run on a
    ''' missing row.
    ''' </summary>
    Private Shared Sub NovaConta(ByVal pRegistro As Integer, ByVal pFornecedor As Short, ByVal pLocal As Short, ByVal pConta As Short, ByVal pValor As Decimal)
        Dim conta As New cMovimentoContaPagar With {.Empresa = 1, .Registro = pRegistro, .CodigoFornecedor = pFornecedor, .nomefornecedor = "Fornecedor " & pFornecedor,
                                                    .DataEmissao = #3/1/2024#, .DataVencimento = #3/31/2024#, .Valor = pValor, .NumeroDocumento = "NF" & pRegistro,
                                                    .localcobranca = pLocal, .CodigoConta = pConta, .Complemento = "", .DataDigitacao = #3/1/2024#}
        Assert.True(conta.Incluir())
    End Sub

    ''' <summary>
    ''' Inserts a paid payable with fixed February dates, a value of 80 and a payment of 79.5 on
    ''' 2/27, so it is always dated a month before the payables made by NovaConta.
    ''' </summary>
    Private Shared Sub NovaBaixa(ByVal pRegistro As Integer, ByVal pFornecedor As Short, ByVal pLocal As Short, ByVal pConta As Short)
        Dim baixa As New cBaixaPagar With {.Empresa = 1, .Registro = pRegistro, .CodigoFornecedor = pFornecedor, .NomeFornecedor = "Fornecedor " & pFornecedor,
                                           .DataEmissao = #2/1/2024#, .DataVencimento = #2/28/2024#, .Valor = 80D, .NumeroDocumento = "NF" & pRegistro,
                                           .LocalCobranca = pLocal, .CodigoConta = pConta, .Complemento = "pago", .DataDigitacao = #2/1/2024#,
                                           .DataPagamento = #2/27/2024#, .ValorPagamento = 79.5D, .NumeroMovimentoCaixa = 11, .NumeroMovimentoCaixaBaixa = 12, .TipoBaixa = 1}
        Assert.True(baixa.Incluir())
    End Sub

    <Fact>
    Public Sub ContaPagar_ProximoRegistroOlhaAsDuasTabelas()
        Dim conta As New cMovimentoContaPagar()
        ' With no rows for the company, the next record number starts at 1.
        Assert.Equal(1, conta.ProximoRegistro(1))
        NovaConta(3, 10, 1, 7, 100D)
        ' One more than the highest record so far: payable 3 gives 4.
        Assert.Equal(4, conta.ProximoRegistro(1))
        NovaBaixa(8, 10, 2, 9)
        ' A paid entry counts too: paid record 8 lifts the next number to 9 although Contas_Pagar
        ' holds only record 3.
        Assert.Equal(9, conta.ProximoRegistro(1))
        NovaConta(12, 20, 1, 7, 50D)
        ' Payable 12 now tops paid entry 8, giving 13; the number is kept per company, so company
        ' 2 still starts at 1.
        Assert.Equal(13, conta.ProximoRegistro(1))
        Assert.Equal(1, conta.ProximoRegistro(2))
    End Sub

    <Fact>
    Public Sub ContaPagar_CobrancaEUltimoFornecedor()
        Dim conta As New cMovimentoContaPagar()
        ' A supplier with no entries yields an empty string rather than a pair of separators.
        Assert.Equal("", conta.LocalizaCobrancaConta(1, 10))
        NovaConta(1, 10, 1, 7, 100D)
        NovaConta(2, 10, 3, 5, 60D)
        NovaConta(3, 20, 4, 4, 10D)
        ' The result is the billing place and account of the supplier's latest entry, each
        ' followed by "|@|": payable 2 (place 3, account 5) wins over payable 1, and supplier 20's
        ' payable 3 is not looked at.
        Assert.Equal("3|@|5|@|", conta.LocalizaCobrancaConta(1, 10))
        NovaBaixa(5, 10, 2, 9)
        ' Paid entry 5 now wins over payable 2 although its dates are a month earlier, so dates do
        ' not choose the entry.
        Assert.Equal("2|@|9|@|", conta.LocalizaCobrancaConta(1, 10))
        NovaBaixa(4, 20, 6, 6)
        Assert.Equal("6|@|6|@|", conta.LocalizaCobrancaConta(1, 20))
        ' This look-up reads only Contas_Pagar: it loads payable 2 (value 60) even though paid
        ' entry 5 of the same supplier is newer.
        Assert.True(conta.LocalizarUltimoFornecedor(1, 10))
        Assert.Equal(2, conta.Registro)
        Assert.Equal(60D, conta.Valor)
        Assert.False(conta.LocalizarUltimoFornecedor(1, 99))
        Dim baixa As New cBaixaPagar()
        ' The paid-payable version reads Baixa_Pagar and loads the payment fields as well as the
        ' record number.
        Assert.True(baixa.LocalizarUltimoFornecedor(1, 10))
        Assert.Equal(5, baixa.Registro)
        Assert.Equal(79.5D, baixa.ValorPagamento)
        Assert.Equal(#2/27/2024#, baixa.DataPagamento)
        Assert.False(baixa.LocalizarUltimoFornecedor(1, 99))
    End Sub

    <Fact>
    Public Sub ContaPagar_Cadastro()
        NovaConta(1, 10, 1, 7, 100D)
        NovaConta(2, 20, 3, 5, 60D)
        ' The browse runs over company 1 in record order; Empresa must be set before the first
        ' call.
        Dim conta As New cMovimentoContaPagar With {.Empresa = 1}
        Assert.True(conta.LocalizarPrimeiro())
        Assert.Equal(1, conta.Registro)
        ' Moving before the first record returns False.
        Assert.False(conta.LocalizarAnterior())
        Assert.True(conta.LocalizarProximo())
        Assert.Equal("Fornecedor 20", conta.nomefornecedor)
        Assert.False(conta.LocalizarProximo())
        Assert.True(conta.LocalizarUltimo(1))
        ' Looks up by the supplier's name and loads the whole row, record 1 here.
        Assert.True(conta.LocalizarNome("Fornecedor 10"))
        Assert.Equal(1, conta.Registro)
        conta.Valor = 110.25D
        ' Alterar rewrites the row from the loaded fields, so the due date read by the earlier
        ' look-up survives the change of value.
        Assert.True(conta.Alterar(1, 1))
        Assert.True(conta.LocalizarCodigo(1, 1))
        Assert.Equal(110.25D, conta.Valor)
        Assert.Equal(#3/31/2024#, conta.DataVencimento)
        Assert.True(conta.Excluir(1, 1))
        Assert.False(conta.LocalizarCodigo(1, 1))
        ' Only payable 2 remains after record 1 is deleted.
        Assert.Equal(1, conta.MontaDS("SELECT * FROM Contas_Pagar").Tables("Contas_Pagar").Rows.Count)
        ' A payable with no dates set is still accepted.
        Assert.True(New cMovimentoContaPagar With {.Empresa = 1, .Registro = 7, .CodigoFornecedor = 30, .nomefornecedor = "Fornecedor 30", .Valor = 45D,
                                                   .NumeroDocumento = "NF7", .localcobranca = 2, .CodigoConta = 8, .Complemento = "sem datas"}.Incluir())
        Assert.True(conta.LocalizarCodigo(1, 7))   ' emission, due and typing dates stored as Null
        ' Each date stored as Null reads back as Date.MinValue.
        Assert.Equal(Date.MinValue, conta.DataEmissao)
        Assert.Equal(Date.MinValue, conta.DataVencimento)
        Assert.Equal(Date.MinValue, conta.DataDigitacao)
        Assert.Equal(45D, conta.Valor)
        Assert.Equal("sem datas", conta.Complemento)
        Dim baixa As New cBaixaPagar()
        NovaBaixa(5, 10, 2, 9)
        Assert.True(baixa.LocalizarCodigo(1, 5))
        baixa.TipoBaixa = 2
        ' Alterar takes the company and record of the row to rewrite.
        Assert.True(baixa.Alterar(1, 5))
        Assert.True(baixa.LocalizarCodigo(1, 5))
        Assert.Equal(CShort(2), baixa.TipoBaixa)
        Assert.True(baixa.Excluir(1, 5))
        Assert.False(baixa.LocalizarCodigo(1, 5))
        ' After the delete, Baixa_Pagar is empty again.
        Assert.Equal(0, baixa.MontaDS("SELECT * FROM Baixa_Pagar").Tables("Baixa_Pagar").Rows.Count)
        ' A paid entry with no emission, due or typing date and no billing place or account is
        ' still accepted.
        Assert.True(New cBaixaPagar With {.Empresa = 1, .Registro = 6, .CodigoFornecedor = 10, .NomeFornecedor = "Fornecedor 10", .Valor = 80D, .NumeroDocumento = "NF6",
                                          .Complemento = "", .DataPagamento = #2/27/2024#, .ValorPagamento = 80D}.Incluir())
        Dim semEmissao As New cBaixaPagar()
        Assert.True(semEmissao.LocalizarCodigo(1, 6))
        ' The missing emission date reads back as Date.MinValue, while the payment date and value
        ' come back intact.
        Assert.Equal(Date.MinValue, semEmissao.DataEmissao)
        Assert.Equal(#2/27/2024#, semEmissao.DataPagamento)
        Assert.Equal(80D, semEmissao.ValorPagamento)
    End Sub

    ''' <summary>
    ''' Inserts a forecast row for fuel "GC" with a forecast of 1000 and the given average, balance,
    ''' quantity and hour, the hour being parsed from text by CDate.
    ''' </summary>
    Private Shared Sub NovaPrevisao(ByVal pData As Date, ByVal pHora As String, ByVal pMedia As Decimal, ByVal pSaldo As Decimal, ByVal pQuantidade As Decimal)
        Dim prev As New cPrevisaoVendaPrazo With {.Empresa = 1, .Data = pData, .TipoCombustivel = "GC", .PrevisaoVendaPrazo = 1000D, .MediaVendaDiariaPrazo = pMedia,
                                                  .TotalVenda = 0D, .QuantidadeVendaPrazo = pQuantidade, .Saldo = pSaldo, .Hora = CDate(pHora)}
        Assert.True(prev.Incluir())
    End Sub

    <Fact>
    Public Sub PrevisaoVendaPrazo_GravaVendaPrazoDia()
        Dim prev As New cPrevisaoVendaPrazo()
        ' With no forecast before the day, nothing is recorded.
        Assert.Equal(0D, prev.GravaVendaPrazoDia(1, "GC", #3/10/2024#, 50D, 1000D))
        NovaPrevisao(#3/9/2024#, "08:00:00", 30D, 250D, 0D)
        ' The day before holds an average of 30 and a balance of 250; 30% of 1000 is 300, and the
        ' sale of 200 is below both caps, so all 200 is recorded.
        Assert.Equal(200D, prev.GravaVendaPrazoDia(1, "GC", #3/10/2024#, 200D, 1000D))
        ' The day's total adds up what GravaVendaPrazoDia recorded on that date.
        Assert.Equal(200D, prev.TotalVendaPrazoDia(1, "GC", #3/10/2024#))
        Assert.True(prev.LocalizarCodigo(1, "GC", #3/10/2024#))
        ' The new row carries the balance forward less the amount recorded: 250 - 200 = 50.
        Assert.Equal(50D, prev.Saldo)
        ' The average is copied from the previous row, not recomputed.
        Assert.Equal(30D, prev.MediaVendaDiariaPrazo)
        ' The new row is stamped with the current time of day.
        Assert.InRange((prev.Hora.TimeOfDay - TimeOfDay.TimeOfDay).TotalSeconds, -60, 1)
        ' 30% of 1000 leaves 100 for the day, capped again by the balance of 50; the first row of
        ' the day is moved to an earlier time so that the new one is the latest.
        Consulta(PastaDados & "sgp_data.mdb", "UPDATE Previsao_Venda_Prazo SET Hora = '1899-12-30 00:00:01' WHERE Data = '2024-03-10 00:00:00'")
        ' The day's cap of 300 less the 200 already recorded leaves 100, and the balance of 50
        ' caps it again, so only 50 of the 150 is recorded.
        Assert.Equal(50D, prev.GravaVendaPrazoDia(1, "GC", #3/10/2024#, 150D, 1000D))
        Assert.Equal(250D, prev.TotalVendaPrazoDia(1, "GC", #3/10/2024#))
        ' A day with no rows totals zero.
        Assert.Equal(0D, prev.TotalVendaPrazoDia(1, "GC", #3/11/2024#))
        ' The 3/11 day follows a row whose balance of 50 was taken in full, so nothing can be
        ' recorded.
        Assert.Equal(0D, prev.GravaVendaPrazoDia(1, "GC", #3/11/2024#, 10D, 1000D))
    End Sub

    <Fact>
    Public Sub PrevisaoVendaPrazo_AnterioresENavegacao()
        NovaPrevisao(#3/9/2024#, "08:00:00", 30D, 250D, 0D)
        NovaPrevisao(#3/10/2024#, "09:00:00", 31D, 200D, 50D)
        NovaPrevisao(#3/10/2024#, "15:00:00", 32D, 150D, 50D)
        Dim prev As New cPrevisaoVendaPrazo()
        ' The last row is the 15:00 row of 3/10, and its hour is used below as the cut-off.
        Assert.True(prev.LocalizarUltimo(1))
        Dim hora As Date = prev.Hora
        ' The balance before a date and hour comes from the latest earlier row: before 3/10 at
        ' 15:00 this is the 09:00 row, with 200.
        Assert.Equal(200D, prev.SaldoAnterior(1, "GC", #3/10/2024#, hora))
        Assert.Equal(31D, prev.MediaAnterior(1, "GC", #3/10/2024#, hora))
        ' Seven hours earlier the cut-off is 08:00, before both 3/10 rows, so the 3/9 row's
        ' balance of 250 is returned.
        Assert.Equal(250D, prev.SaldoAnterior(1, "GC", #3/10/2024#, hora.AddHours(-7)))
        ' On the next day every 3/10 row counts, and the latest one, at 15:00, gives 150.
        Assert.Equal(150D, prev.SaldoAnterior(1, "GC", #3/11/2024#, hora))
        ' No row lies before 3/9 at the start of the day, so the average falls back to 0.
        Assert.Equal(0D, prev.MediaAnterior(1, "GC", #3/9/2024#, hora.AddHours(-8)))
        ' Browsing back from 3/10 15:00 reaches 3/10 09:00 (average 31), then 3/9.
        Assert.True(prev.LocalizarAnterior())
        Assert.Equal(31D, prev.MediaVendaDiariaPrazo)
        Assert.True(prev.LocalizarAnterior())
        Assert.Equal(#3/9/2024#, prev.Data)
        Assert.False(prev.LocalizarAnterior())
        Assert.True(prev.LocalizarProximo())
        Assert.Equal(31D, prev.MediaVendaDiariaPrazo)
        Assert.True(prev.LocalizarPrimeiro())
        Assert.Equal(30D, prev.MediaVendaDiariaPrazo)
        ' Deletes every row of the day; a second call finds nothing and returns False.
        Assert.True(prev.ExcluiRegistros(1, "GC", #3/10/2024#))
        Assert.False(prev.ExcluiRegistros(1, "GC", #3/10/2024#))
        Assert.False(prev.LocalizarCodigo(1, "GC", #3/10/2024#))
        Assert.Equal(1, prev.MontaDS("SELECT * FROM Previsao_Venda_Prazo").Tables("Previsao_Venda_Prazo").Rows.Count)
        ' More than 30 rows in a day: the browse still finds the neighbours of a row past the 30th.
        For minuto As Integer = 0 To 39
            ' Forty rows on 3/12, one a minute from 10:00 to 10:39, all with balance 100.
            NovaPrevisao(#3/12/2024#, "10:" & minuto.ToString("00") & ":00", 40D, 100D, 0D)
        Next
        Assert.True(prev.LocalizarPrimeiro())
        ' From the lone 3/9 row the next row is on 3/12.
        Assert.True(prev.LocalizarProximo())
        Assert.Equal(#3/12/2024#, prev.Data)
        Assert.True(prev.LocalizarAnterior())
        Assert.Equal(#3/9/2024#, prev.Data)
        Assert.True(prev.LocalizarUltimo(1))
        Assert.True(prev.LocalizarAnterior())
        ' Back one row from the last and forward again returns to the 10:39 row.
        Assert.True(prev.LocalizarProximo())
        Assert.Equal(New TimeSpan(10, 39, 0), prev.Hora.TimeOfDay)
        ' 40 rows of the day at or after 10:00: the row before them is still found.
        Assert.Equal(250D, prev.SaldoAnterior(1, "GC", #3/12/2024#, hora.Date.AddHours(10)))
        Assert.Equal(30D, prev.MediaAnterior(1, "GC", #3/12/2024#, hora.Date.AddHours(10)))
        ' A row saved at midnight stores a NULL Hora (sqlHora of 00:00:00); it reads back as 00:00:00.
        NovaPrevisao(#3/13/2024#, "00:00:00", 41D, 90D, 0D)
        Assert.True(prev.LocalizarCodigo(1, "GC", #3/13/2024#))
        Assert.Equal(41D, prev.MediaVendaDiariaPrazo)
        Assert.Equal(TimeSpan.Zero, prev.Hora.TimeOfDay)
    End Sub

End Class
