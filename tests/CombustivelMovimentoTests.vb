' Fuel movements: cost prices, fuellings, measurements, deliveries, LMC book, calibrations,
' justifications and the automation requests.
Public Class CombustivelMovimentoTests
    Inherits CombustivelBase

    ''' <summary>
    ''' Inserts a cost-price row for company 1, order 1, with an opening stock of 100 at 5 and a
    ''' sale of 150 at 5. The entry quantity and value are optional. pTipoCusto goes to Incluir,
    ''' where "CustoReal" makes the stored opening and sale values computed, as the next test shows.
    ''' </summary>
    Private Shared Function NovoPrecoCusto(ByVal pTipo As String, ByVal pData As Date, Optional ByVal pQtdEntrada As Decimal = 0, Optional ByVal pValorEntrada As Decimal = 0,
                                           Optional ByVal pTipoCusto As String = "") As cPrecoCustoCombustivel
        Dim preco As New cPrecoCustoCombustivel With {.Empresa = 1, .TipoCombustivel = pTipo, .Data = pData, .Ordem = 1, .QuantidadeInicial = 100D, .ValorInicial = 5D,
                                                      .QuantidadeEntrada = pQtdEntrada, .ValorEntrada = pValorEntrada, .QuantidadeVenda = 150D, .ValorVenda = 5D}
        Assert.True(preco.Incluir(pTipoCusto))
        Return preco
    End Function

    <Fact>
    Public Sub PrecoCustoCombustivel_Cadastro()
        ' Inserted as GC D2, GC D1, AL D3, GC D3. Navigation below runs AL D3, GC D1, GC D2, GC
        ' D3, so rows order by fuel type first and by date within it.
        NovoPrecoCusto("GC", D2)
        NovoPrecoCusto("GC", D1)
        NovoPrecoCusto("AL", D3)
        NovoPrecoCusto("GC", D3)
        Dim preco As New cPrecoCustoCombustivel With {.Empresa = 1}
        Assert.True(preco.LocalizarPrimeiro())
        Assert.Equal("AL", preco.TipoCombustivel)
        Assert.False(preco.LocalizarAnterior())
        Assert.True(preco.LocalizarProximo())
        Assert.Equal(D1, preco.Data)
        Assert.True(preco.LocalizarProximo())
        Assert.Equal(D2, preco.Data)
        Assert.True(preco.LocalizarAnterior())
        Assert.Equal(D1, preco.Data)
        Assert.True(preco.LocalizarPrimeiro())
        Assert.Equal("AL", preco.TipoCombustivel)
        ' With these arguments LocalizarUltimo still lands on the final row, GC on D3, not on a
        ' row dated D1.
        Assert.True(preco.LocalizarUltimo(1, "", D1, 0))
        Assert.Equal("GC", preco.TipoCombustivel)
        Assert.Equal(D3, preco.Data)
        Assert.False(preco.LocalizarProximo())
        Assert.True(preco.LocalizarAnterior())
        Assert.Equal(D2, preco.Data)
        preco.QuantidadeVenda = 80.5D
        Assert.True(preco.Alterar(1, "GC", D2, 1))
        ' Removing the AL row leaves the three GC rows.
        Assert.True(preco.Excluir(1, "AL", D3, 1))
        Assert.False(preco.LocalizarCodigo(1, "AL", D3, 1))
        Assert.True(preco.LocalizarCodigo(1, "GC", D2, 1))
        Assert.Equal(80.5D, preco.QuantidadeVenda)
        Assert.Equal(3, preco.MontaDS("SELECT * FROM Preco_Custo_Combustivel").Tables("Preco_Custo_Combustivel").Rows.Count)
        SemErros()
    End Sub

    <Fact>
    Public Sub PrecoCustoCombustivel_CustoRealMediaPonderada()
        ' The opening value comes from the last earlier entry price; the sale value weighs the
        ' opening stock at the opening value and the rest at the entry value.
        NovoPrecoCusto("GC", D1, 1000D, 5.2D)
        ' The D1 row's entry value of 5.2 becomes the opening value on D2. Of the 150 litres sold,
        ' 100 come from opening stock and the other 50 from the 500-litre entry at 6.
        Dim preco As cPrecoCustoCombustivel = NovoPrecoCusto("GC", D2, 500D, 6D, "CustoReal")
        Assert.Equal(D2, preco.Data)
        Assert.True(preco.LocalizarCodigo(1, "GC", D2, 1))
        Assert.Equal(5.2D, preco.ValorInicial)
        Assert.Equal(5.4667D, preco.ValorVenda)            ' (100 * 5.20 + 50 * 6.00) / 150
        ' No entry that day: the sale value stays the opening value.
        preco = NovoPrecoCusto("GC", D3, 0D, 0D, "CustoReal")
        Assert.True(preco.LocalizarCodigo(1, "GC", D3, 1))
        ' The opening value of 6 is the D2 entry price, the latest earlier one. With no entry on
        ' D3, all 150 litres are priced at it.
        Assert.Equal(6D, preco.ValorInicial)
        Assert.Equal(6D, preco.ValorVenda)
        ' No earlier row: the opening value stays as given.
        preco = NovoPrecoCusto("DS", D3, 10D, 4D, "CustoReal")
        Assert.True(preco.LocalizarCodigo(1, "DS", D3, 1))
        Assert.Equal(5D, preco.ValorInicial)
        Assert.Equal(4.6667D, preco.ValorVenda)            ' (100 * 5.00 + 50 * 4.00) / 150
        SemErros()
    End Sub

    ''' <summary>
    ''' Inserts a fuelling of 20.5 litres of GC with a fixed meter reading and Acerto set. The key
    ''' passed later to Alterar, Excluir and LocalizarCodigo is company, nozzle, date and hour.
    ''' </summary>
    Private Shared Function NovoAbastecimento(ByVal pBico As Short, ByVal pData As Date, ByVal pHora As Date) As cMovimentoAbastecimento
        Dim abast As New cMovimentoAbastecimento With {.Empresa = 1, .Bico = pBico, .Data = pData, .Hora = pHora, .TempoAbastecimento = "11111", .Quantidade = 20.5D,
                                                       .Acerto = True, .Encerrante = 12345.67D, .TipoCombustivel = "GC"}
        Assert.True(abast.Incluir())
        Return abast
    End Function

    <Fact>
    Public Sub MovimentoAbastecimento_Cadastro()
        ' Inserted out of order. The first row is nozzle 1 at 10:00 on D1, ahead of nozzle 2 at
        ' 9:00, so rows order by date, then nozzle, then hour.
        NovoAbastecimento(1, D2, #8:00:00 AM#)
        NovoAbastecimento(2, D1, #9:00:00 AM#)
        NovoAbastecimento(1, D1, #10:00:00 AM#)
        Dim abast As New cMovimentoAbastecimento With {.Empresa = 1}
        Assert.True(abast.LocalizarPrimeiro())
        Assert.Equal(CShort(1), abast.Bico)
        Assert.Equal(10, abast.Hora.Hour)
        Assert.False(abast.LocalizarAnterior())
        Assert.True(abast.LocalizarProximo())
        Assert.Equal(CShort(2), abast.Bico)
        Assert.True(abast.LocalizarProximo())
        Assert.Equal(D2, abast.Data)
        Assert.False(abast.LocalizarProximo())
        ' From the last row (D2), one step back reaches nozzle 2 on D1, the last row of the
        ' earlier date.
        Assert.True(abast.LocalizarUltimo(1))
        Assert.True(abast.LocalizarAnterior())
        Assert.Equal(CShort(2), abast.Bico)
        Assert.True(abast.Acerto)
        Assert.Equal(12345.67D, abast.Encerrante)
        abast.Quantidade = 30D
        Assert.True(abast.Alterar(1, 2, D1, #9:00:00 AM#))
        ' Deleting the D2 row leaves the two D1 rows.
        Assert.True(abast.Excluir(1, 1, D2, #8:00:00 AM#))
        Assert.False(abast.LocalizarCodigo(1, 1, D2, #8:00:00 AM#))
        Assert.True(abast.LocalizarCodigo(1, 2, D1, #9:00:00 AM#))
        Assert.Equal(30D, abast.Quantidade)
        Assert.Equal(2, abast.MontaDS("SELECT * FROM Movimento_Abastecimento").Tables("Movimento_Abastecimento").Rows.Count)
        ' A fuelling with no fuel type is still updated.
        Dim semTipo As New cMovimentoAbastecimento With {.Empresa = 1, .Bico = 3, .Data = D3, .Hora = #7:00:00 AM#, .TempoAbastecimento = "11111"}
        ' Only the key and TempoAbastecimento are set; TipoCombustivel is never assigned, yet
        ' Incluir and the Alterar below both succeed.
        Assert.True(semTipo.Incluir())
        semTipo.Quantidade = 5D
        Assert.True(semTipo.Alterar(1, 3, D3, #7:00:00 AM#))
        ' A busy day: the next and the previous fuelling lie past the first 25 rows of the day.
        For minuto As Integer = 0 To 29
            ' Thirty fuellings on nozzle 5, one per minute from 6:00 to 6:29.
            NovoAbastecimento(5, D3, TimeSerial(6, minuto, 0))
        Next
        ' Nozzle 3's 7:00 row sorts before nozzle 5 on D3. The neighbours of 6:28 and 6:01 are
        ' therefore the adjacent minutes on nozzle 5: 6:29 forward and 6:00 back.
        Assert.True(abast.LocalizarCodigo(1, 5, D3, #6:28:00 AM#))
        Assert.True(abast.LocalizarProximo())
        Assert.Equal(29, abast.Hora.Minute)
        Assert.True(abast.LocalizarCodigo(1, 5, D3, #6:01:00 AM#))
        Assert.True(abast.LocalizarAnterior())
        Assert.Equal(0, abast.Hora.Minute)
        SemErros()
    End Sub

    <Fact>
    Public Sub BaixaAbastecimento_Cadastro()
        ' Two write-offs on D1 at 10:30: nozzle 1 with 10 litres and nozzle 2 with 20.
        For bico As Short = 1 To 2
            Assert.True(New cBaixaAbastecimento With {.Empresa = 1, .Bico = bico, .Data = D1, .Hora = #10:30:00 AM#, .Quantidade = 10D * bico,
                                                      .DocumentoGerado = "CF", .DataBaixa = D2, .HoraBaixa = #11:00:00 AM#}.Incluir())
        Next
        ' No company is set here; the look-ups below take it as an argument.
        Dim baixa As New cBaixaAbastecimento()
        Assert.True(baixa.LocalizarCodigo(1, 2, D1, #10:30:00 AM#))
        Assert.Equal(20D, baixa.Quantidade)
        Assert.Equal(D2, baixa.DataBaixa)
        Assert.Equal(11, baixa.HoraBaixa.Hour)
        baixa.DocumentoGerado = "NF"
        Assert.True(baixa.Alterar(1, 2, D1, #10:30:00 AM#))
        Assert.True(baixa.Excluir(1, 1, D1, #10:30:00 AM#))
        Assert.False(baixa.LocalizarCodigo(1, 1, D1, #10:30:00 AM#))
        ' After nozzle 1's row is deleted only nozzle 2's remains, so row 0 carries the NF written
        ' by Alterar.
        Assert.Equal("NF", baixa.MontaDS("SELECT * FROM BaixaAbastecimento").Tables("BaixaAbastecimento").Rows(0)("Documento Gerado"))
        ' The same key is deleted twice. The second call returns False and writes an Excluir line
        ' to the RN log, so this test cannot end with SemErros.
        Assert.False(baixa.Excluir(1, 1, D1, #10:30:00 AM#))
        Assert.Contains("Excluir", LogRN())      ' the missing row is only logged
        ' A fuelling not yet written off: its empty write-off date and hour are stored as Null.
        Assert.True(New cBaixaAbastecimento With {.Empresa = 1, .Bico = 3, .Data = D1, .Hora = #10:30:00 AM#, .Quantidade = 5D, .DocumentoGerado = "CF"}.Incluir())
        ' The row inserted just above had no DataBaixa or HoraBaixa set, and the date reads back
        ' as Date.MinValue.
        Assert.True(baixa.LocalizarCodigo(1, 3, D1, #10:30:00 AM#))
        Assert.Equal(Date.MinValue, baixa.DataBaixa)
        Assert.Equal("CF", baixa.DocumentoGerado)
    End Sub

    <Fact>
    Public Sub MedicaoCombustivel_CadastroTotalEExclusaoDoDia()
        ' Three readings, all at ruler 1.25: D1 tank 1 GC 1000.5, D1 tank 2 DS 2000, and D2 tank 1
        ' GC 900.
        For Each m As Object() In {New Object() {D1, 1S, "GC", 1000.5D}, New Object() {D1, 2S, "DS", 2000D}, New Object() {D2, 1S, "GC", 900D}}
            Assert.True(New cMedicaoCombustivel With {.NomeTabela = "MedicaoCombustivel", .Empresa = 1, .Data = m(0), .NumeroTanque = m(1), .TipoCombustivel = m(2), .Quantidade = m(3), .MedidaRegua = 1.25D}.Incluir())
        Next
        Dim med As New cMedicaoCombustivel With {.NomeTabela = "MedicaoCombustivel", .Empresa = 1}
        ' TotalCombustivel sums the quantity of one day. An empty fuel type sums every fuel
        ' (1000.5 + 2000 = 3000.5), and a day without rows gives 0.
        Assert.Equal(1000.5D, med.TotalCombustivel(1, "GC", D1))
        Assert.Equal(3000.5D, med.TotalCombustivel(1, "", D1))
        Assert.Equal(0D, med.TotalCombustivel(1, "GC", D3))
        Assert.True(med.LocalizarPrimeiro())
        Assert.Equal(1.25D, med.MedidaRegua)
        ' The step forward from D1 reaches D2 although D1 has a second tank, so this step goes to
        ' a later date rather than to the next tank.
        Assert.True(med.LocalizarProximo(1, D1))
        Assert.Equal(D2, med.Data)
        Assert.False(med.LocalizarProximo(1, D2))
        ' Stepping back from D2 reaches D1 tank 2, the last tank of the earlier date.
        Assert.True(med.LocalizarAnterior(1, D2))
        Assert.Equal(CShort(2), med.NumeroTanque)
        Assert.True(med.LocalizarUltimo(1))
        med.Quantidade = 950D
        ' The D2 total now equals the one changed reading, 950.
        Assert.True(med.Alterar(1, D2, 1))
        Assert.Equal(950D, med.TotalCombustivel(1, "", D2))
        Assert.True(med.Excluir(1, D2, 1))
        Assert.False(med.LocalizarCodigo(1, D2, 1))
        ' ExcluirRegistros removes every row of the day and returns False when the day has none.
        ' After it and the D2 deletion, the table is empty.
        Assert.False(med.ExcluirRegistros(1, D3))
        Assert.True(med.ExcluirRegistros(1, D1))
        Assert.Equal(0, med.MontaDS("SELECT * FROM MedicaoCombustivel").Tables("MedicaoCombustivel").Rows.Count)
        SemErros()
    End Sub

    ''' <summary>
    ''' Inserts an entry line whose litre price is pValor / pQtd (25000 / 5000 = 5, 15300 / 3000 =
    ''' 5.1), so pQtd must not be zero. Item and Ordem both get pOrdem, and the issue date is the
    ''' day before pData.
    ''' </summary>
    Private Shared Function NovaEntrada(ByVal pData As Date, ByVal pTipo As String, ByVal pNota As String, ByVal pOrdem As Short, ByVal pQtd As Decimal,
                                        ByVal pValor As Decimal, ByVal pFornecedor As Short) As cEntradaCombustivel
        Dim entrada As New cEntradaCombustivel With {.NomeTabela = "Entrada_Combustivel", .Empresa = 1, .Data = pData, .TipoCombustivel = pTipo, .NumeroNota = pNota,
                                                     .ValorLitro = pValor / pQtd, .Quantidade = pQtd, .ValorEntrada = pValor, .CodigoFornecedor = pFornecedor, .Item = pOrdem,
                                                     .Ordem = pOrdem, .CodigoProduto = 101, .DataEmissao = pData.AddDays(-1)}
        Assert.True(entrada.Incluir())
        Return entrada
    End Function

    <Fact>
    Public Sub EntradaCombustivel_Cadastro()
        ' Inserted as DS D2, GC D1 order 2, GC D1 order 1. Navigation runs D1 order 1, D1 order 2,
        ' then D2, so rows order by date and then by order.
        NovaEntrada(D2, "DS", "200", 1, 2000D, 9000D, 8)
        NovaEntrada(D1, "GC", "100", 2, 3000D, 15300D, 7)
        NovaEntrada(D1, "GC", "100", 1, 5000D, 25000D, 7)
        Dim entrada As New cEntradaCombustivel With {.NomeTabela = "Entrada_Combustivel", .Empresa = 1}
        Assert.True(entrada.LocalizarPrimeiro())
        Assert.Equal(CShort(1), entrada.Ordem)
        Assert.False(entrada.LocalizarAnterior())
        Assert.True(entrada.LocalizarProximo())
        Assert.Equal(CShort(2), entrada.Ordem)
        Assert.Equal(D1.AddDays(-1), entrada.DataEmissao)
        Assert.True(entrada.LocalizarProximo())
        Assert.Equal("DS", entrada.TipoCombustivel)
        Assert.False(entrada.LocalizarProximo())
        Assert.True(entrada.LocalizarUltimo(1))
        Assert.True(entrada.LocalizarAnterior())
        Assert.Equal(3000D, entrada.Quantidade)
        entrada.ValorFrete = 120D
        ' The key is company, date, fuel, note number and order.
        Assert.True(entrada.Alterar(1, D1, "GC", "100", 2))
        Assert.True(entrada.Excluir(1, D2, "DS", "200", 1))
        Assert.False(entrada.LocalizarCodigo(1, D2, "DS", "200", 1))
        Assert.True(entrada.LocalizarCodigo(1, D1, "GC", "100", 2))
        Assert.Equal(120D, entrada.ValorFrete)
        Assert.Equal(D1.AddDays(-1), entrada.DataEmissao)
        Assert.Equal(2, entrada.MontaDS("SELECT * FROM Entrada_Combustivel").Tables("Entrada_Combustivel").Rows.Count)
        ' A note with no issue date: the date is stored as Null and read back as empty.
        Assert.True(New cEntradaCombustivel With {.NomeTabela = "Entrada_Combustivel", .Empresa = 1, .Data = D3, .TipoCombustivel = "GC", .NumeroNota = "300",
                                                  .Ordem = 1, .Quantidade = 10D}.Incluir())
        ' The D3 note was written with only its key and quantity, and its missing issue date reads
        ' back as Date.MinValue.
        Assert.True(entrada.LocalizarCodigo(1, D3, "GC", "300", 1))
        Assert.Equal(Date.MinValue, entrada.DataEmissao)
        Assert.Equal(10D, entrada.Quantidade)
        SemErros()
    End Sub

    <Fact>
    Public Sub EntradaCombustivel_TotaisENotasDoFornecedor()
        NovaEntrada(D1, "GC", "100", 1, 5000D, 25000D, 7)
        NovaEntrada(D1, "GC", "100", 2, 3000D, 15300D, 7)
        NovaEntrada(D2, "DS", "200", 1, 2000D, 9000D, 8)
        Dim entrada As New cEntradaCombustivel With {.NomeTabela = "Entrada_Combustivel"}
        ' Supplier 7 has the two item rows of note 100, and the result is 2. An unknown supplier
        ' gives 0.
        Assert.Equal(CShort(2), entrada.ExisteNfFornecedor(1, 7))
        Assert.Equal(CShort(0), entrada.ExisteNfFornecedor(1, 99))
        ' Totals sum quantity over the date range. GC from D1 to D2 is 5000 + 3000 = 8000. Every
        ' fuel from D1 to D3 adds the DS 2000, for 10000. GC has nothing from D2 on.
        Assert.Equal(8000D, entrada.TotalQuantidade(1, "GC", D1, D2))
        Assert.Equal(10000D, entrada.TotalQuantidade(1, "", D1, D3))
        Assert.Equal(0D, entrada.TotalQuantidade(1, "GC", D2, D3))
        ' DadosEntradaData returns the quantity and the average litre price, each ended by |@|.
        ' The 8000 litres cost 25000 + 15300 = 40300, and 40300 / 8000 = 5.0375, written with
        ' eight integer digits and a comma. A day without entries gives 0 for both.
        Assert.Equal("8000|@|00000005,0375|@|", entrada.DadosEntradaData(1, D1, "GC"))
        Assert.Equal("0|@|0|@|", entrada.DadosEntradaData(1, D3, "GC"))
        ' A complement note with no litres gives no average price instead of dividing by zero.
        Assert.True(New cEntradaCombustivel With {.NomeTabela = "Entrada_Combustivel", .Empresa = 1, .Data = D3, .TipoCombustivel = "DS", .NumeroNota = "301",
                                                  .Ordem = 1, .ValorEntrada = 50D}.Incluir())
        ' The quantity field is 0 as well, the same text as an empty day.
        Assert.Equal("0|@|0|@|", entrada.DadosEntradaData(1, D3, "DS"))
        ' The search takes the latest GC entry strictly before the given date. From D3 it finds
        ' D1; from D1 it finds nothing, since D1's own rows do not count.
        Assert.True(entrada.LocalizarUltimoCombustivel(1, D3, "GC"))
        Assert.Equal(D1, entrada.Data)
        Assert.False(entrada.LocalizarUltimoCombustivel(1, D1, "GC"))
        SemErros()
    End Sub

    <Fact>
    Public Sub EntradaCombustivel_ChaveAntigaPorItemEConversao()
        ' The helper sets Item equal to Ordem, so here the item-based and order-based keys start
        ' out the same.
        NovaEntrada(D1, "GC", "100", 1, 5000D, 25000D, 7)
        NovaEntrada(D1, "GC", "100", 2, 3000D, 15300D, 7)
        Dim entrada As New cEntradaCombustivel With {.NomeTabela = "Entrada_Combustivel"}
        ' The Old methods address the row by item: item 2 exists, item 3 does not.
        Assert.True(entrada.LocalizarCodigoOld(1, D1, "GC", "100", 2))
        entrada.Quantidade = 3100D
        Assert.True(entrada.AlterarOld(1, D1, "GC", "100", 2))
        Assert.False(entrada.LocalizarCodigoOld(1, D1, "GC", "100", 3))
        ' Sets product 55 and then moves the order of item 2 to 9. The row is afterwards found
        ' under order 9, with that product and the 3100 litres written by AlterarOld.
        Assert.True(entrada.zzConversaoDefineCodigoProduto(1, D1, "GC", "100", 2, 55))
        Assert.True(entrada.zzConversaoDefineOrdem(1, D1, "GC", "100", 2, 9))
        Assert.False(entrada.zzConversaoDefineOrdem(1, D1, "GC", "100", 3, 9))
        Assert.True(entrada.LocalizarCodigo(1, D1, "GC", "100", 9))
        Assert.Equal(CShort(55), entrada.CodigoProduto)
        Assert.Equal(3100D, entrada.Quantidade)
        SemErros()
    End Sub

    <Fact>
    Public Sub LivroLMC_CadastroEUltimoLivro()
        ' Three books: GC on D1 (book 1), DS on D1 (book 1), and GC on D3 (book 2).
        For Each l As Object() In {New Object() {"GC", D1, "1"}, New Object() {"DS", D1, "1"}, New Object() {"GC", D3, "2"}}
            Assert.True(New cLivroLMC With {.Empresa = 1, .TipoCombustivel = l(0), .TipoLivro = "LMC", .DataInicial = l(1), .DataFinal = CDate(l(1)).AddDays(30),
                                            .PaginaInicial = 1, .PaginaFinal = 31, .NumeroLivro = l(2)}.Incluir())
        Next
        Dim livro As New cLivroLMC With {.Empresa = 1}
        ' Navigation runs GC D1, DS D1, GC D3. Books order by initial date and, within a day, by
        ' fuel type descending, which the next test shows more fully.
        Assert.True(livro.LocalizarPrimeiro())
        Assert.Equal("GC", livro.TipoCombustivel)
        Assert.False(livro.LocalizarAnterior())
        Assert.True(livro.LocalizarProximo())
        Assert.Equal("DS", livro.TipoCombustivel)
        Assert.True(livro.LocalizarProximo())
        Assert.Equal("2", livro.NumeroLivro)
        Assert.False(livro.LocalizarProximo())
        Assert.True(livro.LocalizarUltimo(1))
        Assert.True(livro.LocalizarAnterior())
        Assert.Equal("DS", livro.TipoCombustivel)
        ' LocalizarUltimoLivro finds the latest initial date, D3. The per-fuel variant, restricted
        ' to DS, finds its only book on D1.
        Assert.True(livro.LocalizarUltimoLivro(1, "LMC"))
        Assert.Equal(D3, livro.DataInicial)
        Assert.True(livro.LocalizarUltimoLivroCombustivel(1, "LMC", "DS"))
        Assert.Equal(D1, livro.DataInicial)
        Assert.False(livro.LocalizarUltimoLivroCombustivel(1, "LMC", "AL"))
        ' Marks the books of the D1 period as concluded. Both D1 books are counted; the D3 book is
        ' not.
        Assert.True(livro.AlterarConcluidoMesAno(1, D1, D1.AddDays(30), True))
        Assert.Equal(2L, Banco("SELECT COUNT(*) FROM LivroLMC WHERE Concluido <> 0"))
        Assert.True(livro.LocalizarCodigo(1, "GC", "LMC", D1))
        Assert.True(livro.Concluido)
        livro.PaginaFinal = 40
        Assert.True(livro.Alterar(1, "GC", "LMC", D1))
        ' The D3 book is deleted, leaving two rows, so the call after SemErros finds no book for
        ' D3 and returns False.
        Assert.True(livro.Excluir(1, "GC", "LMC", D3))
        Assert.Equal(2, livro.MontaDS("SELECT * FROM LivroLMC").Tables("LivroLMC").Rows.Count)
        SemErros()
        Assert.False(livro.AlterarConcluidoMesAno(1, D3, D3, True))
        ' A book still open is saved without its final date (stored as NULL) and reads back empty.
        Assert.True(New cLivroLMC With {.Empresa = 1, .TipoCombustivel = "AL", .TipoLivro = "LMC", .DataInicial = D3, .PaginaInicial = 1, .NumeroLivro = "3"}.Incluir())
        ' The open AL book reads back with DataFinal as Date.MinValue.
        Assert.True(livro.LocalizarCodigo(1, "AL", "LMC", D3))
        Assert.Equal(Date.MinValue, livro.DataFinal)
        Assert.Equal("3", livro.NumeroLivro)
    End Sub

    <Fact>
    Public Sub LivroLMC_NavegaEntreMaisDeDezNoMesmoDia()
        ' Twelve books on the same day with fuel types "10" to "21". Since all are two digits,
        ' text order matches number order.
        For i As Integer = 10 To 21
            Assert.True(New cLivroLMC With {.Empresa = 1, .TipoCombustivel = CStr(i), .TipoLivro = "LMC", .DataInicial = D1, .DataFinal = D1.AddDays(30),
                                            .PaginaInicial = 1, .PaginaFinal = 31, .NumeroLivro = "1"}.Incluir())
        Next
        Dim livro As New cLivroLMC With {.Empresa = 1}
        ' The first row is "21", because within a day the fuel type is descending. Forward steps
        ' run from 20 down to 10, back steps climb to 21, and each end returns False.
        Assert.True(livro.LocalizarPrimeiro())
        For i As Integer = 20 To 10 Step -1
            Assert.True(livro.LocalizarProximo())
            Assert.Equal(CStr(i), livro.TipoCombustivel)
        Next
        Assert.False(livro.LocalizarProximo())
        For i As Integer = 11 To 21
            Assert.True(livro.LocalizarAnterior())
            Assert.Equal(CStr(i), livro.TipoCombustivel)
        Next
        Assert.False(livro.LocalizarAnterior())
        SemErros()
    End Sub

    ''' <summary>
    ''' Inserts a calibration costing 4.333 and selling at 5.999 a litre, with ValorTotal = pQtd *
    ''' 5.999 (20 litres give 119.98). Incluir also creates its cash entries.
    ''' </summary>
    Private Shared Function NovaAfericao(ByVal pData As Date, ByVal pPeriodo As Short, ByVal pBomba As Short, ByVal pTipo As String, ByVal pQtd As Decimal) As cMovimentoAfericao
        Dim afericao As New cMovimentoAfericao With {.NomeTabela = "Movimento_Afericao", .Empresa = 1, .Data = pData, .Periodo = pPeriodo, .CodigoBomba = pBomba,
                                                     .Quantidade = pQtd, .PrecoCusto = 4.333D, .PrecoVenda = 5.999D, .ValorTotal = pQtd * 5.999D, .TipoCombustivel = pTipo}
        Assert.True(afericao.Incluir())
        Return afericao
    End Function

    <Fact>
    Public Sub MovimentoAfericao_CadastroComLancamentosDeCaixa()
        Dim afericao As cMovimentoAfericao = NovaAfericao(D1, 1, 2, "GC", 20D)
        ' The first calibration of the day gets cash movements 1 (credit) and 2 (debit).
        Assert.Equal(1, afericao.NumeroMovimentoCaixaCredito)
        Assert.Equal(2, afericao.NumeroMovimentoCaixaDebito)
        NovaAfericao(D1, 1, 1, "GC", 20D)
        NovaAfericao(D2, 1, 3, "DS", 12D)
        ' The two 20-litre calibrations on D1 give four cash rows of 119.98, a credit and a debit
        ' for each. The debit of movement 2 belongs to the pump 2 calibration and carries "Bico 2"
        ' as its document.
        Assert.Equal(4L, Banco("SELECT COUNT(*) FROM Movimento_Caixa WHERE Data = '2024-03-10 00:00:00' AND Valor = 119.98"))
        Assert.Equal("Bico 2", Banco("SELECT [Numero do Documento] FROM Movimento_Caixa WHERE Data = '2024-03-10 00:00:00' AND [Numero do Movimento] = 2 AND [Numero da Conta Debito] = '2404'"))
        afericao = New cMovimentoAfericao With {.NomeTabela = "Movimento_Afericao", .Empresa = 1}
        ' Order is by date, then pump: D1 pump 1, D1 pump 2, D2 pump 3.
        Assert.True(afericao.LocalizarPrimeiro())
        Assert.Equal(CShort(1), afericao.CodigoBomba)
        Assert.False(afericao.LocalizarAnterior())
        Assert.True(afericao.LocalizarProximo())
        Assert.Equal(CShort(2), afericao.CodigoBomba)
        Assert.True(afericao.LocalizarProximo())
        Assert.False(afericao.LocalizarProximo())
        Assert.True(afericao.LocalizarUltimo(1))
        Assert.True(afericao.LocalizarAnterior())
        Assert.Equal(CShort(2), afericao.CodigoBomba)
        afericao.Quantidade = 10D
        afericao.ValorTotal = 59.99D
        ' Alterar changes the debit cash entry of pump 2's calibration to the new total, 59.99,
        ' which is read back by its movement number.
        Assert.True(afericao.Alterar(1, D1, 1, 2, "False"))
        Assert.Equal(59.99, Banco("SELECT Valor FROM Movimento_Caixa WHERE Data = '2024-03-10 00:00:00' AND [Numero do Movimento] = " & afericao.NumeroMovimentoCaixaDebito))
        ' Three calibrations made six cash rows. Deleting pump 1's calibration removes its pair,
        ' leaving four.
        Assert.True(afericao.Excluir(1, D1, 1, 1, "False"))
        Assert.False(afericao.LocalizarCodigo(1, D1, 1, 1, False))
        Assert.Equal(4L, Banco("SELECT COUNT(*) FROM Movimento_Caixa"))
        Assert.Equal(2, afericao.MontaDS("SELECT * FROM Movimento_Afericao").Tables("Movimento_Afericao").Rows.Count)
        SemErros()
        ' The same calibration again is refused, and its two cash entries go with it.
        Dim repetida As New cMovimentoAfericao With {.NomeTabela = "Movimento_Afericao", .Empresa = 1, .Data = D2, .Periodo = 1, .CodigoBomba = 3,
                                                     .Quantidade = 12D, .ValorTotal = 71.99D, .TipoCombustivel = "DS"}
        ' D2, period 1, pump 3 already exists, so Incluir returns False. The cash count stays at
        ' four, so no pair is left behind.
        Assert.False(repetida.Incluir())
        Assert.Equal(4L, Banco("SELECT COUNT(*) FROM Movimento_Caixa"))
        ' A day of many pumps: the next calibration lies past the first 55 rows.
        For bomba As Short = 10 To 66
            NovaAfericao(D3, 1, bomba, "GC", 1D)
        Next
        ' Pumps 10 to 66 give 57 rows on D3. Pump 66 is the last and pump 10 the first, reached
        ' from 65 and 11 respectively.
        Assert.True(afericao.LocalizarCodigo(1, D3, 1, 65, False))
        Assert.True(afericao.LocalizarProximo())
        Assert.Equal(CShort(66), afericao.CodigoBomba)
        Assert.True(afericao.LocalizarCodigo(1, D3, 1, 11, False))
        Assert.True(afericao.LocalizarAnterior())
        Assert.Equal(CShort(10), afericao.CodigoBomba)
    End Sub

    <Fact>
    Public Sub MovimentoAfericao_Totais()
        ' Three calibrations: GC 20 litres in period 1 and GC 30 litres in period 2 on D1, and DS
        ' 10 litres in period 1 on D2.
        NovaAfericao(D1, 1, 1, "GC", 20D)
        NovaAfericao(D1, 2, 2, "GC", 30D)
        NovaAfericao(D2, 1, 3, "DS", 10D)
        Dim afericao As New cMovimentoAfericao With {.NomeTabela = "Movimento_Afericao"}
        ' The last two arguments bound the period. The range 1 to 9 takes all rows (50 for GC, 60
        ' for every fuel). The range 1 to 1 drops the 30-litre period-2 row, leaving 20 + 10 = 30.
        Assert.Equal(50D, afericao.TotalQtdData(1, "GC", D1, D2, 1, 9))
        Assert.Equal(60D, afericao.TotalQtdData(1, "", D1, D2, 1, 9))
        Assert.Equal(30D, afericao.TotalQtdData(1, "", D1, D2, 1, 1))
        Assert.Equal(0D, afericao.TotalQtdData(1, "GC", D3, D3, 1, 9))
        Assert.Equal(216.65D, afericao.TotalCustoData(1, "GC", D1, D1, 1, 9))   ' 86.66 + 129.99
        Assert.Equal(299.95D, afericao.TotalVendaData(1, "GC", D1, D1, 1, 9))   ' 119.98 + 179.97
        ' An unused fuel over the whole range returns 0 rather than failing.
        Assert.Equal(0D, afericao.TotalVendaData(1, "AL", D1, D3, 1, 9))
        ' The cash entries alone: credit 1305 and debit 2404, carried into the running balances
        ' (359.94 from the three calibrations above, plus 50).
        afericao = New cMovimentoAfericao With {.NomeTabela = "Movimento_Afericao", .Empresa = 1, .Data = D3, .CodigoBomba = 4, .ValorTotal = 50D, .TipoCombustivel = "GC"}
        Assert.True(afericao.IncluiMovimentoCaixa())
        Assert.Equal(2, afericao.NumeroMovimentoCaixaDebito)
        Assert.Equal(409.94, Banco("SELECT Saldo FROM Saldo_Conta WHERE [Codigo da Conta] = '1305' AND Data = '2024-03-12 00:00:00'"))
        Assert.Equal(-409.94, Banco("SELECT Saldo FROM Saldo_Conta WHERE [Codigo da Conta] = '2404' AND Data = '2024-03-12 00:00:00'"))
        SemErros()
    End Sub

    <Fact>
    Public Sub MovimentoJustificativa_NumeracaoERegistroDeAbastecimento()
        ' Two justifications at the same date and hour; Incluir numbers them 1 and 2.
        For Each j As String() In {New String() {"Exclui Cupom", "cupom 5"}, New String() {"Cria Abastecimento", "bico 3"}}
            Assert.True(New cMovimentoJustificativa With {.Data = D1, .Hora = #2:15:00 PM#, .Operacao = j(0), .DadosInterno = j(1)}.Incluir())
        Next
        Dim just As New cMovimentoJustificativa()
        ' Row 2 is found by date, hour and its data. Row 1 has the same date and hour and "cupom
        ' 5" as its data, but its operation is "Exclui Cupom", and it is not found.
        Assert.True(just.LocalizarRegistroAbastecimento(D1, #2:15:00 PM#, "bico 3"))
        Assert.Equal(2, just.Numero)
        Assert.False(just.LocalizarRegistroAbastecimento(D1, #2:15:00 PM#, "cupom 5"))
        just.Justificativa = "revisto"
        Assert.True(just.Alterar(2))
        Assert.True(just.Excluir(1))
        Assert.False(just.LocalizarCodigo(1))
        Assert.True(just.LocalizarCodigo(2))
        Assert.Equal("revisto", just.Justificativa)
        ' Incluir on the loaded object takes number 3, one past the highest, not the freed 1. Rows
        ' 2 and 3 remain.
        Assert.True(just.Incluir())
        Assert.Equal(3, just.Numero)
        Assert.Equal(2, just.MontaDS("SELECT * FROM MovimentoJustificativa").Tables("MovimentoJustificativa").Rows.Count)
        ' Made at midnight: the hour 00:00:00 is stored as Null and read back as such.
        Assert.True(New cMovimentoJustificativa With {.Data = D1, .Hora = #12:00:00 AM#, .Operacao = "Exclui Item", .DadosInterno = "item 7"}.Incluir())
        ' Number 4 is next. The stored Null hour reads back as Date.MinValue, which is exactly
        ' what the literal #12:00:00 AM# is, so the check holds.
        Assert.True(just.LocalizarCodigo(4))
        Assert.Equal("Exclui Item", just.Operacao)
        Assert.Equal(#12:00:00 AM#, just.Hora)
        SemErros()
    End Sub

    <Fact>
    Public Sub SolicitacaoFuncaoAutomacao_CicloDaSolicitacao()
        Dim sol As New cSolicitacaoFuncaoAutomacao()
        ' With an empty table the next number is 1, and nothing waits for analysis.
        Assert.Equal(1, sol.ProximoRegistro())
        Assert.False(sol.LocalizarAnalise())
        For controle As Integer = 1 To 2
            ' Requests are made at 9:01 and 9:02. Incluir assigns the NSU, which here equals the
            ' control number.
            sol = New cSolicitacaoFuncaoAutomacao With {.NumeroControleSolicitacao = controle, .DataSolicitacao = D1, .HoraSolicitacao = New Date(1, 1, 1, 9, controle, 0), .TipoOperacao = "VENDA", .Texto = "abc"}
            Assert.True(sol.Incluir())
            Assert.Equal(controle, sol.NSU)
        Next
        ' Two requests exist, so the next number is 3.
        Assert.Equal(3, sol.ProximoRegistro())
        Assert.True(sol.DefineMensagem(1, "Aguarde"))
        Assert.Equal("Aguarde", sol.BuscaMensagem(1))
        Assert.Equal("", sol.BuscaMensagem(99))
        Assert.False(sol.VerificaSeEstaEmAnalise(1))
        ' The analysis hour can be set only once. The second call on request 1 returns False and
        ' is logged, which the log check below relies on.
        Assert.True(sol.DefineHoraAnalise(1, #10:01:00 AM#, "2.0"))
        Assert.False(sol.DefineHoraAnalise(1, #10:02:00 AM#, "2.0"))
        Assert.True(sol.VerificaSeEstaEmAnalise(1))
        Assert.True(sol.DefineHoraAprovacao(1, #10:03:00 AM#, "2.0"))
        Assert.True(sol.VerificaSeEstaAprovado(1))
        Assert.False(sol.VerificaSeEstaAprovado(2))
        Assert.True(sol.DefineHoraConfirmacaoAC(1, #10:04:00 AM#))
        ' Request 1 is analysed, approved and confirmed. Request 2 has none of these, so it still
        ' counts as waiting.
        Assert.True(sol.LocalizarAnalise())                 ' request 2 is still waiting
        Assert.True(sol.LocalizarAnaliseEOuAprovacao())
        ' Once the host cancels request 2, no request is waiting.
        Assert.True(sol.DefineHoraCancelamentoHost(2, #10:05:00 AM#, "2.0"))
        Assert.True(sol.VerificaSeEstaCanceladoHost(2))
        Assert.False(sol.LocalizarAnalise())
        Assert.False(sol.LocalizarAnaliseEOuAprovacao())
        Assert.True(sol.DefineHoraCancelamentoAC(2, #10:06:00 AM#))
        Assert.True(sol.LocalizarNSU(1))
        ' Request 1 keeps its analysis and confirmation minutes. Its AC cancellation hour was
        ' never set, so its minute reads 0.
        Assert.Equal(1, sol.HoraAnalise.Minute)
        Assert.Equal(4, sol.HoraConfirmacaoAC.Minute)
        Assert.Equal(0, sol.HoraCancelamentoAC.Minute)
        Assert.Equal("2.0", sol.VersaoHost)
        sol.Texto = "def"
        Assert.True(sol.Alterar(1))
        Assert.True(sol.Excluir(2))
        Assert.False(sol.LocalizarNSU(2))
        ' Request 2 is deleted, so row 0 is request 1 with the new text.
        Assert.Equal("def", sol.MontaDS("SELECT * FROM SolicitacaoFuncaoAutomacao").Tables("SolicitacaoFuncaoAutomacao").Rows(0)("Texto"))
        Assert.Contains("DefineHoraAnalise", LogRN())      ' the second analysis hour was refused and logged
        ' A request saved with no date and at midnight stores both as NULL; they read back empty.
        sol = New cSolicitacaoFuncaoAutomacao With {.NumeroControleSolicitacao = 3, .HoraSolicitacao = #12:00:00 AM#, .TipoOperacao = "VENDA", .Texto = "ghi"}
        Assert.True(sol.Incluir())
        Dim lida As New cSolicitacaoFuncaoAutomacao()
        ' The fresh object finds the row by the NSU that Incluir set on sol. Both empty values
        ' read back as Date.MinValue, the same as the midnight literal.
        Assert.True(lida.LocalizarNSU(sol.NSU))
        Assert.Equal(Date.MinValue, lida.DataSolicitacao)
        Assert.Equal(Date.MinValue, lida.HoraSolicitacao)
        Assert.Equal("ghi", lida.Texto)
    End Sub

End Class
