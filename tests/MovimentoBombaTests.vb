' cMovimentoBomba: pump readings by sheet (date, period, island, sub-till), by fuel and by nozzle,
' the totals, the merge of a day's periods and the sub-till numbers.
Public Class MovimentoBombaTests
    Inherits CombustivelBase

    ''' <summary>
    ''' Inserts one reading on island 1 for company 1. The closing reading is the opening plus the
    ''' quantity, so an opening of 1000 with 100 litres closes at 1100. The tank number copies the
    ''' nozzle number, and the insert must return True or the test stops.
    ''' </summary>
    Private Shared Sub NovaLeitura(ByVal pData As Date, ByVal pPeriodo As Short, ByVal pSubCaixa As Short, ByVal pBomba As Short, ByVal pTipo As String,
                                   ByVal pAbertura As Decimal, ByVal pQtd As Decimal, ByVal pCusto As Decimal, ByVal pVenda As Decimal)
        Assert.True(New cMovimentoBomba With {.NomeTabela = "Movimento_Bomba", .Empresa = 1, .Data = pData, .Periodo = pPeriodo, .SubCaixa = pSubCaixa, .NumeroIlha = 1,
                                              .CodigoBomba = pBomba, .TipoCombustivel = pTipo, .Abertura = pAbertura, .Encerrante = pAbertura + pQtd,
                                              .QuantidadeSaida = pQtd, .PrecoCusto = pCusto, .PrecoVenda = pVenda, .NumeroTanque = pBomba}.Incluir())
    End Sub

    ' Day 1 in two periods, day 2 in one; nozzle 1 sells GC, nozzle 2 DS.
    Private Shared Function Movimento() As cMovimentoBomba
        ' The five rows go in against key order, day 2 first and day 1 period 1 nozzle 1 last, so
        ' each browse below shows the class sorts by key rather than by insertion. Nozzle 1 chains
        ' 1000, 1100, 1150, 1200 across the three sheets and nozzle 2 chains 500, 550, 560.
        NovaLeitura(D2, 1, 1, 1, "GC", 1150D, 50D, 5.3D, 6.3D)
        NovaLeitura(D1, 2, 1, 2, "DS", 550D, 10D, 4.2D, 5.2D)
        NovaLeitura(D1, 2, 1, 1, "GC", 1100D, 50D, 5.3D, 6.3D)
        NovaLeitura(D1, 1, 1, 2, "DS", 500D, 50D, 4D, 5D)
        NovaLeitura(D1, 1, 1, 1, "GC", 1000D, 100D, 5D, 6D)
        ' The returned object is not positioned on any row; it carries only the table and company
        ' the finders need.
        Return New cMovimentoBomba With {.NomeTabela = "Movimento_Bomba", .Empresa = 1}
    End Function

    <Fact>
    Public Sub Cadastro_NavegaPorFolha()
        Dim mov As cMovimentoBomba = Movimento()
        Assert.True(mov.LocalizarPrimeiro(1))
        Assert.Equal(CShort(1), mov.CodigoBomba)
        Assert.False(mov.LocalizarAnterior())
        ' The sheet browse moves one sheet at a time. From day 1 period 1 it lands on period 2 at
        ' nozzle 1, not on nozzle 2 of the same sheet.
        Assert.True(mov.LocalizarProximo())
        Assert.Equal(CShort(2), mov.Periodo)
        Assert.Equal(CShort(1), mov.CodigoBomba)
        Assert.True(mov.LocalizarProximo())
        Assert.Equal(D2, mov.Data)
        Assert.False(mov.LocalizarProximo())
        Assert.True(mov.LocalizarUltimo(1))
        Assert.True(mov.LocalizarAnterior())
        Assert.Equal(D1, mov.Data)
        Assert.Equal(CShort(2), mov.Periodo)
        ' The last key is the sub-till and the one before it the island. Nozzle 1 in period 1
        ' closes at 1000 + 100 = 1100, and island 2 has no rows, so the next lookup fails.
        Assert.True(mov.LocalizarData(1, D1, 1, 1, 1))
        Assert.Equal(1100D, mov.Encerrante)
        Assert.False(mov.LocalizarData(1, D1, 1, 2, 1))
        Assert.True(mov.LocalizarDataPeriodo(1, D1, 2, 1))
        Assert.Equal(D1, mov.LocalizarPDPM1())
        Assert.True(mov.LocalizarCodigo(1, D1, 2, 1, 1, 2))
        ' The quantity of 12 is saved through Alterar and read back after an unrelated delete,
        ' which shows the update reached only nozzle 2 of period 2.
        mov.QuantidadeSaida = 12D
        Assert.True(mov.Alterar(1, D1, 2, 1, 2))
        ' Deleting the day 2 row succeeds once. The repeat returns False because nothing matches,
        ' and four of the five rows remain.
        Assert.True(mov.Excluir(1, D2, 1, 1, 1))
        Assert.False(mov.Excluir(1, D2, 1, 1, 1))
        Assert.False(mov.LocalizarCodigo(1, D2, 1, 1, 1, 1))
        Assert.True(mov.LocalizarCodigo(1, D1, 2, 1, 1, 2))
        Assert.Equal(12D, mov.QuantidadeSaida)
        Assert.Equal(4, mov.MontaDS("SELECT * FROM Movimento_Bomba").Tables("Movimento_Bomba").Rows.Count)
        SemErros()
    End Sub

    <Fact>
    Public Sub NavegacaoPorCombustivel()
        Dim mov As cMovimentoBomba = Movimento()
        ' Fuel browses look only at rows of the given fuel. DS exists only on nozzle 2 of day 1,
        ' in periods 1 and 2, so the third step fails.
        Assert.True(mov.LocalizarPrimeiroCombustivel(1, "DS"))
        Assert.Equal(CShort(2), mov.CodigoBomba)
        Assert.True(mov.LocalizarProximoCombustivel("DS"))
        Assert.Equal(CShort(2), mov.Periodo)
        Assert.False(mov.LocalizarProximoCombustivel("DS"))
        ' Backwards over GC the browse goes day 2, then day 1 period 2, then day 1 period 1, then
        ' returns False at the start.
        Assert.True(mov.LocalizarUltimoCombustivel(1, "GC"))
        Assert.Equal(D2, mov.Data)
        Assert.True(mov.LocalizarAnteriorCombustivel("GC"))
        Assert.Equal(D1, mov.Data)
        Assert.Equal(CShort(2), mov.Periodo)
        Assert.True(mov.LocalizarAnteriorCombustivel("GC"))
        Assert.Equal(CShort(1), mov.Periodo)
        Assert.False(mov.LocalizarAnteriorCombustivel("GC"))
        ' DS on day 1 period 1 opened at 500. Day 2 has no DS, so the same lookup there fails.
        Assert.True(mov.LocalizarDataCombustivel(1, D1, 1, 1, 1, "DS"))
        Assert.Equal(500D, mov.Abertura)
        Assert.False(mov.LocalizarDataCombustivel(1, D2, 1, 1, 1, "DS"))
        ' An empty fuel code matches every fuel here, so the last row overall, on day 2, is found.
        ' An unused code finds nothing.
        Assert.True(mov.LocalizarUltimoCombustivel(1, ""))
        Assert.Equal(D2, mov.Data)
        Assert.False(mov.LocalizarPrimeiroCombustivel(1, "AL"))
        SemErros()
    End Sub

    <Fact>
    Public Sub NavegacaoPorBico()
        Dim mov As cMovimentoBomba = Movimento()
        ' Starting from nozzle 1's first period on day 1, the forward browse reaches nozzle 1's
        ' later readings, period 2 and then day 2, without stopping on nozzle 2. It fails after
        ' the last one.
        Assert.True(mov.LocalizarPrimeiroPeriodoBico(1, D1, 1))
        Assert.Equal(CShort(1), mov.Periodo)
        Assert.True(mov.LocalizarMovimentoProximo())
        Assert.Equal(CShort(2), mov.Periodo)
        Assert.Equal(CShort(1), mov.CodigoBomba)
        Assert.True(mov.LocalizarMovimentoProximo())
        Assert.Equal(D2, mov.Data)
        Assert.False(mov.LocalizarMovimentoProximo())
        ' Backwards from day 2 the browse lands on nozzle 2 of day 1 period 2.
        Assert.True(mov.LocalizarMovimentoAnterior())
        Assert.Equal(CShort(2), mov.Periodo)
        Assert.Equal(CShort(2), mov.CodigoBomba)
        ' On day 1 the nozzle's last period is period 2. A day with no rows gives False.
        Assert.True(mov.LocalizarUltimoPeriodoBico(1, D1, 1))
        Assert.Equal(CShort(2), mov.Periodo)
        Assert.False(mov.LocalizarUltimoPeriodoBico(1, D3, 1))
        ' Nozzle 2's latest reading closes at 550 + 10 = 560. An unknown nozzle gives False.
        Assert.True(mov.LocalizarUltimoMovimentoBico(1, 2))
        Assert.Equal(560D, mov.Encerrante)
        Assert.False(mov.LocalizarUltimoMovimentoBico(1, 9))
        SemErros()
    End Sub

    <Fact>
    Public Sub Navegacao_MuitasFolhasNoMesmoDia()
        ' 40 sub-tills of 3 nozzles on one day (120 rows, 40 sheets): the browses still find the
        ' current sheet or row past the first 30 sheets or 100 rows.
        For vSubCaixa As Short = 1 To 40
            For vBomba As Short = 1 To 3
                NovaLeitura(D1, 1, vSubCaixa, vBomba, "GC", 1000D, 10D, 5D, 6D)
            Next
        Next
        NovaLeitura(D2, 1, 1, 1, "GC", 1000D, 10D, 5D, 6D)
        Dim mov As New cMovimentoBomba With {.NomeTabela = "Movimento_Bomba", .Empresa = 1}
        ' Sub-till 35 lies past the first 30 sheets of the day. The sheet browse must still reach
        ' sub-till 36 and the fuel browse sub-till 37.
        Assert.True(mov.LocalizarData(1, D1, 1, 1, 35))
        Assert.True(mov.LocalizarProximo())
        Assert.Equal(CShort(36), mov.SubCaixa)
        Assert.True(mov.LocalizarProximoCombustivel("GC"))
        Assert.Equal(CShort(37), mov.SubCaixa)
        ' Near the start of the day each backward browse steps back one sheet: from sub-till 5 to
        ' 4, then from 4 to 3.
        Assert.True(mov.LocalizarData(1, D1, 1, 1, 5))
        Assert.True(mov.LocalizarAnterior())
        Assert.Equal(CShort(4), mov.SubCaixa)
        Assert.True(mov.LocalizarAnteriorCombustivel("GC"))
        Assert.Equal(CShort(3), mov.SubCaixa)
        ' From nozzle 1 of the last sub-till the forward browse jumps to day 2. Backwards from
        ' nozzle 1 of sub-till 5 it lands on the last nozzle, 3, of sub-till 4.
        Assert.True(mov.LocalizarCodigo(1, D1, 1, 1, 40, 1))
        Assert.True(mov.LocalizarMovimentoProximo())
        Assert.Equal(D2, mov.Data)
        Assert.True(mov.LocalizarCodigo(1, D1, 1, 1, 5, 1))
        Assert.True(mov.LocalizarMovimentoAnterior())
        Assert.Equal(CShort(4), mov.SubCaixa)
        Assert.Equal(CShort(3), mov.CodigoBomba)
        SemErros()
    End Sub

    <Fact>
    Public Sub EncerranteAnterior_SegueDataPeriodoESubCaixa()
        Dim mov As cMovimentoBomba = Movimento()
        ' Before period 1, sub-till 2 of day 1 comes period 1, sub-till 1, not period 2.
        Assert.Equal(1100D, mov.LocalizarMovimentoBicoAntesDe(1, D1, 1, 1, 2, 1))
        ' Both finders are asked for the reading before the same positions and must agree. 1100 is
        ' nozzle 1's period 1 close (1000 + 100), and 1150 is its period 2 close, which comes just
        ' before day 2.
        Assert.Equal(1100D, mov.EncerranteBicoAnatesDataPeriodo(1, D1, 1, 1, 2))
        Assert.Equal(1100D, mov.LocalizarMovimentoBicoAntesDe(1, D1, 2, 1, 1, 1))
        Assert.Equal(1100D, mov.EncerranteBicoAnatesDataPeriodo(1, D1, 1, 2, 1))
        Assert.Equal(1150D, mov.LocalizarMovimentoBicoAntesDe(1, D2, 1, 1, 1, 1))
        Assert.Equal(1150D, mov.EncerranteBicoAnatesDataPeriodo(1, D2, 1, 1, 1))
        ' When the nozzle has no earlier reading, both methods return zero rather than failing.
        Assert.Equal(0D, mov.LocalizarMovimentoBicoAntesDe(1, D1, 1, 1, 1, 1))
        Assert.Equal(0D, mov.EncerranteBicoAnatesDataPeriodo(1, D1, 1, 1, 1))
        SemErros()
    End Sub

    <Fact>
    Public Sub Totais()
        Dim mov As cMovimentoBomba = Movimento()
        ' The last two arguments bound the nozzle range. GC over both days sums 100 + 50 + 50 =
        ' 200, and an empty fuel code adds DS's 50 + 10 for 260. Nozzles 2 to 2 alone give 60.
        Assert.Equal(200D, mov.TotalQtdVendaPeriodo(1, D1, D2, "GC", 1, 9))
        Assert.Equal(260D, mov.TotalQtdVendaPeriodo(1, D1, D2, "", 1, 9))
        Assert.Equal(60D, mov.TotalQtdVendaPeriodo(1, D1, D2, "", 2, 2))
        Assert.Equal(0D, mov.TotalQtdVendaPeriodo(1, D3, D3, "", 1, 9))
        ' Value totals are each row's quantity times its sale price, and cost totals use the cost
        ' price. A date range with no rows gives zero, not an error.
        Assert.Equal(1230D, mov.TotalValorVendaPeriodo(1, D1, D2, "GC", 1, 9))   ' 600 + 315 + 315
        Assert.Equal(302D, mov.TotalValorVendaPeriodo(1, D1, D1, "DS", 1, 9))    ' 250 + 52
        Assert.Equal(1030D, mov.TotalCustoVendaPeriodo(1, D1, D2, "GC", 1, 9))   ' 500 + 265 + 265
        Assert.Equal(0D, mov.TotalCustoVendaPeriodo(1, D3, D3, "GC", 1, 9))
        ' Here the fourth argument acts as the period and the last two as the nozzle range. Period
        ' 1 with nozzle 1 gives 100 on day 1 plus 50 on day 2 = 150. Period 2 with nozzles 1 to 2
        ' on day 1 gives 50 + 10 = 60.
        Assert.Equal(150D, mov.TotalLitrosBicoPeriodo(1, D1, D2, 1, 1, 1))
        Assert.Equal(60D, mov.TotalLitrosBicoPeriodo(1, D1, D1, 2, 1, 2))
        Assert.Equal(0D, mov.TotalLitrosBicoPeriodo(1, D1, D2, 9, 1, 9))
        ' Date-only totals ignore period and nozzle, so GC on day 1 is 100 + 50 = 150.
        Assert.Equal(150D, mov.TotalQuantidadeVendaData(1, "GC", D1, D1))
        Assert.Equal(260D, mov.TotalQuantidadeVendaData(1, "", D1, D2))
        Assert.Equal(0D, mov.TotalQuantidadeVendaData(1, "GC", D3, D3))
        SemErros()
    End Sub

    <Fact>
    Public Sub AgrupaPeriodoData_JuntaPeriodosComPrecoMedioPonderado()
        Dim mov As cMovimentoBomba = Movimento()
        ' Merging day 1 folds period 2 into period 1. One row per nozzle is left, and no row
        ' anywhere keeps another period.
        Assert.True(mov.AgrupaPeriodoData(1, D1))
        Assert.Equal(2L, Banco("SELECT COUNT(*) FROM Movimento_Bomba WHERE Data = '2024-03-10 00:00:00' AND Periodo = 1"))
        Assert.Equal(0L, Banco("SELECT COUNT(*) FROM Movimento_Bomba WHERE Periodo <> 1"))
        Assert.True(mov.LocalizarCodigo(1, D1, 1, 1, 1, 1))
        ' The merged row keeps the first period's opening and the last period's closing, and the
        ' two quantities add up to 150.
        Assert.Equal(1000D, mov.Abertura)
        Assert.Equal(1150D, mov.Encerrante)
        Assert.Equal(150D, mov.QuantidadeSaida)
        Assert.Equal(5.1D, mov.PrecoCusto)                 ' (100 * 5.00 + 50 * 5.30) / 150
        ' The sale price is weighted the same way: (100 × 6 + 50 × 6.3) / 150 = 915 / 150 = 6.1.
        Assert.Equal(6.1D, mov.PrecoVenda)
        Assert.True(mov.LocalizarCodigo(1, D1, 1, 1, 1, 2))
        Assert.Equal(4.0333D, mov.PrecoCusto)              ' (50 * 4.00 + 10 * 4.20) / 60, four decimals
        ' A day with one period, or with nothing, is left as it is.
        Assert.True(mov.AgrupaPeriodoData(1, D2))
        ' Both calls still return True. The row count stays at day 1's two merged rows plus day
        ' 2's single row.
        Assert.True(mov.AgrupaPeriodoData(1, D3))
        Assert.Equal(3L, Banco("SELECT COUNT(*) FROM Movimento_Bomba"))
        ' A nozzle numbered past 20 is merged as well.
        NovaLeitura(D3, 1, 1, 24, "GC", 200D, 10D, 5D, 6D)
        ' Period 1 runs from 200 to 210 and period 2 from 210 to 240. The merge keeps the closing
        ' of 240 and adds 10 + 30 = 40 litres.
        NovaLeitura(D3, 2, 1, 24, "GC", 210D, 30D, 5D, 6D)
        Assert.True(mov.AgrupaPeriodoData(1, D3))
        Assert.True(mov.LocalizarCodigo(1, D3, 1, 1, 1, 24))
        Assert.Equal(240D, mov.Encerrante)
        Assert.Equal(40D, mov.QuantidadeSaida)
        SemErros()
    End Sub

    <Fact>
    Public Sub AlteraPrecoCusto_DoCombustivelNoDia()
        Dim mov As cMovimentoBomba = Movimento()
        ' Only the two GC rows of day 1 change. Day 2's GC row keeps 5.3 and the DS row keeps 4.2,
        ' and a day without that fuel returns False.
        Assert.True(mov.AlteraPrecoCusto(1, D1, "GC", 5.55D))
        Assert.Equal(2L, Banco("SELECT COUNT(*) FROM Movimento_Bomba WHERE [Preco de Custo] = 5.55"))
        Assert.Equal(5.3, Banco("SELECT [Preco de Custo] FROM Movimento_Bomba WHERE Data = '2024-03-11 00:00:00'"))
        Assert.Equal(4.2, Banco("SELECT [Preco de Custo] FROM Movimento_Bomba WHERE [Codigo da Bomba] = 2 AND Periodo = 2"))
        Assert.False(mov.AlteraPrecoCusto(1, D3, "GC", 1D))
        SemErros()
    End Sub

    <Fact>
    Public Sub ExistenciaEExclusaoDaFolha()
        Dim mov As cMovimentoBomba = Movimento()
        ' The fourth key is the island here too, and island 2 has no sheet.
        Assert.True(mov.ExisteMovimento(1, D1, 2, 1, 1))
        Assert.False(mov.ExisteMovimento(1, D1, 2, 2, 1))
        Assert.True(mov.ExisteMovimentoCombustivel(1, D1, 2, 1, 1, "DS"))
        Assert.False(mov.ExisteMovimentoCombustivel(1, D2, 1, 1, 1, "DS"))
        ' Removing a sheet's DS rows leaves its GC row, so the sheet still exists. Removing the
        ' sheet takes the rest, and a repeat returns False; five rows minus the DS row and the GC
        ' row leave three.
        Assert.True(mov.ExcluirMovimentoCombustivel(1, D1, 2, 1, 1, "DS"))
        Assert.False(mov.ExisteMovimentoCombustivel(1, D1, 2, 1, 1, "DS"))
        Assert.True(mov.ExisteMovimento(1, D1, 2, 1, 1))
        Assert.True(mov.ExcluirMovimento(1, D1, 2, 1, 1))
        Assert.False(mov.ExisteMovimento(1, D1, 2, 1, 1))
        Assert.False(mov.ExcluirMovimento(1, D1, 2, 1, 1))
        Assert.Equal(3L, Banco("SELECT COUNT(*) FROM Movimento_Bomba"))
        SemErros()
    End Sub

    <Fact>
    Public Sub SubCaixa_ProximoNumeroEAberturaDoPrimeiro()
        Dim mov As cMovimentoBomba = Movimento()
        ' Two zero-litre readings go on sub-tills 3 and 999 of period 1. The next number is 3 + 1
        ' = 4, so sub-till 999 is not counted. Period 2 holds only sub-till 1 and gets 2, and an
        ' empty day starts at 1.
        NovaLeitura(D1, 1, 3, 1, "GC", 1100D, 0D, 5D, 6D)
        NovaLeitura(D1, 1, 999, 1, "GC", 1100D, 0D, 5D, 6D)
        Assert.Equal(CShort(4), mov.ProximoSubCaixa(1, D1, 1))
        Assert.Equal(CShort(2), mov.ProximoSubCaixa(1, D1, 2))
        Assert.Equal(CShort(1), mov.ProximoSubCaixa(1, D3, 1))
        ' Openings come from sub-till 1: 1000 for nozzle 1 and 500 for nozzle 2. Setting the
        ' fourth key to 2 matches no row and gives zero.
        Assert.Equal(1000D, mov.AberturaPrimeiroSubCaixa(1, D1, 1, 1, 1))
        Assert.Equal(500D, mov.AberturaPrimeiroSubCaixa(1, D1, 1, 1, 2))
        Assert.Equal(0D, mov.AberturaPrimeiroSubCaixa(1, D1, 1, 2, 1))
        SemErros()
    End Sub

End Class
