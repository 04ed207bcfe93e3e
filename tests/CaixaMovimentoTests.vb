' Cash desk movements: cMovimentoCaixa (and its account balances), cMovimentoCaixaPista,
' cMovimentoComposicaoCaixa and cMovimentoDespesaCaixa.
Public Class CaixaMovimentoTests
    Inherits BaseCaixa

    ''' <summary>
    ''' A movement for company 1 is inserted with history 4 and type 2, and the document number is
    ''' "D" followed by the value. The tests below use the Integer returned by Incluir as the number
    ''' given to the movement.
    ''' </summary>
    Private Shared Function NovoMovimento(ByVal pData As Date, ByVal pValor As Decimal, ByVal pDebito As String, ByVal pCredito As String) As Integer
        Dim movimento As New cMovimentoCaixa With {.Empresa = 1, .Data = pData, .Valor = pValor, .NumeroDocumento = "D" & pValor, .CodigoHistorico = 4,
                                                   .Complemento = "Venda", .NumeroContaDebito = pDebito, .NumeroContaCredito = pCredito, .TipoMovimento = 2, .FluxoCaixa = True}
        Return movimento.Incluir()
    End Function

    ''' <summary>
    ''' pData is expected as yyyy-MM-dd, and " 00:00:00" is appended to match the stored date text;
    ''' the single balance value is converted with CDec.
    ''' </summary>
    Private Function Saldo(ByVal pConta As String, ByVal pData As String) As Decimal
        Return CDec(Sql("SELECT Saldo FROM Saldo_Conta WHERE Empresa = 1 AND [Codigo da Conta] = '" & pConta & "' AND Data = '" & pData & " 00:00:00'"))
    End Function

    ''' <summary>
    ''' Numbers restart each day: the two movements on Dia get 1 and 2, and the one on 1/12 gets 1.
    ''' </summary>
    <Fact>
    Public Sub MovimentoCaixa_CadastroENumeracaoPorDia()
        Assert.Equal(1, NovoMovimento(Dia, 100D, "1101", "1109"))
        Assert.Equal(1, NovoMovimento(#1/12/2024#, 30D, "1101", ""))
        Assert.Equal(2, NovoMovimento(Dia, 20D, "", "1101"))
        Dim movimento As New cMovimentoCaixa With {.Data = Dia}
        ' ProximoRegistro is per company, so company 1 on Dia gives 3 after two movements, while
        ' company 2, with none, gives 1.
        Assert.Equal(3, movimento.ProximoRegistro(1))
        Assert.Equal(1, movimento.ProximoRegistro(2))
        ' The browse orders by date and then by number: Dia 1, Dia 2, then the 1/12 movement, with
        ' nothing before Dia 1.
        Assert.True(movimento.LocalizarPrimeiro(1))
        Assert.Equal(100D, movimento.Valor)
        Assert.True(movimento.FluxoCaixa)
        Assert.False(movimento.LocalizarAnterior())
        Assert.True(movimento.LocalizarProximo())
        Assert.Equal(2, movimento.NumeroMovimento)
        Assert.True(movimento.LocalizarProximo())
        Assert.Equal(#1/12/2024#, movimento.Data)
        Assert.False(movimento.LocalizarProximo())
        Assert.True(movimento.LocalizarAnterior())
        Assert.Equal(20D, movimento.Valor)
        ' The last row is the 1/12 movement, debit 1101. LocalizarRegistro then finds Dia number 2
        ' (credit 1101), and number 9 does not exist.
        Assert.True(movimento.LocalizarUltimo(1))
        Assert.Equal("1101", movimento.NumeroContaDebito)
        Assert.True(movimento.LocalizarRegistro(1, Dia, 2))
        Assert.Equal("1101", movimento.NumeroContaCredito)
        Assert.False(movimento.LocalizarRegistro(1, Dia, 9))
        Assert.Equal(3, movimento.MontaDS("SELECT * FROM Movimento_Caixa").Tables("Movimento_Caixa").Rows.Count)
        ' More than 99 movements on one day: the browse still finds the neighbours past the 99th row.
        For i As Integer = 3 To 101
            ' The loop adds numbers 3 to 101 on Dia, 99 rows in all, and a 1/9 movement is then
            ' placed before them. From 101 the next row must be the 1/12 one, and from 1 the
            ' previous row must be the 1/9 one.
            NovoMovimento(Dia, 1D, "1101", "")
        Next
        NovoMovimento(#1/9/2024#, 5D, "1101", "")
        Assert.True(movimento.LocalizarRegistro(1, Dia, 101))
        Assert.True(movimento.LocalizarProximo())
        Assert.Equal(#1/12/2024#, movimento.Data)
        Assert.True(movimento.LocalizarRegistro(1, Dia, 1))
        Assert.True(movimento.LocalizarAnterior())
        Assert.Equal(#1/9/2024#, movimento.Data)
        Assert.Empty(Mensagens)
    End Sub

    ''' <summary>
    ''' Balances carry forward from a movement's day onward. A debit subtracts and a credit adds:
    ''' for 1101 on 1/10, -100 + 20 = -80, and on 1/12 the 30 debit gives -110; 1109 gets +100.
    ''' </summary>
    <Fact>
    Public Sub MovimentoCaixa_SaldosDasContasDoDiaEmDiante()
        NovoMovimento(Dia, 100D, "1101", "1109")
        NovoMovimento(#1/12/2024#, 30D, "1101", "")
        NovoMovimento(Dia, 20D, "", "1101")
        Assert.Equal(-80D, Saldo("1101", "2024-01-10"))
        Assert.Equal(-110D, Saldo("1101", "2024-01-12"))
        Assert.Equal(100D, Saldo("1109", "2024-01-10"))
        Dim movimento As New cMovimentoCaixa()
        ' Deleting Dia number 1 (100, debit 1101, credit 1109) reverses it on its day and on every
        ' later day: 1101 goes from -80 to 20 and from -110 to -10, and 1109 returns to 0.
        Assert.True(movimento.Excluir(1, Dia, 1))
        Assert.Equal(20D, Saldo("1101", "2024-01-10"))
        Assert.Equal(-10D, Saldo("1101", "2024-01-12"))
        Assert.Equal(0D, Saldo("1109", "2024-01-10"))
        Assert.True(movimento.LocalizarRegistro(1, #1/12/2024#, 1))
        ' Raising the 1/12 movement from 30 to 50 changes only balances from 1/12 on: 20 - 50 =
        ' -30, while 1/10 stays at 20.
        movimento.Valor = 50D
        Assert.True(movimento.Alterar(1, #1/12/2024#, 1))
        Assert.Equal(-30D, Saldo("1101", "2024-01-12"))
        Assert.Equal(20D, Saldo("1101", "2024-01-10"))
        ' The row is already deleted, so this Excluir returns False and two movements remain.
        Assert.False(movimento.Excluir(1, Dia, 1))
        Assert.Equal(2L, Sql("SELECT COUNT(*) FROM Movimento_Caixa"))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub MovimentoCaixa_AlteracaoRecusadaMantemSaldos()
        NovoMovimento(Dia, 100D, "1101", "")
        NovoMovimento(Dia, 20D, "1101", "")
        Dim movimento As New cMovimentoCaixa()
        Assert.True(movimento.LocalizarRegistro(1, Dia, 2))
        movimento.NumeroMovimento = 1 : movimento.Valor = 50D   ' number 1 is taken, so the UPDATE fails
        ' The refused change must leave both the row (value 20) and the balance (-100 - 20 = -120)
        ' as they were.
        Assert.False(movimento.Alterar(1, Dia, 2))
        Assert.Equal(20D, CDec(Sql("SELECT Valor FROM Movimento_Caixa WHERE [Numero do Movimento] = 2")))
        Assert.Equal(-120D, Saldo("1101", "2024-01-10"))
    End Sub

    ''' <summary>
    ''' Every lane movement is placed on Dia and island 1 with type 1 and complement "Dinheiro", and
    ''' is typed on Dia at 8:00.
    ''' </summary>
    Private Shared Sub NovoPista(ByVal pPeriodo As Short, ByVal pValor As Decimal, ByVal pDocumento As String, ByVal pDebito As String, ByVal pCredito As String, ByVal pLancamento As Short)
        Dim pista As New cMovimentoCaixaPista With {.Empresa = 1, .Data = Dia, .Periodo = pPeriodo, .NumeroIlha = 1, .Valor = pValor, .NumeroDocumento = pDocumento,
                                                    .Complemento = "Dinheiro", .NumeroContaDebito = pDebito, .NumeroContaCredito = pCredito, .TipoMovimento = 1,
                                                    .DadosInterno = "", .CodigoLancamentoPadrao = pLancamento, .DataDigitacao = Dia, .HoraDigitacao = #8:00:00 AM#}
        Assert.True(pista.Incluir())
    End Sub

    <Fact>
    Public Sub Pista_CadastroBuscasEspeciaisTotalEExclusaoPorLancamento()
        NovoPista(1, 10D, "A1", "1101", "", 5)
        NovoPista(1, 15D, "A2", "", "1109", 6)
        NovoPista(2, 7D, "A3", "1101", "", 5)
        Dim pista As New cMovimentoCaixaPista()
        ' Numbers are per company and day across periods, so three movements in periods 1 and 2
        ' give 4; 1/11 has none and gives 1.
        Assert.Equal(4, pista.ProximoRegistro(1, Dia))
        Assert.Equal(1, pista.ProximoRegistro(1, #1/11/2024#))
        ' A2 has credit 1109 and no debit account, so ("1109", "C", "A2") matches it while
        ' ("1101", "D", "A2") matches nothing, since A1, the 1101 debit, has a different document.
        Assert.True(pista.LocalizarRegistroEspecial(1, Dia, 1, 1, "Dinheiro", "1109", "C", "A2"))
        Assert.Equal(CShort(2), pista.NumeroMovimento)
        Assert.False(pista.LocalizarRegistroEspecial(1, Dia, 1, 1, "Dinheiro", "1101", "D", "A2"))
        ' Without a document number, period 2 with debit 1101 finds A3 (value 7). Standard entry
        ' code 6 is found only in period 1, on A2.
        Assert.True(pista.LocalizarRegistroEspecial2(1, Dia, 2, 1, "Dinheiro", "1101", "D"))
        Assert.Equal(7D, pista.Valor)
        Assert.True(pista.LocalizarRegistroEspecial3(1, Dia, 1, 1, "Dinheiro", 6))
        Assert.Equal("A2", pista.NumeroDocumento)
        Assert.False(pista.LocalizarRegistroEspecial3(1, Dia, 2, 1, "Dinheiro", 6))
        ' The last two arguments bound the standard entry codes: 5 to 6 sums A1 and A2 (10 + 15 =
        ' 25), and 5 to 5 takes A1 only. A3 lies in period 2 and is left out, and period 3 has
        ' nothing.
        Assert.Equal(25D, pista.TotalLancamentoPadrao(1, Dia, 1, 1, 1, 5, 6))
        Assert.Equal(10D, pista.TotalLancamentoPadrao(1, Dia, 1, 1, 1, 5, 5))
        Assert.Equal(0D, pista.TotalLancamentoPadrao(1, Dia, 3, 1, 1, 5, 6))
        Assert.True(pista.LocalizarPrimeiro(1, Dia))
        ' Only the time of day is compared for the typing hour. DataAlteracao was never set and
        ' reads back as CDate("00:00:00"), which equals Date.MinValue.
        Assert.Equal(#8:00:00 AM#.TimeOfDay, pista.HoraDigitacao.TimeOfDay)
        Assert.Equal(CDate("00:00:00"), pista.DataAlteracao)
        Assert.False(pista.LocalizarAnterior())
        Assert.True(pista.LocalizarProximo())
        Assert.Equal(CShort(2), pista.NumeroMovimento)
        Assert.False(pista.LocalizarProximo())
        Assert.True(pista.LocalizarAnterior())
        Assert.Equal(CShort(1), pista.NumeroMovimento)
        Assert.True(pista.LocalizarUltimo(1, Dia))
        pista.Valor = 8D
        pista.DataAlteracao = #1/11/2024#
        Assert.True(pista.Alterar(1, Dia, 3))
        Assert.True(pista.LocalizarCodigo(1, Dia, 3))
        Assert.Equal(8D, pista.Valor)
        Assert.Equal(#1/11/2024#, pista.DataAlteracao)
        ' ExcluirRegistros deletes the period-1 rows with entry code 5 and returns how many went:
        ' A1, then 0. Excluir then removes A3, leaving A2.
        Assert.Equal(CShort(1), pista.ExcluirRegistros(1, Dia, 1, 1, 1, 5))
        Assert.Equal(CShort(0), pista.ExcluirRegistros(1, Dia, 1, 1, 1, 5))
        Assert.True(pista.Excluir(1, Dia, 3))
        Assert.False(pista.LocalizarCodigo(1, Dia, 3))
        Assert.Equal(1, pista.MontaDS("SELECT * FROM MovimentoCaixaPista").Tables("MovimentoCaixaPista").Rows.Count)
        ' A movement saved with no typing date and hour (both stored as Null) reads back with them empty.
        Assert.True(New cMovimentoCaixaPista With {.Empresa = 1, .Data = #1/11/2024#, .Valor = 5D, .Complemento = "Sem digitacao"}.Incluir())
        ' This 1/11 movement was saved without typing or change dates, so all three dates come
        ' back as CDate("00:00:00").
        Assert.True(pista.LocalizarPrimeiro(1, #1/11/2024#))
        Assert.Equal("Sem digitacao", pista.Complemento)
        Assert.Equal(CDate("00:00:00"), pista.DataDigitacao)
        Assert.Equal(CDate("00:00:00"), pista.HoraDigitacao)
        Assert.Equal(CDate("00:00:00"), pista.DataAlteracao)
    End Sub

    ''' <summary>
    ''' Every row uses Dia, island 1, type 1, employee 7 and cash movement 3; only the period and
    ''' the composition code vary.
    ''' </summary>
    Private Shared Sub NovaComposicao(ByVal pPeriodo As Short, ByVal pComposicao As Short, ByVal pValor As Decimal)
        Dim composicao As New cMovimentoComposicaoCaixa With {.Empresa = 1, .Data = Dia, .Periodo = pPeriodo, .NumeroIlha = 1, .TipoMovimento = 1,
                                                              .CodigoFuncionario = 7, .CodigoComposicao = pComposicao, .Valor = pValor, .NumeroMovimentoCaixa = 3}
        Assert.True(composicao.Incluir())
    End Sub

    <Fact>
    Public Sub ComposicaoDoDia_CadastroExisteEExcluiOGrupo()
        NovaComposicao(1, 1, 100D)
        NovaComposicao(1, 2, 50D)
        NovaComposicao(2, 1, 30D)
        Dim composicao As New cMovimentoComposicaoCaixa With {.Empresa = 1}
        ' The browse steps between periods. From (period 1, code 1) the next row is (2,1), value
        ' 30, and stepping back from there lands on period 1's code 2, before which nothing is
        ' found.
        Assert.True(composicao.LocalizarPrimeiro())
        Assert.Equal(100D, composicao.Valor)
        Assert.True(composicao.LocalizarProximo())
        Assert.Equal(30D, composicao.Valor)
        Assert.False(composicao.LocalizarProximo())
        Assert.True(composicao.LocalizarAnterior())
        Assert.Equal(CShort(2), composicao.CodigoComposicao)
        Assert.False(composicao.LocalizarAnterior())
        Assert.True(composicao.LocalizarUltimo(1))
        Assert.Equal(CShort(2), composicao.Periodo)
        ' The change writes 120 to (1,1). It is checked with raw SQL because the cursor has
        ' meanwhile moved to (1,2), value 50.
        Assert.True(composicao.LocalizarCodigo(1, Dia, 1, 1, 1, 1))
        composicao.Valor = 120D
        Assert.True(composicao.Alterar(1, Dia, 1, 1, 1, 1))
        Assert.True(composicao.LocalizarCodigo(1, Dia, 1, 1, 1, 2))
        Assert.Equal(50D, composicao.Valor)
        Assert.Equal(120D, CDec(Sql("SELECT Valor FROM Movimento_Composicao_Caixa WHERE Periodo = 1 AND [Codigo da Composicao] = 1")))
        ' ExisteRegistroData tells whether a period (fourth argument) has rows: period 2 does and
        ' period 3 does not. ExcluirRegistros removes both period-1 compositions at once, so a
        ' second call returns False.
        Assert.True(composicao.ExisteRegistroData(1, Dia, 1, 2, 1))
        Assert.False(composicao.ExisteRegistroData(1, Dia, 1, 3, 1))
        Assert.True(composicao.ExcluirRegistros(1, Dia, 1, 1, 1))
        Assert.False(composicao.ExcluirRegistros(1, Dia, 1, 1, 1))
        Assert.False(composicao.ExisteRegistroData(1, Dia, 1, 1, 1))
        ' Only (2,1) is left, and deleting it empties the table.
        Assert.True(composicao.Excluir(1, Dia, 1, 2, 1, 1))
        Assert.Equal(0, composicao.MontaDS("SELECT * FROM Movimento_Composicao_Caixa").Tables(0).Rows.Count)
        ' A period with 56 compositions: the periods before and after it lie past the first 55 rows.
        NovaComposicao(1, 1, 10D)
        For codigo As Short = 1 To 56
            NovaComposicao(2, codigo, 1D)
        Next
        NovaComposicao(3, 1, 30D)
        ' From period 2's composition 1 the step forward must reach period 3 (30), and the step
        ' back must reach period 1 (10).
        Assert.True(composicao.LocalizarCodigo(1, Dia, 1, 2, 1, 1))
        Assert.True(composicao.LocalizarProximo())
        Assert.Equal(30D, composicao.Valor)
        Assert.True(composicao.LocalizarCodigo(1, Dia, 1, 2, 1, 1))
        Assert.True(composicao.LocalizarAnterior())
        Assert.Equal(10D, composicao.Valor)
        Assert.Empty(Mensagens)
    End Sub

    ''' <summary>
    ''' Each expense has both dates on Dia and account 3, and its complement contains a single quote
    ''' that must read back intact.
    ''' </summary>
    Private Shared Sub NovaDespesa(ByVal pRegistro As Integer, ByVal pPeriodo As Short, ByVal pFornecedor As Short, ByVal pValor As Decimal)
        Dim despesa As New cMovimentoDespesaCaixa With {.Empresa = 1, .Registro = pRegistro, .DataDigitacao = Dia, .DataMovimento = Dia,
                                                        .Periodo = pPeriodo, .NumeroIlha = 1, .TipoMovimento = 1, .CodigoFornecedor = pFornecedor, .Valor = pValor,
                                                        .NumeroDocumento = "NF" & pRegistro, .CodigoConta = 3, .Complemento = "Gelo D'Agua"}
        Assert.True(despesa.Incluir())
    End Sub

    <Fact>
    Public Sub Despesa_CadastroTotalEProximoRegistroEntreAsTabelas()
        Dim despesa As New cMovimentoDespesaCaixa With {.Empresa = 1}
        ' The test expects the next register for a company to be one above the highest register in
        ' Movimento_Despesa_Caixa, Contas_Pagar and Baixa_Pagar together: 43, then 58, then 61.
        ' Company 2's 90 is ignored.
        Assert.Equal(1, despesa.ProximoRegistro(1))
        NovaDespesa(40, 1, 3, 10D)
        NovaDespesa(41, 1, 3, 5.5D)
        NovaDespesa(42, 2, 4, 2D)
        Assert.Equal(43, despesa.ProximoRegistro(1))
        Sql("INSERT INTO Contas_Pagar (Empresa, Registro) VALUES (1, 57), (2, 90)")
        Assert.Equal(58, despesa.ProximoRegistro(1))
        Sql("INSERT INTO Baixa_Pagar (Empresa, Registro) VALUES (1, 60)")
        Assert.Equal(61, despesa.ProximoRegistro(1))
        ' Period 1 holds registers 40 and 41, so its total is 10 + 5.5 = 15.5; register 42 belongs
        ' to period 2, and period 3 has nothing.
        Assert.Equal(15.5D, despesa.TotalPeriodo(1, Dia, 1, 1))
        Assert.Equal(0D, despesa.TotalPeriodo(1, Dia, 3, 1))
        ' Supplier 3 owns registers 40 and 41, so its last expense is 41.
        Assert.True(despesa.LocalizarUltimoFornecedor(1, 3))
        Assert.Equal(41, despesa.Registro)
        Assert.Equal("Gelo D'Agua", despesa.Complemento)
        Assert.False(despesa.LocalizarUltimoFornecedor(1, 9))
        Assert.True(despesa.LocalizarPrimeiro())
        Assert.Equal(40, despesa.Registro)
        Assert.False(despesa.LocalizarAnterior())
        Assert.True(despesa.LocalizarProximo())
        Assert.Equal("NF41", despesa.NumeroDocumento)
        ' The last register is 42, and the step back reaches 41, which is changed to 6 and then
        ' deleted, leaving 40 and 42.
        Assert.True(despesa.LocalizarUltimo(1))
        Assert.False(despesa.LocalizarProximo())
        Assert.True(despesa.LocalizarAnterior())
        despesa.Valor = 6D
        Assert.True(despesa.Alterar(1, 41))
        Assert.True(despesa.LocalizarCodigo(1, 41))
        Assert.Equal(6D, despesa.Valor)
        Assert.True(despesa.Excluir(1, 41))
        Assert.False(despesa.LocalizarCodigo(1, 41))
        Assert.Equal(2, despesa.MontaDS("SELECT * FROM Movimento_Despesa_Caixa").Tables(0).Rows.Count)
        ' Empty dates are stored as NULL and read back as empty dates.
        Assert.True(New cMovimentoDespesaCaixa With {.Empresa = 1, .Registro = 50, .Periodo = 1, .Valor = 3D, .Complemento = "Sem data"}.Incluir())
        Assert.True(despesa.LocalizarCodigo(1, 50))
        Assert.Equal(Date.MinValue, despesa.DataDigitacao)
        Assert.Equal(Date.MinValue, despesa.DataMovimento)
        Assert.Equal("Sem data", despesa.Complemento)
        Assert.Empty(Mensagens)
    End Sub

End Class
