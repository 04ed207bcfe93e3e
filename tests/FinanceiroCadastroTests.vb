' Finance registers: chart of accounts, accounts, bank accounts, portadores, standard and
' financial entries.
Public Class FinanceiroCadastroTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' Asserts that Incluir succeeds, so a test built on this helper fails at the insert instead of
    ''' at a later lookup.
    ''' </summary>
    Private Shared Function NovaConta(ByVal pEmpresa As Short, ByVal pCodigo As String, ByVal pNome As String, ByVal pGrupo As String, ByVal pTipo As String, ByVal pReduzida As Short) As cPlanoConta
        Dim conta As New cPlanoConta With {.Empresa = pEmpresa, .Codigo = pCodigo, .Nome = pNome, .CodigoGrupo = pGrupo, .TipoConta = pTipo, .ContaReduzida = pReduzida}
        Assert.True(conta.Incluir())
        Return conta
    End Function

    <Fact>
    Public Sub PlanoConta_CadastroENavegacao()
        ' Company 1 gets one "S" group (111) and two "A" accounts under it. Company 2's account
        ' exists only so that company-scoped searches have something to skip.
        NovaConta(1, "111", "Disponivel", "11", "S", 1)
        NovaConta(1, "1110001", "Caixa", "111", "A", 2)
        ' The apostrophe checks that a name containing a quote is stored and read back intact.
        NovaConta(1, "1110002", "Banco D'Oeste", "111", "A", 3)
        NovaConta(2, "211", "Outra empresa", "21", "S", 1)
        Dim conta As New cPlanoConta()
        Assert.True(conta.LocalizarContaReduzida(1, 3))
        Assert.Equal("Banco D'Oeste", conta.Nome)
        ' No account of company 1 has reduced code 99, so the lookup returns False.
        Assert.False(conta.LocalizarContaReduzida(1, 99))
        Assert.True(conta.LocalizarNome(1, "Caixa"))
        Assert.Equal("1110001", conta.Codigo)
        ' The navigation methods take the company from the object, so Empresa must be set before
        ' LocalizarPrimeiro. The order is by Codigo: 111, 1110001, 1110002.
        conta.Empresa = 1
        Assert.True(conta.LocalizarPrimeiro())
        Assert.Equal("111", conta.Codigo)
        ' Moving back from the first record returns False and leaves the position where it was,
        ' which is why the next LocalizarProximo reaches 1110001.
        Assert.False(conta.LocalizarAnterior())
        Assert.True(conta.LocalizarProximo())
        Assert.Equal("1110001", conta.Codigo)
        ' If company 2 were included, "211" would sort after "1110002" as text and be last.
        ' Getting 1110002 shows the search is limited to company 1.
        Assert.True(conta.LocalizarUltimo(1))
        Assert.Equal("1110002", conta.Codigo)
        Assert.False(conta.LocalizarProximo())
        Assert.True(conta.LocalizarAnterior())
        Assert.Equal("1110001", conta.Codigo)
        conta.Nome = "Caixa Geral"
        ' Only Nome was changed, and TipoConta still reads "A" afterwards, so every field is
        ' written from the object under the key given.
        Assert.True(conta.Alterar(1, "1110001"))
        Assert.True(conta.LocalizarCodigo(1, "1110001"))
        Assert.Equal("Caixa Geral", conta.Nome)
        Assert.Equal("A", conta.TipoConta)
        Assert.True(conta.Excluir(1, "1110001"))
        Assert.False(conta.LocalizarCodigo(1, "1110001"))
        ' Two accounts remain for company 1: 111 and 1110002.
        Assert.Equal(2, conta.MontaDS("SELECT * FROM Plano_Conta WHERE Empresa = 1").Tables("Plano_Conta").Rows.Count)
    End Sub

    <Fact>
    Public Sub PlanoConta_ProximasContas()
        Dim conta As New cPlanoConta()
        ' With an empty table, the first account of group 111 is the group code followed by 0001,
        ' and the first reduced code is 1.
        Assert.Equal("1110001", conta.ProximaConta(1, "111"))
        Assert.Equal(CShort(1), conta.ProximaContaReduzida(1))
        NovaConta(1, "111", "Disponivel", "11", "S", 7)
        NovaConta(1, "1110001", "Caixa", "111", "A", 4)
        NovaConta(1, "1110002", "Banco", "111", "A", 5)
        NovaConta(2, "1110009", "Outra empresa", "111", "A", 30)
        ' For company 1, the highest code under 111 is 1110002, so the next is 1110003. Company
        ' 2's 1110009 does not count.
        Assert.Equal("1110003", conta.ProximaConta(1, "111"))
        ' The largest reduced code of company 1 is 7 (from the group account, not the newest), so
        ' the next is 8. Company 2's 30 is ignored.
        Assert.Equal(CShort(8), conta.ProximaContaReduzida(1))
        ' Group 112 has no accounts, so numbering starts again at 0001.
        Assert.Equal("1120001", conta.ProximaConta(1, "112"))
        ' A group whose codes start with zero keeps the zero.
        NovaConta(1, "010001", "Reserva", "01", "A", 9)
        ' Adding 1 to 010001 as a plain number would give 10002, so the expected 010002 shows the
        ' result is padded back to the length of the code.
        Assert.Equal("010002", conta.ProximaConta(1, "01"))
    End Sub

    <Fact>
    Public Sub PlanoConta_IncluiDeOutraEmpresa()
        NovaConta(1, "111", "Disponivel", "11", "S", 1)
        NovaConta(1, "1110001", "Caixa", "111", "A", 2)
        ' Company 3 is not the source, so its account must not appear in company 2. The count
        ' below stays at exactly 2.
        NovaConta(3, "999", "Ja existe", "99", "S", 1)
        Dim conta As New cPlanoConta()
        ' Copies every account of company 1 into company 2, keeping the same codes.
        Assert.True(conta.IncluiDeOutraEmpresa(1, 2))
        Assert.True(conta.LocalizarCodigo(2, "1110001"))
        Assert.Equal("Caixa", conta.Nome)
        Assert.Equal(2L, Consulta(PastaDados & "sgp_data.mdb", "SELECT COUNT(*) FROM Plano_Conta WHERE Empresa = 2"))
        ' Copying again clashes with the accounts already there: the first one is refused.
        Assert.False(conta.IncluiDeOutraEmpresa(1, 2))
        ' Accounts are copied in code order, so the first clash reported is group 111.
        Assert.Contains(Mensagens, Function(m) m.Contains("conta=111"))
    End Sub

    <Fact>
    Public Sub Contas_CadastroENavegacao()
        ' The records are inserted out of code order (3, 1, 2), so the navigation checks below
        ' prove ordering by Codigo, not by insertion.
        For Each c In {New cContas With {.Codigo = 3, .Nome = "Luz"}, New cContas With {.Codigo = 1, .Nome = "Agua"}, New cContas With {.Codigo = 2, .Nome = "Telefone"}}
            Assert.True(c.Incluir())
        Next
        Dim conta As New cContas()
        Assert.True(conta.LocalizarNome("Telefone"))
        Assert.Equal(CShort(2), conta.Codigo)
        Assert.True(conta.LocalizarPrimeiro())
        Assert.Equal("Agua", conta.Nome)
        Assert.False(conta.LocalizarAnterior())
        Assert.True(conta.LocalizarUltimo())
        Assert.Equal("Luz", conta.Nome)
        Assert.False(conta.LocalizarProximo())
        Assert.True(conta.LocalizarAnterior())
        Assert.Equal(CShort(2), conta.Codigo)
        conta.Nome = "Internet"
        Assert.True(conta.Alterar(2))
        Assert.True(conta.LocalizarCodigo(2))
        Assert.Equal("Internet", conta.Nome)
        Assert.True(conta.Excluir(2))
        Assert.False(conta.LocalizarCodigo(2))
        ' Deleting a code that no longer exists returns False.
        Assert.False(conta.Excluir(2))
        Assert.Equal(2, conta.MontaDS("SELECT Codigo, Nome FROM Contas").Tables("Contas").Rows.Count)
    End Sub

    <Fact>
    Public Sub ContaBancaria_CadastroENavegacao()
        For Each c In {New cContaBancaria With {.Empresa = 1, .Codigo = "12345-6", .Nome = "Conta movimento", .Banco = 1, .Agencia = "0001"},
                       New cContaBancaria With {.Empresa = 1, .Codigo = "98765-4", .Nome = "Aplicacao", .Banco = 341, .Agencia = "0200"},
                       New cContaBancaria With {.Empresa = 2, .Codigo = "55555-5", .Nome = "Outra", .Banco = 104, .Agencia = "0300"}}
            Assert.True(c.Incluir())
        Next
        ' Only company 1's two accounts are walked: 12345-6, then 98765-4. A third
        ' LocalizarProximo finds nothing.
        Dim conta As New cContaBancaria With {.Empresa = 1}
        Assert.True(conta.LocalizarPrimeiro())
        Assert.Equal("12345-6", conta.Codigo)
        Assert.False(conta.LocalizarAnterior())
        Assert.True(conta.LocalizarProximo())
        Assert.Equal(CShort(341), conta.Banco)
        Assert.False(conta.LocalizarProximo())
        ' LocalizarUltimo takes the company as an argument, which moves the object to company 2's
        ' only account.
        Assert.True(conta.LocalizarUltimo(2))
        Assert.Equal("Outra", conta.Nome)
        ' The lookup fills the object, so only Agencia differs when Alterar saves it under the key
        ' 1 / 98765-4.
        Assert.True(conta.LocalizarNome(1, "Aplicacao"))
        conta.Agencia = "0201"
        Assert.True(conta.Alterar(1, "98765-4"))
        Assert.True(conta.LocalizarCodigo(1, "98765-4"))
        Assert.Equal("0201", conta.Agencia)
        Assert.True(conta.Excluir(1, "98765-4"))
        Assert.False(conta.LocalizarCodigo(1, "98765-4"))
        Assert.Equal(2, conta.MontaDS("SELECT * FROM Conta_Bancaria").Tables("Conta_Bancaria").Rows.Count)
    End Sub

    <Fact>
    Public Sub PortadorFinanceiro_CadastroENovoCodigo()
        Dim portador As New cPortadorFinanceiro()
        ' Portadores are not split by company here. The first new code on an empty table is 1.
        Assert.Equal(CShort(1), portador.NovoCodigo())
        ' One record is a bank with filled bank fields, and the other is not a bank and has empty
        ' strings. This checks that both Boolean values and empty texts read back.
        For Each p In {New cPortadorFinanceiro With {.Codigo = 1, .Nome = "Caixa", .Empresa = 1, .NumeroContaContabil = "1110001", .InstituicaoFinanceira = False, .CodigoBanco = 0, .NumeroContaBancaria = "", .CodigoAgencia = "", .NomeAgencia = "", .CodigoCedente = ""},
                       New cPortadorFinanceiro With {.Codigo = 5, .Nome = "Banco", .Empresa = 1, .NumeroContaContabil = "1110002", .InstituicaoFinanceira = True, .CodigoBanco = 341, .NumeroContaBancaria = "9876-5", .CodigoAgencia = "0200", .NomeAgencia = "Centro", .CodigoCedente = "777"}}
            Assert.True(p.Incluir())
        Next
        ' With codes 1 and 5 in use, the next code is 6: the highest plus one, not the gap at 2.
        Assert.Equal(CShort(6), portador.NovoCodigo())
        Assert.True(portador.LocalizarNome("Banco"))
        Assert.True(portador.InstituicaoFinanceira)
        Assert.Equal("777", portador.CodigoCedente)
        Assert.True(portador.LocalizarPrimeiro())
        ' The first record by code is the non-bank one, so the flag reads False after navigation
        ' refills the object.
        Assert.False(portador.InstituicaoFinanceira)
        Assert.False(portador.LocalizarAnterior())
        Assert.True(portador.LocalizarProximo())
        Assert.Equal(CShort(5), portador.Codigo)
        Assert.False(portador.LocalizarProximo())
        Assert.True(portador.LocalizarUltimo())
        portador.NomeAgencia = "Norte"
        Assert.True(portador.Alterar(5))
        Assert.True(portador.LocalizarCodigo(5))
        Assert.Equal("Norte", portador.NomeAgencia)
        Assert.True(portador.Excluir(5))
        Assert.False(portador.LocalizarCodigo(5))
        ' Only portador 1 is left after the delete.
        Assert.Equal(1, portador.MontaDS("SELECT * FROM PortadorFinanceiro").Tables("PortadorFinanceiro").Rows.Count)
    End Sub

    Private Shared Function NovoPadrao(ByVal pEmpresa As Short, ByVal pCodigo As Short, ByVal pNome As String, ByVal pPrograma As Short) As cLancamentoPadrao
        ' The flags are deliberately mixed True and False, so each one is checked on read-back.
        Dim lanc As New cLancamentoPadrao With {.Empresa = pEmpresa, .Codigo = pCodigo, .Nome = pNome, .ContaDebito = "1110001", .ContaCredito = "2110001",
                                                .CodigoPrograma = pPrograma, .InformaNumeroDocumento = True, .InformaComplemento = False, .NomePlanoDebito = True, .NomePlanoCredito = False}
        Assert.True(lanc.Incluir())
        Return lanc
    End Function

    <Fact>
    Public Sub LancamentoPadrao_CadastroEProximoCodigo()
        Dim lanc As New cLancamentoPadrao()
        ' The next code is per company, and a company with no entries starts at 1.
        Assert.Equal(1, lanc.ProximoCodigo(1))
        NovoPadrao(1, 1, "Deposito", 10)
        NovoPadrao(1, 4, "Saque", 20)
        NovoPadrao(2, 9, "Outra", 10)
        ' Company 1 has codes 1 and 4, so the next is 5. Company 2's 9 is ignored.
        Assert.Equal(5, lanc.ProximoCodigo(1))
        ' The search by program code stays inside the company, so program 20 finds "Saque" and 99
        ' finds nothing.
        Assert.True(lanc.LocalizarCodigoPrograma(1, 20))
        Assert.Equal("Saque", lanc.Nome)
        Assert.True(lanc.InformaNumeroDocumento)
        Assert.False(lanc.InformaComplemento)
        Assert.False(lanc.LocalizarCodigoPrograma(1, 99))
        Assert.True(lanc.LocalizarPrimeiro())
        Assert.Equal(CShort(1), lanc.Codigo)
        Assert.False(lanc.LocalizarAnterior())
        Assert.True(lanc.LocalizarProximo())
        Assert.Equal(CShort(4), lanc.Codigo)
        Assert.False(lanc.LocalizarProximo())
        ' The company argument moves the object to company 2's only entry, "Outra".
        Assert.True(lanc.LocalizarUltimo(2))
        Assert.Equal("Outra", lanc.Nome)
        Assert.True(lanc.LocalizarNome(1, "Deposito"))
        ' Only InformaComplemento changes between the lookup and Alterar. It reads True
        ' afterwards, so the flag is written back.
        lanc.InformaComplemento = True
        Assert.True(lanc.Alterar(1, 1))
        Assert.True(lanc.LocalizarCodigo(1, 1))
        Assert.True(lanc.InformaComplemento)
        Assert.True(lanc.Excluir(1, 1))
        Assert.False(lanc.LocalizarCodigo(1, 1))
        Assert.Equal(2, lanc.MontaDS("SELECT * FROM LancamentoPadrao").Tables("LancamentoPadrao").Rows.Count)
    End Sub

    <Fact>
    Public Sub LancamentoPadrao_IncluiDeOutraEmpresa()
        NovoPadrao(1, 1, "Deposito", 10)
        NovoPadrao(1, 4, "Saque", 20)
        Dim lanc As New cLancamentoPadrao()
        ' Copies both of company 1's standard entries to company 3 under their original codes 1
        ' and 4.
        Assert.True(lanc.IncluiDeOutraEmpresa(1, 3))
        Assert.True(lanc.LocalizarCodigo(3, 4))
        Assert.Equal("Saque", lanc.Nome)
        Assert.Equal(2L, Consulta(PastaDados & "sgp_data.mdb", "SELECT COUNT(*) FROM LancamentoPadrao WHERE Empresa = 3"))
        Assert.False(lanc.IncluiDeOutraEmpresa(1, 3))
        ' A second copy clashes with the rows already there, and the message names the first
        ' clashing code, 1.
        Assert.Contains(Mensagens, Function(m) m.Contains("padrão=1"))
    End Sub

    <Fact>
    Public Sub LancamentoFinanceiro_CadastroEProximoCodigo()
        Dim lanc As New cLancamentoFinanceiro()
        ' Unlike cLancamentoPadrao, these entries take no company, so the next code is global: 1
        ' when the table is empty.
        Assert.Equal(1, lanc.ProximoCodigo())
        For Each l In {New cLancamentoFinanceiro With {.Codigo = 2, .Nome = "Tarifa", .ContaDebito = "3110001", .ContaCredito = "1110002", .CodigoPrograma = 7, .InformaNumeroDocumento = True, .HistoricoPadrao = 12},
                       New cLancamentoFinanceiro With {.Codigo = 5, .Nome = "Juros", .ContaDebito = "1110002", .ContaCredito = "4110001", .CodigoPrograma = 8, .NomePlanoCredito = True, .HistoricoPadrao = 13}}
            Assert.True(l.Incluir())
        Next
        ' Codes 2 and 5 exist, so the next is 6.
        Assert.Equal(6, lanc.ProximoCodigo())
        Assert.True(lanc.LocalizarCodigoPrograma(8))
        Assert.Equal("Juros", lanc.Nome)
        Assert.True(lanc.NomePlanoCredito)
        Assert.Equal(CShort(13), lanc.HistoricoPadrao)
        ' No entry uses program 99, so the lookup returns False.
        Assert.False(lanc.LocalizarCodigoPrograma(99))
        Assert.True(lanc.LocalizarPrimeiro())
        Assert.Equal(CShort(2), lanc.Codigo)
        Assert.False(lanc.LocalizarAnterior())
        Assert.True(lanc.LocalizarProximo())
        Assert.Equal(CShort(5), lanc.Codigo)
        Assert.False(lanc.LocalizarProximo())
        Assert.True(lanc.LocalizarUltimo())
        Assert.True(lanc.LocalizarNome("Tarifa"))
        ' HistoricoPadrao alone is changed and then read back as 20 after Alterar with key 2.
        lanc.HistoricoPadrao = 20
        Assert.True(lanc.Alterar(2))
        Assert.True(lanc.LocalizarCodigo(2))
        Assert.Equal(CShort(20), lanc.HistoricoPadrao)
        Assert.True(lanc.Excluir(2))
        Assert.False(lanc.LocalizarCodigo(2))
        Assert.Equal(1, lanc.MontaDS("SELECT * FROM LancamentoFinanceiro").Tables("LancamentoFinanceiro").Rows.Count)
    End Sub

End Class
