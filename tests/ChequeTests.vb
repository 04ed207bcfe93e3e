' Cheques: received (with their cash movement), cash, returned, settled and settled returned.
Public Class ChequeTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' The issue date of most cheques below; default due dates are counted from it.
    ''' </summary>
    Private ReadOnly Dia As Date = #3/15/2024#
    ''' <summary>
    ''' The database file that Consulta reads directly, to check cash movements and balances the
    ''' cheque classes write.
    ''' </summary>
    Private ReadOnly Banco As String = PastaDados & "sgp_data.mdb"

    ''' <summary>
    ''' Adds a received cheque of company 1 with cheque number "1", period "1", type "P" and
    ''' CPF/CNPJ "111". The phone and emitter are built from the account, so they can be told apart
    ''' when read back.
    ''' </summary>
    Private Function NovoCheque(ByVal pConta As String, ByVal pValor As Decimal, ByVal pOrdem As Short, Optional ByVal pEmissao As Date = Nothing, Optional ByVal pVencimento As Date = Nothing) As cMovimentoCheque
        ' An omitted Date parameter equals Nothing, so a missing issue date becomes Dia and a
        ' missing due date becomes 30 days after Dia.
        If pEmissao = Nothing Then pEmissao = Dia
        Dim cheque As New cMovimentoCheque With {.Empresa = 1, .DataEmissao = pEmissao, .NumeroConta = pConta, .NumeroCheque = "1", .Periodo = "1",
            .TipoMovimento = "P", .Valor = pValor, .DataVencimento = If(pVencimento = Nothing, Dia.AddDays(30), pVencimento), .Emitente = "Emitente " & pConta,
            .OrdemDigitacao = pOrdem, .Telefone = "555-" & pConta, .CPFCNPJ = "111"}
        Assert.True(cheque.Incluir())
        Return cheque
    End Function

    <Fact>
    Public Sub Cheque_LocalizaETotaliza()
        ' Accounts 100 and 200 are issued on Dia, with 200 due in 2 days; account 300 is issued a
        ' day later.
        NovoCheque("100", 150D, 1)
        NovoCheque("200", 50.25D, 2, pVencimento:=Dia.AddDays(2))
        NovoCheque("300", 10D, 1, Dia.AddDays(1))
        Dim cheque As New cMovimentoCheque()
        Assert.True(cheque.LocalizarRegistro(1, Dia, "200", "1"))
        Assert.Equal(50.25D, cheque.Valor)
        Assert.Equal("555-200", cheque.Telefone)
        Assert.True(cheque.ExisteRegistro(1, Dia, "100", "1"))
        Assert.False(cheque.ExisteRegistro(1, Dia, "999", "1"))
        Assert.False(cheque.LocalizarRegistro(1, Dia, "999", "1"))
        ' LocalizarOrdemDigitacao gives the highest typing order of that day, period and type: 2
        ' here, and 0 for a period with no cheques.
        Assert.Equal(CShort(2), cheque.LocalizarOrdemDigitacao(1, Dia, "1", "P"))
        Assert.Equal(CShort(0), cheque.LocalizarOrdemDigitacao(1, Dia, "2", "P"))
        ' 150 + 50.25 come from the two cheques issued on Dia; the one issued a day later is
        ' outside.
        Assert.Equal(200.25D, cheque.TotalPeriodo(1, Dia, "1", "P"))
        Assert.Equal(0D, cheque.TotalPeriodo(1, Dia, "2", "P"))
        ' Only cheques due after the given date count. The 150 and 10 cheques are both due 30 days
        ' after Dia, while the 50.25 cheque due exactly on that date is left out, giving 160.
        Assert.Equal(160D, cheque.TotalAbertoCpf("111", Dia.AddDays(2)))
        Assert.Equal(0D, cheque.TotalAbertoCpf("999", Dia))
        ' The latest cheque for this CPF/CNPJ is account 300, the one issued a day later.
        Assert.True(cheque.LocalizarUltimoCpfCnpj(1, "111"))
        Assert.Equal("300", cheque.NumeroConta)
        Assert.False(cheque.LocalizarUltimoCpfCnpj(1, "999"))
        Assert.Equal(3, cheque.MontaDS("SELECT * FROM Movimento_Cheque").Tables("Movimento_Cheque").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Cheque_LancaNoCaixaEAjustaSaldo()
        ' A loose cheque with no account, posted to the cash desk through IncluiMovimentoCaixa
        ' instead of Incluir.
        Dim avulso As New cMovimentoCheque With {.Empresa = 1, .DataEmissao = Dia, .NumeroCheque = "77", .Valor = 40D, .DataVencimento = Dia, .Emitente = "Avulso"}
        Assert.True(avulso.IncluiMovimentoCaixa())
        Assert.Equal(1, avulso.NumeroMovimentoCaixa)
        ' Incluir also posts a cash movement, which takes number 2 after the loose one.
        Dim cheque As cMovimentoCheque = NovoCheque("100", 150D, 1)
        Assert.Equal(2, cheque.NumeroMovimentoCaixa)
        Assert.Equal("77", Consulta(Banco, "SELECT [Numero do Documento] FROM Movimento_Caixa WHERE [Numero do Movimento] = 1"))
        ' The cheque movement credits account 1109, whose balance holds both amounts: 40 + 150 =
        ' 190.
        Assert.Equal("1109", Consulta(Banco, "SELECT [Numero da Conta Credito] FROM Movimento_Caixa WHERE [Numero do Movimento] = 2"))
        Assert.Equal(190.0, CDbl(Consulta(Banco, "SELECT Saldo FROM Saldo_Conta WHERE [Codigo da Conta] = '1109'")))
        ' Lowering the value by 30 through Alterar lowers the balance by the same 30.
        cheque.Valor = 120D
        Assert.True(cheque.Alterar(1, Dia, "100", "1"))
        Assert.Equal(160.0, CDbl(Consulta(Banco, "SELECT Saldo FROM Saldo_Conta")))
        Dim outro As New cMovimentoCheque()
        ' A fresh object can delete by key. The delete also removes the cheque's cash movement and
        ' its 120 from the balance, leaving the loose cheque's 40.
        Assert.True(outro.Excluir(1, Dia, "100", "1"))
        Assert.Equal(40.0, CDbl(Consulta(Banco, "SELECT Saldo FROM Saldo_Conta")))
        Assert.Equal(1L, Consulta(Banco, "SELECT COUNT(*) FROM Movimento_Caixa"))
        ' The second delete finds nothing and returns False.
        Assert.False(outro.Excluir(1, Dia, "100", "1"))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Cheque_AlterarCustodiaGravaSoAData()
        NovoCheque("100", 150D, 1)
        ' The value 1 set here must not reach the database: AlterarCustodia writes only the
        ' custody date, so the stored 150 is read back.
        Dim cheque As New cMovimentoCheque With {.DataCustodia = #4/1/2024#, .Valor = 1D}
        Assert.True(cheque.AlterarCustodia(1, Dia, "100", "1"))
        ' No cheque of account 999 exists, so nothing is changed and False is returned.
        Assert.False(cheque.AlterarCustodia(1, Dia, "999", "1"))
        Assert.True(cheque.LocalizarRegistro(1, Dia, "100", "1"))
        Assert.Equal(#4/1/2024#, cheque.DataCustodia)
        Assert.Equal(150D, cheque.Valor)
        ' A cheque saved with no due date (stored as Null) is read back whole.
        Assert.True(New cMovimentoCheque With {.Empresa = 1, .DataEmissao = Dia, .NumeroConta = "400", .NumeroCheque = "1", .Valor = 5D, .Emitente = "Sem vencimento"}.Incluir())
        Assert.True(cheque.LocalizarRegistro(1, Dia, "400", "1"))
        ' The null due date comes back as Date.MinValue while the other fields load normally.
        Assert.Equal(Date.MinValue, cheque.DataVencimento)
        Assert.Equal("Sem vencimento", cheque.Emitente)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Cheque_LocalizarContaPrefereBaixaMaisRecente()
        Dim cheque As cMovimentoCheque = NovoCheque("100", 150D, 1)
        NovoCheque("200", 10D, 2)
        ' The answer joins emitter and phone with "|@|" and ends with one more separator; an
        ' unknown account gives an empty string.
        Assert.Equal("Emitente 100|@|555-100|@|", cheque.LocalizarConta("100"))
        Assert.Equal("", cheque.LocalizarConta("999"))
        ' A settled cheque of account 200, dated a day later, wins over the received one, and the
        ' answer is then its emitter alone, without separators.
        Assert.True(New cMovimentoBaixaCheque With {.Empresa = 1, .DataEmissao = Dia.AddDays(1), .NumeroConta = "200", .NumeroCheque = "2", .Emitente = "Novo"}.Incluir())
        Assert.Equal("Novo", cheque.LocalizarConta("200"))
    End Sub

    <Fact>
    Public Sub Cheque_NavegaPelasPontas()
        ' Two cheques on Dia, typed in order 2 and then 1, and one on the next day, to show the
        ' order within a day.
        NovoCheque("100", 1D, 2)
        NovoCheque("200", 2D, 1)
        NovoCheque("300", 3D, 1, Dia.AddDays(1))
        Dim cheque As New cMovimentoCheque()
        ' The first cheque is account 200, typing order 1, though it was added after account 100;
        ' the next day's cheque comes last.
        Assert.True(cheque.LocalizarPrimeiro(1))
        Assert.Equal("200", cheque.NumeroConta)
        Assert.False(cheque.LocalizarAnterior())
        Assert.True(cheque.LocalizarProximo())
        Assert.Equal("100", cheque.NumeroConta)
        Assert.True(cheque.LocalizarProximo())
        Assert.Equal("300", cheque.NumeroConta)
        Assert.False(cheque.LocalizarProximo())
        Assert.True(cheque.LocalizarUltimo(1))
        Assert.True(cheque.LocalizarAnterior())
        Assert.Equal("100", cheque.NumeroConta)
        ' Company 2 has no cheques.
        Assert.False(cheque.LocalizarPrimeiro(2))
    End Sub

    <Fact>
    Public Sub Avista_NumeraPorPeriodoETotaliza()
        ' The typing order 9 set here is replaced by Incluir with the next number, 1.
        Dim avista As New cMovimentoChequeAvista With {.Empresa = 1, .DataEmissao = Dia, .Periodo = "1", .TipoMovimento = "A", .Valor = 10D, .OrdemDigitacao = 9}
        Assert.Equal(1, avista.ProximoRegistro(1))
        Assert.True(avista.Incluir())
        Assert.Equal(CShort(1), avista.OrdemDigitacao)
        avista.Valor = 20.5D
        Assert.True(avista.Incluir())
        ' ProximoRegistro takes the date and period from the object itself, so it answers 3 for
        ' period "1" after two cheques and 1 once the period becomes "2".
        Assert.Equal(3, avista.ProximoRegistro(1))
        avista.Periodo = "2"
        Assert.Equal(1, avista.ProximoRegistro(1))
        ' 10 + 20.5 = 30.5 for period "1"; period "2" has nothing.
        Assert.Equal(30.5D, avista.TotalPeriodo(1, Dia, "1", "A"))
        Assert.Equal(0D, avista.TotalPeriodo(1, Dia, "2", "A"))
    End Sub

    ''' <summary>
    ''' Adds a returned cheque of company 1 with cheque number "9", returned on 20 March with reason
    ''' "11".
    ''' </summary>
    Private Function NovoDevolvido(ByVal pConta As String, ByVal pOrdem As Short, ByVal pValor As Decimal, ByVal pCpf As String) As cMovimentoChequeDevolvido
        Dim devolvido As New cMovimentoChequeDevolvido With {.Empresa = 1, .DataDigitacao = Dia, .DataEmissao = Dia, .CodigoBanco = 1, .NumeroConta = pConta,
            .NumeroCheque = "9", .Periodo = "1", .TipoMovimento = "D", .Valor = pValor, .DataVencimento = Dia, .Emitente = "E" & pConta, .OrdemDigitacao = pOrdem,
            .DataDevolucao = #3/20/2024#, .MotivoDevolucao = "11", .CnpjCpf = pCpf}
        Assert.True(devolvido.Incluir())
        Return devolvido
    End Function

    <Fact>
    Public Sub Devolvido_LocalizaAlteraETotaliza()
        NovoDevolvido("100", 1, 10D, "222")
        Dim devolvido As cMovimentoChequeDevolvido = NovoDevolvido("200", 2, 15D, "222")
        NovoDevolvido("300", 3, 5D, "333")
        ' The situation and return date are changed on the account 200 cheque and then read back
        ' through another object.
        devolvido.Situacao = 1
        devolvido.DataDevolucao = #3/22/2024#
        Assert.True(devolvido.Alterar(1, Dia, "200", "9"))
        Dim outro As New cMovimentoChequeDevolvido()
        Assert.True(outro.LocalizarRegistro(1, Dia, "200", "9"))
        Assert.Equal(#3/22/2024#, outro.DataDevolucao)
        Assert.Equal(CShort(1), outro.Situacao)
        Assert.False(outro.ExisteRegistro(1, Dia, "999", "9"))
        ' For returned cheques LocalizarConta gives the emitter alone.
        Assert.Equal("E100", outro.LocalizarConta("100"))
        Assert.Equal("", outro.LocalizarConta("999"))
        Assert.True(outro.LocalizarCpfCnpj("333"))
        Assert.Equal("300", outro.NumeroConta)
        ' The highest typing order is 3, and the three values total 10 + 15 + 5 = 30.
        Assert.Equal(CShort(3), outro.LocalizarOrdemDigitacao(1, Dia, "1", "D"))
        Assert.Equal(30D, outro.TotalPeriodo(1, Dia, "1", "D"))
        ' CPF/CNPJ 222 has two returned cheques worth 10 + 15 = 25; an unknown one gives 0 for
        ' both count and value.
        Assert.Equal(CShort(2), outro.TotalQtdCpfCnpj("222"))
        Assert.Equal(25D, outro.TotalValorCpfCnpj("222"))
        Assert.Equal(CShort(0), outro.TotalQtdCpfCnpj("999"))
        Assert.Equal(0D, outro.TotalValorCpfCnpj("999"))
        ' After account 100 is deleted, two returned cheques remain, and navigation ends after the
        ' second.
        Assert.True(outro.Excluir(1, Dia, "100", "9"))
        Assert.True(outro.LocalizarPrimeiro(1))
        Assert.True(outro.LocalizarProximo())
        Assert.False(outro.LocalizarProximo())
        Assert.Equal(2, outro.MontaDS("SELECT * FROM Movimento_Cheque_Devolvido").Tables(0).Rows.Count)
        For i As Short = 1 To 60   ' more than 55 returned cheques on one day
            Assert.True(New cMovimentoChequeDevolvido With {.Empresa = 1, .DataDigitacao = Dia, .DataEmissao = Dia.AddDays(2), .NumeroConta = CStr(1000 + i), .NumeroCheque = "9",
                .Periodo = "1", .TipoMovimento = "D", .Valor = i, .DataVencimento = Dia, .Emitente = "D" & i, .OrdemDigitacao = i, .DataDevolucao = Dia}.Incluir())
        Next
        ' Among sixty returned cheques issued two days after Dia, 1057 steps forward to 1058 and
        ' 1003 back to 1002.
        Assert.True(outro.LocalizarRegistro(1, Dia.AddDays(2), "1057", "9"))
        Assert.True(outro.LocalizarProximo())
        Assert.Equal("1058", outro.NumeroConta)
        Assert.True(outro.LocalizarRegistro(1, Dia.AddDays(2), "1003", "9"))
        Assert.True(outro.LocalizarAnterior())
        Assert.Equal("1002", outro.NumeroConta)
        ' A returned cheque saved with no dates is read back, and its missing return date comes
        ' out as Date.MinValue.
        Assert.True(New cMovimentoChequeDevolvido With {.Empresa = 1, .DataEmissao = Dia.AddDays(3), .NumeroConta = "400", .NumeroCheque = "9", .Emitente = "Sem datas"}.Incluir())
        Assert.True(outro.LocalizarRegistro(1, Dia.AddDays(3), "400", "9"))
        Assert.Equal("Sem datas", outro.Emitente)
        Assert.Equal(Date.MinValue, outro.DataDevolucao)
        Assert.Empty(Mensagens)
    End Sub

    ''' <summary>
    ''' Adds a settled cheque of company 1 with cheque number "7" and CPF/CNPJ "333", paid five days
    ''' after issue in payment period 2.
    ''' </summary>
    Private Sub NovaBaixa(ByVal pConta As String, ByVal pOrdem As Short, ByVal pValor As Decimal, ByVal pEmissao As Date)
        Assert.True(New cMovimentoBaixaCheque With {.Empresa = 1, .DataEmissao = pEmissao, .NumeroConta = pConta, .NumeroCheque = "7", .Periodo = "1",
            .TipoMovimento = "B", .Valor = pValor, .DataVencimento = pEmissao, .Emitente = "B" & pConta, .OrdemDigitacao = pOrdem, .CpfCnpj = "333",
            .DataPagamento = pEmissao.AddDays(5), .PeriodoPagamento = 2}.Incluir())
    End Sub

    <Fact>
    Public Sub BaixaCheque_LocalizaNavegaETotaliza()
        ' Accounts 100 and 200 are settled on Dia with typing orders 1 and 2, and 300 a day later.
        NovaBaixa("100", 1, 10D, Dia)
        NovaBaixa("200", 2, 15D, Dia)
        NovaBaixa("300", 1, 1D, Dia.AddDays(1))
        Dim baixa As New cMovimentoBaixaCheque()
        Assert.True(baixa.LocalizarRegistro(1, Dia, "200", "7"))
        Assert.Equal(Dia.AddDays(5), baixa.DataPagamento)
        Assert.Equal(CShort(2), baixa.PeriodoPagamento)
        Assert.True(baixa.ExisteRegistro(1, Dia, "100", "7"))
        Assert.False(baixa.ExisteRegistro(1, Dia, "999", "7"))
        ' LocalizarConta gives the emitter alone here as well.
        Assert.Equal("B100", baixa.LocalizarConta("100"))
        Assert.True(baixa.LocalizarCpfCnpj(1, "333"))
        Assert.False(baixa.LocalizarCpfCnpj(1, "999"))
        ' LocalizarUltimoCpfCnpj lands on account 300, the latest for CPF/CNPJ 333.
        Assert.True(baixa.LocalizarUltimoCpfCnpj(1, "333"))
        Assert.Equal("300", baixa.NumeroConta)
        Assert.Equal(CShort(2), baixa.LocalizarOrdemDigitacao(1, Dia, "1", "B"))
        ' 10 + 15 = 25 on Dia; nine days later there is nothing.
        Assert.Equal(25D, baixa.TotalPeriodo(1, Dia, "1", "B"))
        Assert.Equal(0D, baixa.TotalPeriodo(1, Dia.AddDays(9), "1", "B"))
        ' Navigation reaches account 300 in two steps, and stepping back returns to 200.
        Assert.True(baixa.LocalizarPrimeiro(1))
        Assert.True(baixa.LocalizarProximo())
        Assert.True(baixa.LocalizarProximo())
        Assert.Equal("300", baixa.NumeroConta)
        Assert.False(baixa.LocalizarProximo())
        Assert.True(baixa.LocalizarAnterior())
        Assert.Equal("200", baixa.NumeroConta)
        ' After account 200 is raised to 16 and account 100 is deleted, the day's total is 16.
        baixa.Valor = 16D
        Assert.True(baixa.Alterar(1, Dia, "200", "7"))
        Assert.True(baixa.Excluir(1, Dia, "100", "7"))
        Assert.Equal(16D, baixa.TotalPeriodo(1, Dia, "1", "B"))
        For i As Short = 10 To 70   ' more than 55 cheques on one day
            NovaBaixa(CStr(1000 + i), i, 1D, Dia.AddDays(2))
        Next
        ' The loop adds 61 cheques, accounts 1010 to 1070, two days after Dia; 1066 steps forward
        ' to 1067 and 1012 back to 1011.
        Assert.True(baixa.LocalizarRegistro(1, Dia.AddDays(2), "1066", "7"))
        Assert.True(baixa.LocalizarProximo())
        Assert.Equal("1067", baixa.NumeroConta)
        Assert.True(baixa.LocalizarRegistro(1, Dia.AddDays(2), "1012", "7"))
        Assert.True(baixa.LocalizarAnterior())
        Assert.Equal("1011", baixa.NumeroConta)
        ' A settled cheque with no due date is read back with Date.MinValue in its place.
        Assert.True(New cMovimentoBaixaCheque With {.Empresa = 1, .DataEmissao = Dia.AddDays(3), .NumeroConta = "400", .NumeroCheque = "7", .Emitente = "Sem vencimento"}.Incluir())
        Assert.True(baixa.LocalizarRegistro(1, Dia.AddDays(3), "400", "7"))
        Assert.Equal("Sem vencimento", baixa.Emitente)
        Assert.Equal(Date.MinValue, baixa.DataVencimento)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub BaixaDevolvido_LocalizaNavegaETotaliza()
        For i As Short = 1 To 3
            ' i \ 3 is integer division, giving 0, 0 and 1, so accounts 100 and 200 are issued on
            ' Dia and 300 a day later, each with value and typing order i.
            Assert.True(New cBaixaChequeDevolvido With {.Empresa = 1, .DataDigitacao = Dia, .DataEmissao = Dia.AddDays(i \ 3), .NumeroConta = CStr(i * 100),
                .NumeroCheque = "5", .Periodo = "1", .TipoMovimento = "X", .Valor = i, .DataVencimento = Dia, .Emitente = "D" & i, .OrdemDigitacao = i,
                .DataDevolucao = Dia, .DataPagamento = Dia.AddDays(9), .ValorPago = i}.Incluir())
        Next
        Dim baixa As New cBaixaChequeDevolvido()
        Assert.True(baixa.LocalizarRegistro(1, Dia, "200", "5"))
        Assert.Equal(Dia.AddDays(9), baixa.DataPagamento)
        Assert.False(baixa.ExisteRegistro(1, Dia, "999", "5"))
        ' "D1" is the emitter of account 100.
        Assert.Equal("D1", baixa.LocalizarConta("100"))
        ' Only the cheques of Dia count: the highest typing order is 2 and the total is 1 + 2 = 3.
        Assert.Equal(CShort(2), baixa.LocalizarOrdemDigitacao(1, Dia, "1", "X"))
        Assert.Equal(3D, baixa.TotalPeriodo(1, Dia, "1", "X"))
        Assert.Equal(0D, baixa.TotalPeriodo(1, Dia, "2", "X"))
        Assert.True(baixa.LocalizarPrimeiro(1))
        Assert.True(baixa.LocalizarProximo())
        Assert.True(baixa.LocalizarProximo())
        Assert.Equal("300", baixa.NumeroConta)
        Assert.False(baixa.LocalizarProximo())
        Assert.True(baixa.LocalizarAnterior())
        Assert.Equal("200", baixa.NumeroConta)
        ' The paid value of account 200 is changed and account 100 deleted, leaving two rows.
        baixa.ValorPago = 9D
        Assert.True(baixa.Alterar(1, Dia, "200", "5"))
        Assert.True(baixa.Excluir(1, Dia, "100", "5"))
        Assert.Equal(2, baixa.MontaDS("SELECT * FROM Baixa_Cheque_Devolvido").Tables(0).Rows.Count)
        ' Saved without dates, all four date fields come back as Date.MinValue.
        Assert.True(New cBaixaChequeDevolvido With {.Empresa = 1, .DataEmissao = Dia.AddDays(3), .NumeroConta = "400", .NumeroCheque = "5", .Emitente = "Sem datas"}.Incluir())
        Assert.True(baixa.LocalizarRegistro(1, Dia.AddDays(3), "400", "5"))
        Assert.Equal("Sem datas", baixa.Emitente)
        Assert.Equal(Date.MinValue, baixa.DataDigitacao)
        Assert.Equal(Date.MinValue, baixa.DataVencimento)
        Assert.Equal(Date.MinValue, baixa.DataDevolucao)
        Assert.Equal(Date.MinValue, baixa.DataPagamento)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Cheque_IncluirRecusadoNaoDeixaMovimentoNoCaixa()
        NovoCheque("100", 150D, 1)
        ' The same company, issue date, account and cheque number as the cheque just added, so
        ' Incluir refuses it.
        Dim repetido As New cMovimentoCheque With {.Empresa = 1, .DataEmissao = Dia, .NumeroConta = "100", .NumeroCheque = "1", .Periodo = "1",
            .TipoMovimento = "P", .Valor = 150D, .DataVencimento = Dia, .Emitente = "Repetido", .OrdemDigitacao = 2}
        Assert.False(repetido.Incluir())
        ' The refused insert leaves no second cash movement and keeps account 1109's balance at
        ' 150.
        Assert.Equal(1L, Consulta(Banco, "SELECT COUNT(*) FROM Movimento_Caixa"))
        Assert.Equal(150.0, CDbl(Consulta(Banco, "SELECT Saldo FROM Saldo_Conta WHERE [Codigo da Conta] = '1109'")))
    End Sub

    <Fact>
    Public Sub Cheque_NavegaAlemDos55DoDia()
        ' Sixty cheques on one day, accounts "1" to "60" with typing orders 1 to 60.
        For i As Short = 1 To 60
            NovoCheque(CStr(i), i, i)
        Next
        Dim cheque As New cMovimentoCheque()
        ' 57 steps forward to 58 and 3 back to 2, past the 55th cheque of the day.
        Assert.True(cheque.LocalizarRegistro(1, Dia, "57", "1"))
        Assert.True(cheque.LocalizarProximo())
        Assert.Equal("58", cheque.NumeroConta)
        Assert.True(cheque.LocalizarRegistro(1, Dia, "3", "1"))
        Assert.True(cheque.LocalizarAnterior())
        Assert.Equal("2", cheque.NumeroConta)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Avista_NavegaEntreDiasEPeriodos()
        ' One cash cheque in period "2" on Dia and one in period "1" on the next day.
        Dim avista As New cMovimentoChequeAvista With {.Empresa = 1, .DataEmissao = Dia, .Periodo = "2", .TipoMovimento = "A", .Valor = 10D}
        Assert.True(avista.Incluir())
        avista.DataEmissao = Dia.AddDays(1) : avista.Periodo = "1"
        Assert.True(avista.Incluir())
        ' Going back from the last cheque reaches the earlier day's period "2" cheque, so dates
        ' order navigation before periods.
        Assert.True(avista.LocalizarUltimo(1))
        Assert.True(avista.LocalizarAnterior())
        Assert.Equal(Dia, avista.DataEmissao)
        Assert.Equal("2", avista.Periodo)
        Assert.True(avista.LocalizarProximo())
        Assert.Equal("1", avista.Periodo)
        Assert.False(avista.LocalizarProximo())
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub BaixaDevolvido_NavegaAlemDos55DoDia()
        ' Sixty settled returned cheques on one day, accounts "1" to "60".
        For i As Short = 1 To 60
            Assert.True(New cBaixaChequeDevolvido With {.Empresa = 1, .DataDigitacao = Dia, .DataEmissao = Dia, .NumeroConta = CStr(i), .NumeroCheque = "5",
                .Periodo = "1", .TipoMovimento = "X", .Valor = i, .DataVencimento = Dia, .Emitente = "D" & i, .OrdemDigitacao = i, .DataDevolucao = Dia, .DataPagamento = Dia}.Incluir())
        Next
        Dim baixa As New cBaixaChequeDevolvido()
        ' 57 steps forward to 58 and 3 back to 2.
        Assert.True(baixa.LocalizarRegistro(1, Dia, "57", "5"))
        Assert.True(baixa.LocalizarProximo())
        Assert.Equal("58", baixa.NumeroConta)
        Assert.True(baixa.LocalizarRegistro(1, Dia, "3", "5"))
        Assert.True(baixa.LocalizarAnterior())
        Assert.Equal("2", baixa.NumeroConta)
        Assert.Empty(Mensagens)
    End Sub

End Class
