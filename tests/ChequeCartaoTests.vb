' Credit cards (operators, fees, receivables and their settlement) and freight letters.
Public Class ChequeCartaoTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' The issue date shared by every card launch below; due dates are counted from it.
    ''' </summary>
    Private ReadOnly Dia As Date = #3/15/2024#
    ''' <summary>
    ''' The database file that Consulta reads directly, so checks can see columns the classes do not
    ''' expose.
    ''' </summary>
    Private ReadOnly Banco As String = PastaDados & "sgp_data.mdb"

    ''' <summary>
    ''' Adds one open card launch of company 1, issued on Dia with type "C", and returns the object
    ''' so its NumeroLancamento and methods can be used. The authorization is "A" followed by the
    ''' card code.
    ''' </summary>
    Private Function NovoLancamento(ByVal pCartao As Short, ByVal pValor As Decimal, ByVal pTaxa As Decimal, ByVal pVencimento As Date, Optional ByVal pPeriodo As String = "1") As cMovimentoCartaoCredito
        Dim lancamento As New cMovimentoCartaoCredito With {.Empresa = 1, .DataEmissao = Dia, .Periodo = pPeriodo, .TipoMovimento = "C", .CodigoCartao = pCartao,
            .DataVencimento = pVencimento, .Valor = pValor, .NumeroCartao = 1, .Nome = "Cliente", .TaxaAdministrativa = pTaxa, .Autorizacao = "A" & pCartao, .NSU = "N"}
        Assert.True(lancamento.Incluir())
        Return lancamento
    End Function

    ''' <summary>
    ''' Card 5 is added before card 3, so the first card in navigation shows the order is not
    ''' insertion order.
    ''' </summary>
    Private Sub NovosCartoes()
        Assert.True(New cCartaoCredito With {.Codigo = 5, .Nome = "Visa", .TaxaCusto = 2.5D, .DiasPrazo = 30}.Incluir())
        Assert.True(New cCartaoCredito With {.Codigo = 3, .Nome = "Elo", .TaxaCusto = 1.75D, .DiasPrazo = 15}.Incluir())
    End Sub

    <Fact>
    Public Sub CartaoCredito_Cadastro()
        NovosCartoes()
        Dim cartao As New cCartaoCredito()
        ' Card 3 (Elo) comes first though it was added second.
        Assert.True(cartao.LocalizarPrimeiro())
        Assert.Equal("Elo", cartao.Nome)
        Assert.Equal(1.75D, cartao.TaxaCusto)
        Assert.False(cartao.LocalizarAnterior())
        Assert.True(cartao.LocalizarProximo())
        Assert.Equal(CShort(5), cartao.Codigo)
        Assert.False(cartao.LocalizarProximo())
        Assert.True(cartao.LocalizarUltimo())
        ' LocalizarNome loads the card by its name, so its DiasPrazo can be changed and written
        ' back under code 3.
        Assert.True(cartao.LocalizarNome("Elo"))
        cartao.DiasPrazo = 2
        Assert.True(cartao.Alterar(3))
        Assert.True(cartao.LocalizarCodigo(3))
        Assert.Equal(CShort(2), cartao.DiasPrazo)
        Assert.False(cartao.LocalizarCodigo(9))
        ' The second Excluir of code 5 fails because the row is already gone, and only card 3
        ' remains.
        Assert.True(cartao.Excluir(5))
        Assert.False(cartao.Excluir(5))
        Assert.Equal(1, cartao.MontaDS("SELECT * FROM Cartao_Credito").Tables("Cartao_Credito").Rows.Count)
    End Sub

    <Fact>
    Public Sub TaxaAdm_CadastroPorEmpresa()
        ' Each pair is company and code, and the fee is half the code: company 1 gets 2.5 for code
        ' 5 and 1.5 for code 3, and company 2 gets 2 for code 4.
        For Each valores As Short() In {New Short() {1, 5}, New Short() {1, 3}, New Short() {2, 4}}
            Assert.True(New cTaxaAdmCartaoCredito With {.Empresa = valores(0), .Codigo = valores(1), .TaxaCusto = valores(1) / 2}.Incluir())
        Next
        Dim taxa As New cTaxaAdmCartaoCredito()
        ' Navigation is bounded by company: from code 3 it reaches code 5 and then stops instead
        ' of moving into company 2.
        Assert.True(taxa.LocalizarPrimeiro(1))
        Assert.Equal(CShort(3), taxa.Codigo)
        Assert.False(taxa.LocalizarAnterior(1))
        Assert.True(taxa.LocalizarProximo(1))
        Assert.Equal(2.5D, taxa.TaxaCusto)
        Assert.False(taxa.LocalizarProximo(1))
        Assert.True(taxa.LocalizarUltimo(2))
        Assert.Equal(CShort(4), taxa.Codigo)
        taxa.TaxaCusto = 9D
        Assert.True(taxa.Alterar(2, 4))
        Assert.True(taxa.LocalizarCodigo(2, 4))
        Assert.Equal(9D, taxa.TaxaCusto)
        Assert.False(taxa.LocalizarCodigo(2, 5))
        ' Deleting company 1 code 3 leaves the other two rows.
        Assert.True(taxa.Excluir(1, 3))
        Assert.Equal(2, taxa.MontaDS("SELECT * FROM TaxaAdmCartaoCredito").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub MovimentoCartao_NumeraDataETotaliza()
        ' Three launches: card 1 for 100 due in 30 days, card 2 for 200 due in 40, and card 2 for
        ' 50 due in 20 under period "2".
        NovoLancamento(1, 100D, 2D, Dia.AddDays(30))
        Dim lancamento As cMovimentoCartaoCredito = NovoLancamento(2, 200D, 3D, Dia.AddDays(40))
        NovoLancamento(2, 50D, 3D, Dia.AddDays(20), "2")
        Assert.Equal(CShort(2), lancamento.NumeroLancamento)
        ' ProximoRegistro without arguments answers 3 after launches 1 and 2 of period "1".
        Assert.Equal(3, lancamento.ProximoRegistro())
        ' Card code 0 takes every card. With the flag False the earliest due date over all cards
        ' is 20 days out, card 1 alone gives 30, and card 2's latest is 40.
        Assert.Equal(Dia.AddDays(20), lancamento.LocalizarPrimeiraData(1, 0, False))
        Assert.Equal(Dia.AddDays(30), lancamento.LocalizarPrimeiraData(1, 1, False))
        Assert.Equal(Dia.AddDays(40), lancamento.LocalizarUltimaData(1, 2, False))
        ' With the flag True the issue date comes back instead, and company 2, which has no
        ' launches, gives the zero date.
        Assert.Equal(Dia, lancamento.LocalizarUltimaData(1, 0, True))
        Assert.Equal(CDate("00:00:00"), lancamento.LocalizarUltimaData(2, 0, True))
        ' Card 2 has only the 200 launch in period "1"; its 50 launch is in period "2".
        Assert.Equal(200D, lancamento.TotalPeriodo(1, Dia, "1", "C", 2))
        Assert.Equal(0D, lancamento.TotalPeriodo(1, Dia, "1", "C", 9))
        ' The first flag picks issue dates (True) or due dates (False), the second open (True) or
        ' settled (False) launches, and the last argument the card (0 for all). All open launches
        ' total 350, card 2 due between 20 and 40 days gives 200 + 50 = 250, and nothing is
        ' settled yet.
        Assert.Equal(350D, lancamento.TotalEntreDatas(1, True, True, Dia, Dia, 0))
        Assert.Equal(250D, lancamento.TotalEntreDatas(1, False, True, Dia.AddDays(20), Dia.AddDays(40), 2))
        Assert.Equal(0D, lancamento.TotalEntreDatas(1, True, False, Dia, Dia, 0))
        ' In navigation order the third launch is the period "2" one.
        Assert.True(lancamento.LocalizarPrimeiro())
        Assert.True(lancamento.LocalizarProximo())
        Assert.True(lancamento.LocalizarProximo())
        Assert.Equal("2", lancamento.Periodo)
        Assert.False(lancamento.LocalizarProximo())
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub MovimentoCartao_NavegaAlemDos55DoDiaELeVencimentoVazio()
        ' Sixty launches of period "1" on one day, so navigation must go past the 55th.
        For i As Integer = 1 To 60
            NovoLancamento(1, 100D + i, 2D, Dia.AddDays(30))
        Next
        Dim lancamento As New cMovimentoCartaoCredito()
        Assert.True(lancamento.LocalizarCodigo(1, Dia, "1", 57))
        Assert.True(lancamento.LocalizarProximo())
        Assert.Equal(CShort(58), lancamento.NumeroLancamento)
        Assert.True(lancamento.LocalizarCodigo(1, Dia, "1", 3))
        Assert.True(lancamento.LocalizarAnterior())
        Assert.Equal(CShort(2), lancamento.NumeroLancamento)
        NovoLancamento(4, 70D, 1D, CDate("00:00:00"), "2")   ' Data do Vencimento stored as Null
        ' Number 1 under period "2" is found though period "1" already holds 60, so launch numbers
        ' count within the period.
        Assert.True(lancamento.LocalizarCodigo(1, Dia, "2", 1))
        Assert.Equal(CDate("00:00:00"), lancamento.DataVencimento)
        Assert.Equal(70D, lancamento.Valor)
        Assert.Equal(CShort(4), lancamento.CodigoCartao)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub BaixaRegistroCartao_MoveEEstornaUmLancamento()
        ' Launch 1 (100) is settled on its due date with 2.00 of administrative fee and cash
        ' movement 7.
        NovoLancamento(1, 100D, 2D, Dia.AddDays(30))
        Dim lancamento As cMovimentoCartaoCredito = NovoLancamento(1, 80D, 2D, Dia.AddDays(30))
        Assert.True(lancamento.BaixaRegistroCartao(1, Dia, "1", 1, Dia.AddDays(30), 2D, 2D, 0D, 0D, 7))
        ' TotalAdministrativoBaixado sums fees by settlement date: the 30-day date finds the 2.00
        ' and the issue date finds nothing.
        Assert.Equal(2D, lancamento.TotalAdministrativoBaixado(1, Dia.AddDays(30), Dia.AddDays(30)))
        Assert.Equal(0D, lancamento.TotalAdministrativoBaixado(1, Dia, Dia))
        ' After settlement, launch 1 counts among settled launches and only the 80 launch among
        ' open ones.
        Assert.Equal(100D, lancamento.TotalEntreDatas(1, True, False, Dia, Dia, 1))
        Assert.Equal(80D, lancamento.TotalEntreDatas(1, True, True, Dia, Dia, 1))
        Assert.Equal(7L, Consulta(Banco, "SELECT [Numero do Movimento do Caixa Baixa] FROM Baixa_Cartao_Credito"))
        ' Settling launch 1 again fails because it is no longer open. The reversal brings it back,
        ' and a second reversal fails.
        Assert.False(lancamento.BaixaRegistroCartao(1, Dia, "1", 1, Dia, 2D, 2D, 0D, 0D, 7))
        Assert.True(lancamento.EstornaRegistroCartao(1, Dia, "1", 1))
        Assert.False(lancamento.EstornaRegistroCartao(1, Dia, "1", 1))
        ' The two refused calls leave two messages.
        Assert.Equal(2, Mensagens.Count)
        ' The reversed launch keeps its authorization, and both launches count as open again: 100
        ' + 80 = 180.
        Assert.True(lancamento.LocalizarCodigo(1, Dia, "1", 1))
        Assert.Equal("A1", lancamento.Autorizacao)
        Assert.Equal(180D, lancamento.TotalEntreDatas(1, True, True, Dia, Dia, 0))
    End Sub

    <Fact>
    Public Sub BaixaCartao_GravaTaxaEAntecipacaoEEstorna()
        NovosCartoes()
        NovoLancamento(5, 1000D, 2D, Dia.AddDays(30))
        NovoLancamento(3, 200D, 1.5D, Dia.AddDays(30))
        Dim lancamento As New cMovimentoCartaoCredito()
        ' No launch was issued between one and five days after Dia, so nothing is settled and
        ' False is returned.
        Assert.False(lancamento.BaixaCartao(1, True, Dia.AddDays(1), Dia.AddDays(5), 0, CDate("00:00:00"), 0D))
        ' Settling card 3 by issue date, with no anticipation date, books its 1.5% fee on the 200
        ' launch, 3.00, on the due date.
        Assert.True(lancamento.BaixaCartao(1, True, Dia, Dia, 3, CDate("00:00:00"), 0D))
        Assert.Equal(3D, lancamento.TotalAdministrativoBaixado(1, Dia.AddDays(30), Dia.AddDays(30)))
        ' 2% of 1000 plus 3% a month for the 20 days anticipated
        Assert.True(lancamento.BaixaCartao(1, False, Dia.AddDays(30), Dia.AddDays(30), 5, Dia.AddDays(10), 3D))
        ' 2% of 1000 is 20, and 3% a month over 20 of 30 days is 1000 × 0.03 × 20 / 30 = 20, so 40
        ' is booked on the anticipation date.
        Assert.Equal(40D, lancamento.TotalAdministrativoBaixado(1, Dia.AddDays(10), Dia.AddDays(10)))
        ' Both launches now sit in the settlement table and none remain among card launches.
        Assert.Equal(2L, Consulta(Banco, "SELECT COUNT(*) FROM Baixa_Cartao_Credito"))
        Assert.Equal(0L, Consulta(Banco, "SELECT COUNT(*) FROM Movimento_Cartao_Credito"))
        Assert.False(lancamento.EstornaCartao(1, True, Dia.AddDays(1), Dia.AddDays(5), 0))
        ' Reversing by issue date with card 0 moves both back: 1000 + 200 are open again, and card
        ' 5's launch keeps its 2% rate.
        Assert.True(lancamento.EstornaCartao(1, True, Dia, Dia, 0))
        Assert.Equal(0L, Consulta(Banco, "SELECT COUNT(*) FROM Baixa_Cartao_Credito"))
        Assert.Equal(1200D, lancamento.TotalEntreDatas(1, True, True, Dia, Dia, 0))
        Assert.Equal(2.0, CDbl(Consulta(Banco, "SELECT [Taxa Administrativa] FROM Movimento_Cartao_Credito WHERE [Codigo do Cartao] = 5")))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub CartaFrete_NumeraTotalizaECadastra()
        ' Incluir does not number freight letters; ProximoNumero gives the next number, and the
        ' caller assigns it before each insert.
        Dim carta As New cMovimentoCartaFrete With {.Empresa = 1, .Data = Dia, .Periodo = 1, .TipoMovimento = 1, .CodigoCliente = 10, .Nome = "Transp",
            .Veiculo = "ABC", .ValorCarta = 500D, .ValorAbastecimento = 300D, .TrocoDinheiroPista = 200D, .NumeroContaCheque = ""}
        Assert.Equal(1, carta.ProximoNumero(1, Dia))
        carta.Numero = 1
        Assert.True(carta.Incluir())
        carta.Numero = carta.ProximoNumero(1, Dia)
        carta.ValorCarta = 250.5D
        Assert.True(carta.Incluir())
        ' ProximoNumero counts per company and date: 3 after two letters and 1 on the next day.
        Assert.Equal(3, carta.ProximoNumero(1, Dia))
        Assert.Equal(1, carta.ProximoNumero(1, Dia.AddDays(1)))
        ' TotalPeriodo sums letter values of period 1 and type 1: 500 + 250.5 = 750.5, and period
        ' 2 has none.
        Assert.Equal(750.5D, carta.TotalPeriodo(1, Dia, 1, 1))
        Assert.Equal(0D, carta.TotalPeriodo(1, Dia, 2, 1))
        Dim outra As New cMovimentoCartaFrete()
        ' The key is company, date, period, type and number; number 9 was never saved.
        Assert.True(outra.LocalizarCodigo(1, Dia, 1, 1, 2))
        Assert.Equal(250.5D, outra.ValorCarta)
        Assert.False(outra.LocalizarCodigo(1, Dia, 1, 1, 9))
        Assert.True(outra.LocalizarPrimeiro())
        Assert.False(outra.LocalizarAnterior())
        Assert.True(outra.LocalizarProximo())
        Assert.False(outra.LocalizarProximo())
        ' LocalizarNome lands on letter 1, which is why the last letter left after deleting letter
        ' 2 carries the changed vehicle.
        Assert.True(outra.LocalizarNome("Transp"))
        outra.Veiculo = "XYZ"
        Assert.True(outra.Alterar(1, Dia, 1, 1, outra.Numero))
        Assert.True(outra.Excluir(1, Dia, 1, 1, 2))
        Assert.True(outra.LocalizarUltimo(1))
        Assert.Equal("XYZ", outra.Veiculo)
        Assert.Equal(1, outra.MontaDS("SELECT * FROM MovimentoCartaFrete").Tables(0).Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub CartaFrete_NavegaAlemDas55DoDia()
        Dim carta As New cMovimentoCartaFrete With {.Empresa = 1, .Data = Dia, .Periodo = 1, .TipoMovimento = 1, .CodigoCliente = 10, .Nome = "Transp",
            .Veiculo = "ABC", .ValorCarta = 500D, .ValorAbastecimento = 300D, .NumeroContaCheque = ""}
        ' The same object is saved sixty times with numbers 1 to 60, so navigation must pass the
        ' 55th letter of the day.
        For i As Integer = 1 To 60
            carta.Numero = i
            Assert.True(carta.Incluir())
        Next
        Dim outra As New cMovimentoCartaFrete()
        ' From 57 the next letter is 58, and from 3 the previous one is 2.
        Assert.True(outra.LocalizarCodigo(1, Dia, 1, 1, 57))
        Assert.True(outra.LocalizarProximo())
        Assert.Equal(58, outra.Numero)
        Assert.True(outra.LocalizarCodigo(1, Dia, 1, 1, 3))
        Assert.True(outra.LocalizarAnterior())
        Assert.Equal(2, outra.Numero)
        Assert.Empty(Mensagens)
    End Sub

End Class
