' Finance movements and their running balances: cMovimentoFinanceiro with cSaldoFinanceiro,
' cMovimentoBancario with Saldo_Conta.
Public Class FinanceiroMovimentoTests
    Inherits BaseDeTeste

    Private Function Banco() As String
        ' The database file that the direct queries below open, bypassing the classes under test.
        Return PastaDados & "sgp_data.mdb"
    End Function

    Private Shared Function NovoFinanceiro(ByVal pData As Date, ByVal pValor As Decimal, ByVal pDebito As String, ByVal pCredito As String, ByVal pDados As String, Optional ByVal pPortador As Short = 1) As cMovimentoFinanceiro
        ' Every movement is for company 1, with document D1, history 3 and complement "Compl". The
        ' typing date equals the movement date, so only date, value, accounts, internal data and
        ' portador vary.
        Dim mov As New cMovimentoFinanceiro With {.Empresa = 1, .Data = pData, .Valor = pValor, .NumeroDocumento = "D1", .CodigoHistorico = 3, .Complemento = "Compl",
                                                  .NumeroContaDebito = pDebito, .NumeroContaCredito = pCredito, .CodigoPortador = pPortador, .CodigoUsuario = 1, .Periodo = 1,
                                                  .DadosInterno = pDados, .CodigoLancamentoFinanceiro = 2, .DataDigitacao = pData, .HoraDigitacao = CDate("10:30:00")}
        Assert.True(mov.Incluir())
        Return mov
    End Function

    Private Function SaldoFin(ByVal pConta As String, ByVal pData As String) As Double
        ' Balances are matched by account and by the day written as text with a midnight time, for
        ' example '2024-03-10 00:00:00'.
        Return Consulta(Banco(), "SELECT Saldo FROM SaldoFinanceiro WHERE [Codigo da Conta] = '" & pConta & "' AND Data = '" & pData & " 00:00:00'")
    End Function

    <Fact>
    Public Sub MovimentoFinanceiro_IncluirNumeraEMoveSaldos()
        Dim mov As New cMovimentoFinanceiro()
        ' Movement numbers are counted per company and day, so an empty day starts at 1.
        Assert.Equal(1, mov.ProximoRegistro(1, #3/10/2024#))
        NovoFinanceiro(#3/10/2024#, 100D, "1110001", "2110001", "CX|1")
        Dim segundo = NovoFinanceiro(#3/10/2024#, 40D, "1110001", "2110001", "CX|2")
        ' The second movement of 3/10 gets number 2. The next free number that day is 3, while
        ' 3/11 still starts at 1.
        Assert.Equal(CShort(2), segundo.NumeroMovimento)
        Assert.Equal(3, mov.ProximoRegistro(1, #3/10/2024#))
        Assert.Equal(1, mov.ProximoRegistro(1, #3/11/2024#))
        ' The debit account gains each value and the credit account loses it: 100 + 40 = 140 and
        ' -(100 + 40) = -140.
        Assert.Equal(140.0, SaldoFin("1110001", "2024-03-10"))
        Assert.Equal(-140.0, SaldoFin("2110001", "2024-03-10"))
        Dim saldo As New cSaldoFinanceiro()
        ' The starting balance of a day is the balance at the end of earlier days. For 3/11 that
        ' is 140 from 3/10, and 3/10 has nothing before it, so the result is 0.
        Assert.Equal(140D, saldo.LocalizarSaldoInicial(1, "1110001", 1, #3/11/2024#))
        Assert.Equal(0D, saldo.LocalizarSaldoInicial(1, "1110001", 1, #3/10/2024#))
        Assert.True(mov.LocalizarCodigo(1, #3/10/2024#, 1))
        Assert.Equal(100D, mov.Valor)
        Assert.Equal("CX|1", mov.DadosInterno)
        ' The delete reverses the movement's effect on both accounts: 140 - 100 = 40 and -140 +
        ' 100 = -40.
        Assert.True(mov.Excluir(1, #3/10/2024#, 1))
        Assert.False(mov.LocalizarCodigo(1, #3/10/2024#, 1))
        Assert.Equal(40.0, SaldoFin("1110001", "2024-03-10"))
        Assert.Equal(-40.0, SaldoFin("2110001", "2024-03-10"))
        ' A movement between two accounts outside the cash group is undone by its delete.
        Dim semCaixa = NovoFinanceiro(#3/15/2024#, 25D, "3110001", "2110001", "CX|3")
        ' The 3/15 movement is the first of its day, so its number is 1.
        Assert.True(semCaixa.Excluir(1, #3/15/2024#, 1))
        Assert.Equal(0.0, SaldoFin("3110001", "2024-03-15"))
        ' The 3/15 row keeps the running total carried from 3/10: -40 - 25 + 25 = -40.
        Assert.Equal(-40.0, SaldoFin("2110001", "2024-03-15"))
    End Sub

    <Fact>
    Public Sub MovimentoFinanceiro_AlterarAcertaSaldo()
        NovoFinanceiro(#3/10/2024#, 100D, "1110001", "2110001", "CX|1")
        NovoFinanceiro(#3/12/2024#, 10D, "1110001", "2110001", "CX|2")
        Dim mov As New cMovimentoFinanceiro()
        Assert.True(mov.LocalizarCodigo(1, #3/10/2024#, 1))
        ' Raising the value from 100 to 150 moves 3/10 to 150 and carries the difference of 50
        ' into the later day: 150 + 10 = 160 on 3/12.
        mov.Valor = 150D
        ' The change date and time are set before Alterar so they are stored with the new value.
        mov.DataAlteracao = #3/13/2024#
        mov.HoraAlteracao = CDate("11:00:00")
        Assert.True(mov.Alterar(1, #3/10/2024#, 1))
        Assert.True(mov.LocalizarCodigo(1, #3/10/2024#, 1))
        Assert.Equal(150D, mov.Valor)
        Assert.Equal(150.0, SaldoFin("1110001", "2024-03-10"))
        Assert.Equal(160.0, SaldoFin("1110001", "2024-03-12"))
        Assert.Equal(-160.0, SaldoFin("2110001", "2024-03-12"))
        ' Saved without a typing date or time: both are stored as NULL and read back empty.
        Assert.True(New cMovimentoFinanceiro With {.Empresa = 1, .Data = #3/14/2024#, .Valor = 5D, .NumeroDocumento = "D2", .CodigoHistorico = 3, .Complemento = "Compl",
                                                   .NumeroContaDebito = "1110001", .NumeroContaCredito = "2110001", .CodigoPortador = 1, .CodigoUsuario = 1, .Periodo = 1,
                                                   .DadosInterno = "CX|9", .CodigoLancamentoFinanceiro = 2}.Incluir())
        ' This record is the first of 3/14, so its number is 1.
        Assert.True(mov.LocalizarCodigo(1, #3/14/2024#, 1))
        ' A NULL date column comes back as Date.MinValue, not as an error.
        Assert.Equal(Date.MinValue, mov.DataDigitacao)
        Assert.Equal(Date.MinValue, mov.HoraDigitacao)
        Assert.Equal(Date.MinValue, mov.DataAlteracao)
    End Sub

    <Fact>
    Public Sub MovimentoFinanceiro_RecalculaSaldo()
        NovoFinanceiro(#3/10/2024#, 100D, "1110001", "2110001", "CX|1")
        NovoFinanceiro(#3/12/2024#, 10D, "1110001", "2110001", "CX|2")
        ' The third movement uses portador 2, so its balance lands in a separate series with
        ' movement type 2.
        NovoFinanceiro(#3/12/2024#, 7D, "1110001", "2110001", "CX|3", 2)
        ' Every stored balance is set to 999, so only a real recalculation can restore the
        ' expected values.
        Consulta(Banco(), "UPDATE SaldoFinanceiro SET Saldo = 999")
        Dim mov As New cMovimentoFinanceiro()
        ' Rebuilding series 1 for company 1 gives 100 on 3/10 and 100 + 10 = 110 on 3/12. The 7
        ' from portador 2 is left out.
        Assert.True(mov.RecalculaSaldo(1, 1))
        Assert.Equal(100.0, SaldoFin("1110001", "2024-03-10"))
        Assert.Equal(110.0, CDbl(Consulta(Banco(), "SELECT Saldo FROM SaldoFinanceiro WHERE [Codigo da Conta] = '1110001' AND [Codigo do Tipo de Movimento] = 1 AND Data = '2024-03-12 00:00:00'")))
        ' The type 2 row was not part of the recalculation, so it keeps 999.
        Assert.Equal(999.0, CDbl(Consulta(Banco(), "SELECT Saldo FROM SaldoFinanceiro WHERE [Codigo do Tipo de Movimento] = 2 AND [Codigo da Conta] = '1110001'")))
        ' No movement uses type 9, so RecalculaSaldo returns False.
        Assert.False(mov.RecalculaSaldo(1, 9))
    End Sub

    <Fact>
    Public Sub MovimentoFinanceiro_NavegacaoEspecial()
        NovoFinanceiro(#3/10/2024#, 1D, "1110001", "2110001", "CX|A")
        ' The internal data "OUTRO" does not start with "CX|", so the special navigation must skip
        ' this value of 2.
        NovoFinanceiro(#3/10/2024#, 2D, "1110001", "2110001", "OUTRO")
        NovoFinanceiro(#3/10/2024#, 3D, "1110001", "2110001", "CX|B")
        NovoFinanceiro(#3/11/2024#, 4D, "1110001", "2110001", "CX|C")
        Dim mov As New cMovimentoFinanceiro With {.Empresa = 1}
        Assert.True(mov.LocalizarPrimeiroEspecial("CX|"))
        Assert.Equal(1D, mov.Valor)
        Assert.False(mov.LocalizarAnteriorEspecial("CX|"))
        ' The next movement with the prefix skips the "OUTRO" one and lands on value 3.
        Assert.True(mov.LocalizarProximoEspecial("CX|"))
        Assert.Equal(3D, mov.Valor)
        Assert.True(mov.LocalizarProximoEspecial("CX|"))
        Assert.Equal(4D, mov.Valor)
        ' The prefixed movements continue past the day boundary to 3/11 (value 4), and only after
        ' that does the search return False.
        Assert.False(mov.LocalizarProximoEspecial("CX|"))
        Assert.True(mov.LocalizarAnteriorEspecial("CX|"))
        Assert.Equal(3D, mov.Valor)
        Assert.True(mov.LocalizarUltimoEspecial(1, "CX|"))
        Assert.Equal(#3/11/2024#, mov.Data)
        ' No movement starts with "NADA", so the last-record search returns False.
        Assert.False(mov.LocalizarUltimoEspecial(1, "NADA"))
        ' The movement is found through its credit account "C" 2110001 and document D1. The first
        ' match on 3/10 is number 1.
        Assert.True(mov.LocalizarRegistroEspecial(1, #3/10/2024#, 1, "Compl", "2110001", "C", "D1"))
        Assert.Equal(CShort(1), mov.NumeroMovimento)
        ' The same search with debit side "D" and account 1110001 finds the 3/11 movement of value
        ' 4.
        Assert.True(mov.LocalizarRegistroEspecial(1, #3/11/2024#, 1, "Compl", "1110001", "D", "D1"))
        Assert.Equal(4D, mov.Valor)
        Assert.False(mov.LocalizarRegistroEspecial(1, #3/10/2024#, 1, "Compl", "9999", "D", "D1"))
        ' Plain navigation works within one day and includes the "OUTRO" movement that the special
        ' search skips.
        Assert.True(mov.LocalizarPrimeiro(1, #3/10/2024#))
        Assert.True(mov.LocalizarProximo())
        Assert.Equal("OUTRO", mov.DadosInterno)
        Assert.True(mov.LocalizarUltimo(1, #3/10/2024#))
        ' LocalizarProximo returns False after the last movement of 3/10, even though a 3/11
        ' movement exists, so plain navigation does not cross days.
        Assert.False(mov.LocalizarProximo())
        Assert.True(mov.LocalizarAnterior())
        Assert.Equal(2D, mov.Valor)
        Assert.Equal(4, mov.MontaDS("SELECT * FROM MovimentoFinanceiro").Tables("MovimentoFinanceiro").Rows.Count)
        ' 56 movements on one day: the neighbours of its first and last lie past the first 55 rows.
        For i As Integer = 1 To 56
            NovoFinanceiro(#3/12/2024#, 5D, "1110001", "2110001", "CX|D")
        Next
        NovoFinanceiro(#3/13/2024#, 6D, "1110001", "2110001", "CX|E")
        ' From movement 56 of 3/12, the next prefixed one is on 3/13 with value 6. From movement
        ' 1, the previous one is on 3/11 with value 4. Both searches must cross the day boundary.
        Assert.True(mov.LocalizarCodigo(1, #3/12/2024#, 56))
        Assert.True(mov.LocalizarProximoEspecial("CX|"))
        Assert.Equal(6D, mov.Valor)
        Assert.True(mov.LocalizarCodigo(1, #3/12/2024#, 1))
        Assert.True(mov.LocalizarAnteriorEspecial("CX|"))
        Assert.Equal(4D, mov.Valor)
    End Sub

    <Fact>
    Public Sub SaldoFinanceiro_AlterarSaldoLevaDiasSeguintes()
        Dim saldo As New cSaldoFinanceiro()
        Assert.True(saldo.AlterarSaldo(1, "1110001", 1, #3/1/2024#, 100D, True))
        Assert.True(saldo.AlterarSaldo(1, "1110001", 1, #3/5/2024#, 50D, True))
        ' False subtracts, and the change carries into later days: 3/3 = 100 - 20 = 80 and 3/5 =
        ' 100 + 50 - 20 = 130.
        Assert.True(saldo.AlterarSaldo(1, "1110001", 1, #3/3/2024#, 20D, False))
        Assert.True(saldo.LocalizarCodigo(1, "1110001", 1, #3/3/2024#))
        Assert.Equal(80D, saldo.Saldo)
        Assert.True(saldo.LocalizarCodigo(1, "1110001", 1, #3/5/2024#))
        Assert.Equal(130D, saldo.Saldo)
        ' The result is the last balance before the day: 80 from 3/3 for 3/5, and 130 for 3/6.
        ' Series 2 has no rows, and nothing precedes 3/1, so both give 0.
        Assert.Equal(80D, saldo.LocalizarSaldoInicial(1, "1110001", 1, #3/5/2024#))
        Assert.Equal(130D, saldo.LocalizarSaldoInicial(1, "1110001", 1, #3/6/2024#))
        Assert.Equal(0D, saldo.LocalizarSaldoInicial(1, "1110001", 2, #3/6/2024#))
        Assert.Equal(0D, saldo.LocalizarSaldoInicial(1, "1110001", 1, #3/1/2024#))
        saldo.Saldo = 5D
        ' Alterar writes the Saldo property straight into the row, with no running arithmetic.
        Assert.True(saldo.Alterar(1, "1110001", 1, #3/5/2024#))
        Assert.True(saldo.LocalizarCodigo(1, "1110001", 1, #3/5/2024#))
        Assert.Equal(5D, saldo.Saldo)
        Assert.True(saldo.Excluir(1, "1110001", 1, #3/5/2024#))
        Assert.False(saldo.LocalizarCodigo(1, "1110001", 1, #3/5/2024#))
        ' The rows for 3/1 and 3/3 remain.
        Assert.Equal(2, saldo.MontaDS("SELECT * FROM SaldoFinanceiro").Tables("SaldoFinanceiro").Rows.Count)
    End Sub

    Private Function SaldoConta(ByVal pConta As String, ByVal pData As String) As Double
        ' Saldo_Conta rows are keyed by the portador code as text, for example "5", with the day
        ' at midnight.
        Return Consulta(Banco(), "SELECT Saldo FROM Saldo_Conta WHERE [Codigo da Conta] = '" & pConta & "' AND Data = '" & pData & " 00:00:00'")
    End Function

    ''' <summary>
    ''' The caller's object is reused and filled here, so after Incluir it carries the number
    ''' assigned to the movement. Portador 5 is used unless another is passed.
    ''' </summary>
    Private Shared Sub NovoBancario(ByVal pMov As cMovimentoBancario, ByVal pData As Date, ByVal pValor As Decimal, ByVal pDC As String, Optional ByVal pPortador As Short = 5)
        pMov.Empresa = 1 : pMov.CodigoPortador = pPortador : pMov.Data = pData : pMov.Valor = pValor : pMov.DebitoouCredito = pDC
        pMov.NumeroDocumento = "DOC" : pMov.CodigoHistorico = 1 : pMov.Complemento = "c" : pMov.CodigoPortadorOrigem = 0 : pMov.NumeroMovimentoFinanceiro = 0
        Assert.True(pMov.Incluir())
    End Sub

    <Fact>
    Public Sub MovimentoBancario_IncluirExcluirMovemSaldoConta()
        Dim mov As New cMovimentoBancario()
        NovoBancario(mov, #3/10/2024#, 100D, "C")
        NovoBancario(mov, #3/10/2024#, 30D, "D")
        ' Two movements on 3/10 give the second one number 2.
        Assert.Equal(2, mov.NumeroMovimento)
        NovoBancario(mov, #3/12/2024#, 50D, "C")
        ' 3/12 is saved before 3/11, so the 3/12 balance must be raised by this later insert on an
        ' earlier day: 120 + 5 = 125.
        NovoBancario(mov, #3/11/2024#, 5D, "C")
        ' Portador 6 keeps its own balance series and does not touch portador 5's totals.
        NovoBancario(mov, #3/11/2024#, 1000D, "C", 6)
        Assert.Equal(70.0, SaldoConta("5", "2024-03-10"))
        Assert.Equal(75.0, SaldoConta("5", "2024-03-11"))
        Assert.Equal(125.0, SaldoConta("5", "2024-03-12"))
        ' The result is the last balance strictly before the date: 75 from 3/11 for 3/12, and 125
        ' for 3/20. 3/10 has no earlier balance, so it gives 0.
        Assert.Equal(75D, mov.BuscaSaldoAnterior(1, 5, #3/12/2024#))
        Assert.Equal(125D, mov.BuscaSaldoAnterior(1, 5, #3/20/2024#))
        Assert.Equal(0D, mov.BuscaSaldoAnterior(1, 5, #3/10/2024#))
        ' Removing the debit of 30 raises 3/10 to 70 + 30 = 100 and carries the same 30 to 3/12:
        ' 125 + 30 = 155.
        Assert.True(mov.Excluir(1, 5, #3/10/2024#, 2))
        Assert.False(mov.LocalizarRegistro(1, 5, #3/10/2024#, 2))
        Assert.Equal(100.0, SaldoConta("5", "2024-03-10"))
        Assert.Equal(155.0, SaldoConta("5", "2024-03-12"))
        Assert.Equal(1000.0, SaldoConta("6", "2024-03-11"))
        ' A movement that is not there changes nothing and the delete is refused.
        Assert.False(mov.Excluir(1, 5, #3/10/2024#, 9))
        Assert.Equal(155.0, SaldoConta("5", "2024-03-12"))
    End Sub

    <Fact>
    Public Sub MovimentoBancario_AlterarTrocaValorDoSaldo()
        Dim mov As New cMovimentoBancario()
        NovoBancario(mov, #3/10/2024#, 100D, "C")
        NovoBancario(mov, #3/12/2024#, 50D, "C")
        Assert.True(mov.LocalizarRegistro(1, 5, #3/10/2024#, 1))
        ' The old credit of 100 has to be taken out of the balances before Alterar. Alterar then
        ' applies only the new debit of 20: -20 on 3/10 and 50 - 20 = 30 on 3/12.
        Assert.True(mov.ExcluiSaldo(1, 5, #3/10/2024#, 1))
        mov.Valor = 20D
        mov.DebitoouCredito = "D"
        Assert.True(mov.Alterar(1, 5, #3/10/2024#, 1))
        Assert.True(mov.LocalizarRegistro(1, 5, #3/10/2024#, 1))
        Assert.Equal(20D, mov.Valor)
        Assert.Equal(-20.0, SaldoConta("5", "2024-03-10"))
        Assert.Equal(30.0, SaldoConta("5", "2024-03-12"))
    End Sub

    <Fact>
    Public Sub MovimentoBancario_RecalculaSaldo()
        Dim mov As New cMovimentoBancario()
        NovoBancario(mov, #3/10/2024#, 100D, "C")
        NovoBancario(mov, #3/10/2024#, 30D, "D")
        NovoBancario(mov, #3/12/2024#, 50D, "C")
        NovoBancario(mov, #3/11/2024#, 8D, "C", 6)
        ' The 3/10 row is removed and every other row is set to 999, so the recalculation must
        ' both recreate missing rows and overwrite wrong ones.
        Consulta(Banco(), "DELETE FROM Saldo_Conta WHERE Data = '2024-03-10 00:00:00'")
        Consulta(Banco(), "UPDATE Saldo_Conta SET Saldo = 999")
        ' Portador 5 is rebuilt as 100 - 30 = 70 on 3/10 and 70 + 50 = 120 on 3/12. Portador 9 has
        ' no movements, so it returns False.
        Assert.True(mov.RecalculaSaldo(1, 5))
        Assert.False(mov.RecalculaSaldo(1, 9))
        Assert.Equal(70.0, SaldoConta("5", "2024-03-10"))
        Assert.Equal(120.0, SaldoConta("5", "2024-03-12"))
        ' Portador 6 was not recalculated, so its row keeps 999.
        Assert.Equal(999.0, SaldoConta("6", "2024-03-11"))
        ' Adds 5 to the existing 3/12 row: 120 + 5 = 125.
        Assert.True(mov.AlteraSaldoRecalcula(1, 5, #3/12/2024#, 5D))
        Assert.Equal(125.0, SaldoConta("5", "2024-03-12"))
        ' 3/15 has no row yet, so the new row starts from the previous balance: 125 - 25 = 100.
        Assert.True(mov.AlteraSaldoRecalcula(1, 5, #3/15/2024#, -25D))
        Assert.Equal(100.0, SaldoConta("5", "2024-03-15"))
    End Sub

    <Fact>
    Public Sub MovimentoBancario_Navegacao()
        Dim mov As New cMovimentoBancario()
        NovoBancario(mov, #3/10/2024#, 1D, "C")
        NovoBancario(mov, #3/10/2024#, 2D, "C")
        NovoBancario(mov, #3/11/2024#, 3D, "D")
        NovoBancario(mov, #3/9/2024#, 4D, "C", 6)
        ' The first movement of portador 5 is value 1. Portador 6's earlier 3/9 movement is not
        ' part of this sequence.
        Assert.True(mov.LocalizarPrimeiro(1, 5))
        Assert.Equal(1D, mov.Valor)
        Assert.False(mov.LocalizarAnterior())
        Assert.True(mov.LocalizarProximo())
        Assert.Equal(2D, mov.Valor)
        Assert.True(mov.LocalizarProximo())
        Assert.Equal(3D, mov.Valor)
        ' Navigation follows portador 5 across days (3/10, then 3/11) and stops after the 3/11
        ' debit.
        Assert.False(mov.LocalizarProximo())
        Assert.True(mov.LocalizarAnterior())
        Assert.Equal(2D, mov.Valor)
        Assert.True(mov.LocalizarUltimo(1, 5))
        Assert.Equal("D", mov.DebitoouCredito)
        Assert.True(mov.LocalizarRegistro(1, 5, #3/10/2024#, 2))
        Assert.Equal(2D, mov.Valor)
        ' 3/10 has only movements 1 and 2, so looking for 3 fails.
        Assert.False(mov.LocalizarRegistro(1, 5, #3/10/2024#, 3))
        ' Over all portadores of company 1, the last movement is portador 6's, although its date
        ' of 3/9 is the earliest.
        Assert.True(mov.LocalizarUltimoGeral(1))
        Assert.Equal(CShort(6), mov.CodigoPortador)
        ' Company 2 has no bank movements, so the search returns False.
        Assert.False(mov.LocalizarUltimoGeral(2))
        Assert.Equal(3, mov.MontaDS("SELECT * FROM MovimentoBancario WHERE [Codigo do Portador] = 5").Tables("MovimentoBancario").Rows.Count)
        For i As Integer = 1 To 101   ' more than 99 movements on one day
            NovoBancario(mov, #3/12/2024#, i, "C", 7)
        Next
        ' Moving from 100 to 101, and from 2 back to 1, shows that movement numbers are ordered as
        ' numbers past two digits.
        Assert.True(mov.LocalizarRegistro(1, 7, #3/12/2024#, 100))
        Assert.True(mov.LocalizarProximo())
        Assert.Equal(101, mov.NumeroMovimento)
        Assert.True(mov.LocalizarRegistro(1, 7, #3/12/2024#, 2))
        Assert.True(mov.LocalizarAnterior())
        Assert.Equal(1, mov.NumeroMovimento)
    End Sub

End Class
