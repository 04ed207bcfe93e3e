' Suppliers and staff: cFornecedor, cFuncionario, cDependente, cTabelaProventoDesconto, cPremiacao,
' CTabelaFolha and cCartaoAbastecimento.
Public Class ClientesPessoalTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' The caller supplies the company and the code. The fixed DataAlteracao carries hours and
    ''' minutes, so reading it back checks that the time of day is kept along with the date.
    ''' </summary>
    Private Shared Function NovoFornecedor(ByVal pEmpresa As Short, ByVal pCodigo As Short, ByVal pNome As String, ByVal pCNPJ As String) As cFornecedor
        Dim fornecedor As New cFornecedor With {.Empresa = pEmpresa, .Codigo = pCodigo, .Nome = pNome, .CGC = pCNPJ, .Cidade = "Curitiba",
            .CodigoConta = 7, .DataAlteracao = New Date(2024, 3, 5, 14, 30, 0)}
        Assert.True(fornecedor.Incluir())
        Return fornecedor
    End Function

    <Fact>
    Public Sub Fornecedor_CadastroPorEmpresa()
        ' The key is company plus code, so company 2 can also have a supplier with code 1.
        NovoFornecedor(1, 1, "Distribuidora Sul", "11.111.111/0001-11")
        NovoFornecedor(1, 2, "Lubrificantes D'Oeste", "22.222.222/0001-22")
        NovoFornecedor(2, 1, "Outra Empresa", "33.333.333/0001-33")
        Dim fornecedor As New cFornecedor()
        ' The CNPJ search is limited to the company given, so the same number is not found under
        ' company 2.
        Assert.True(fornecedor.LocalizarCNPJ(1, "22.222.222/0001-22"))
        Assert.Equal("Lubrificantes D'Oeste", fornecedor.Nome)
        Assert.Equal(7S, fornecedor.CodigoConta)
        Assert.Equal(New Date(2024, 3, 5, 14, 30, 0), fornecedor.DataAlteracao)
        Assert.False(fornecedor.LocalizarCNPJ(2, "22.222.222/0001-22"))
        Assert.True(fornecedor.LocalizarNome(2, "Outra Empresa"))
        ' LocalizarPrimeiro takes no company and uses the object's Empresa, here 2 as loaded by
        ' LocalizarNome. Company 2 has one supplier, so there is no previous one.
        Assert.True(fornecedor.LocalizarPrimeiro())
        Assert.False(fornecedor.LocalizarAnterior())
        ' Setting Empresa to 1 moves navigation to company 1, whose codes are 1 and 2. The next
        ' after the first is code 2, and there is none after it.
        fornecedor.Empresa = 1
        Assert.True(fornecedor.LocalizarPrimeiro())
        Assert.True(fornecedor.LocalizarProximo())
        Assert.Equal(2S, fornecedor.Codigo)
        Assert.False(fornecedor.LocalizarProximo())
        ' Unlike LocalizarPrimeiro, LocalizarUltimo receives the company as an argument.
        Assert.True(fornecedor.LocalizarUltimo(1))
        Assert.Equal(2S, fornecedor.Codigo)
        fornecedor.Inativo = True
        fornecedor.DataAlteracao = New Date(2024, 4, 1, 8, 15, 0)
        ' Both changes are saved under company 1, code 2, which is the record loaded just before.
        Assert.True(fornecedor.Alterar(1, 2))
        Assert.True(fornecedor.LocalizarCodigo(1, 2))
        Assert.True(fornecedor.Inativo)
        Assert.Equal(New Date(2024, 4, 1, 8, 15, 0), fornecedor.DataAlteracao)
        ' The arguments go as company, then code. This removes company 2's supplier 1 and leaves
        ' company 1's, so 2 of the 3 rows remain.
        Assert.True(fornecedor.Excluir(2, 1))
        Assert.False(fornecedor.LocalizarCodigo(2, 1))
        Assert.Equal(2, fornecedor.MontaDS("SELECT * FROM Fornecedor").Tables("Fornecedor").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Fornecedor_IncluiDeOutraEmpresa()
        NovoFornecedor(1, 1, "Distribuidora Sul", "11")
        NovoFornecedor(1, 5, "Lubrificantes", "22")
        NovoFornecedor(2, 9, "Ja na destino", "33")
        ' Suppliers of company 1 are copied into company 2 with their codes and data. Code 5 keeps
        ' CGC "22", company 2 ends with its own code 9 plus the two copies, and company 1 still
        ' has its 2 rows.
        Assert.True(New cFornecedor().IncluiDeOutraEmpresa(1, 2))
        Assert.Equal(3L, Consulta(PastaDados & "sgp_data.mdb", "SELECT COUNT(*) FROM Fornecedor WHERE Empresa = 2"))
        Dim fornecedor As New cFornecedor()
        Assert.True(fornecedor.LocalizarCodigo(2, 5))
        Assert.Equal("22", fornecedor.CGC)
        Assert.Equal(2L, Consulta(PastaDados & "sgp_data.mdb", "SELECT COUNT(*) FROM Fornecedor WHERE Empresa = 1"))
        Assert.Empty(Mensagens)
        ' Copying again meets the suppliers already there: it stops and says so.
        Assert.False(New cFornecedor().IncluiDeOutraEmpresa(1, 2))
        ' The message names the code already present in company 2, supplier 1.
        Assert.Contains(Mensagens, Function(m) m.Contains("fornecedor=1"))
        ' A company with no suppliers copies nothing and succeeds.
        Assert.True(New cFornecedor().IncluiDeOutraEmpresa(7, 3))
    End Sub

    <Fact>
    Public Sub Funcionario_Cadastro()
        ' item is an array of Object, so assigning its entries to the typed properties relies on
        ' the implicit conversions allowed with Option Strict Off.
        For Each item As Object() In {New Object() {1S, "Carlos"}, New Object() {2S, "Diana"}, New Object() {3S, "Edson"}}
            Dim novo As New cFuncionario With {.Empresa = 1, .Codigo = item(0), .Nome = item(1), .Cargo = "Frentista", .SalarioBase = 1850.5D,
                .DataAdmissao = New Date(2023, 2, 1), .DataNascimento = New Date(1990, 12, 31), .ValeTransporte = True, .Periodo = 2}
            Assert.True(novo.Incluir())
        Next
        Dim funcionario As New cFuncionario()
        Assert.True(funcionario.LocalizarNome(1, "Diana"))
        Assert.Equal(2S, funcionario.Codigo)
        Assert.Equal(1850.5D, funcionario.SalarioBase)
        Assert.Equal(New Date(1990, 12, 31), funcionario.DataNascimento)
        Assert.Equal(New Date(2023, 2, 1), funcionario.DataAdmissao)
        ' A dismissal date that was never set comes back as CDate("00:00:00"). That is midnight of
        ' the first day of year 1, the same value as Date.MinValue.
        Assert.Equal(CDate("00:00:00"), funcionario.DataDemissao)
        Assert.True(funcionario.ValeTransporte)
        ' The name search is limited to the company given.
        Assert.False(funcionario.LocalizarNome(2, "Diana"))
        ' Navigation continues from the record just found, Diana (code 2), to Edson (code 3), the
        ' last of company 1.
        Assert.True(funcionario.LocalizarProximo())
        Assert.Equal("Edson", funcionario.Nome)
        Assert.False(funcionario.LocalizarProximo())
        Assert.True(funcionario.LocalizarPrimeiro())
        Assert.False(funcionario.LocalizarAnterior())
        ' LocalizarUltimo(1) lands on Edson, so the previous record is Diana again.
        Assert.True(funcionario.LocalizarUltimo(1))
        Assert.True(funcionario.LocalizarAnterior())
        Assert.Equal("Diana", funcionario.Nome)
        ' The dismissal date is set on Diana, loaded by the step back, and saved under company 1,
        ' code 2.
        funcionario.DataDemissao = New Date(2024, 6, 30)
        Assert.True(funcionario.Alterar(1, 2))
        Assert.True(funcionario.LocalizarCodigo(1, 2))
        Assert.Equal(New Date(2024, 6, 30), funcionario.DataDemissao)
        ' The arguments go as company, then code, so Carlos and Diana remain.
        Assert.True(funcionario.Excluir(1, 3))
        Assert.False(funcionario.LocalizarCodigo(1, 3))
        Assert.Equal(2, funcionario.MontaDS("SELECT * FROM Funcionario").Tables("Funcionario").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Dependente_CadastroEUltimoDependente()
        ' The key has three parts: company, employee and dependant code. Employee 5 has dependants
        ' 1 and 2, and employee 6 has dependant 1.
        For Each item As Object() In {New Object() {5S, 1S, "Ana"}, New Object() {5S, 2S, "Bruno"}, New Object() {6S, 1S, "Caio"}}
            Dim novo As New cDependente With {.Empresa = 1, .CodigoFuncionario = item(0), .CodigoDependente = item(1), .Nome = item(2),
                .DataNascimento = New Date(2015, 5, 20), .GrauDependencia = 1}
            Assert.True(novo.Incluir())
        Next
        Dim dependente As New cDependente()
        ' The highest dependant code of employee 5 is 2. Employee 7 has none, so the call returns
        ' False.
        Assert.True(dependente.LocalizarUltimoDependente(1, 5))
        Assert.Equal(2S, dependente.CodigoDependente)
        Assert.False(dependente.LocalizarUltimoDependente(1, 7))
        ' Caio is the last record of company 1, so there is no next one.
        Assert.True(dependente.LocalizarNome(1, 6, "Caio"))
        Assert.Equal(New Date(2015, 5, 20), dependente.DataNascimento)
        Assert.False(dependente.LocalizarProximo())
        dependente.CodigoFuncionario = 5
        ' Employee 5's dependants are Ana, then Bruno, and there is none before Ana.
        Assert.True(dependente.LocalizarPrimeiro())
        Assert.False(dependente.LocalizarAnterior())
        Assert.True(dependente.LocalizarProximo())
        Assert.Equal("Bruno", dependente.Nome)
        ' LocalizarUltimo(1) returns Caio, of employee 6, although the object was set to employee
        ' 5. The last record is therefore taken over the whole company.
        Assert.True(dependente.LocalizarUltimo(1))
        Assert.Equal("Caio", dependente.Nome)
        dependente.Invalido = True
        ' The arguments go as company, employee, dependant, the same order used by LocalizarCodigo
        ' and Excluir.
        Assert.True(dependente.Alterar(1, 6, 1))
        Assert.True(dependente.LocalizarCodigo(1, 6, 1))
        Assert.True(dependente.Invalido)
        Assert.True(dependente.Excluir(1, 6, 1))
        Assert.False(dependente.LocalizarCodigo(1, 6, 1))
        Assert.Equal(2, dependente.MontaDS("SELECT * FROM Dependente").Tables("Dependente").Rows.Count)
        ' A dependant without a birth date (stored as NULL) is found and read back with an empty date.
        Assert.True(New cDependente With {.Empresa = 1, .CodigoFuncionario = 6, .CodigoDependente = 2, .Nome = "Davi", .GrauDependencia = 1}.Incluir())
        Assert.True(dependente.LocalizarCodigo(1, 6, 2))
        Assert.Equal(Date.MinValue, dependente.DataNascimento)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub ProventoDesconto_Cadastro()
        ' The table has no company, so Codigo alone is the key. ProventoouDesconto holds "P" or
        ' "D" in these rows.
        For Each item As Object() In {New Object() {1S, "Horas extras", "P"}, New Object() {2S, "INSS", "D"}, New Object() {3S, "Vale", "D"}}
            Dim novo As New cTabelaProventoDesconto With {.Codigo = item(0), .Nome = item(1), .ProventoouDesconto = item(2), .Percentual = 7.5D,
                .Valor = 12.34D, .Fracao = "1/30", .BaseparaCalculo = "Salario", .Automatico = True}
            Assert.True(novo.Incluir())
        Next
        Dim provento As New cTabelaProventoDesconto()
        ' LocalizarNome takes only the name, with no company to narrow the search.
        Assert.True(provento.LocalizarNome("INSS"))
        Assert.Equal(2S, provento.Codigo)
        Assert.Equal(7.5D, provento.Percentual)
        Assert.Equal(12.34D, provento.Valor)
        Assert.Equal("D", provento.ProventoouDesconto)
        Assert.True(provento.Automatico)
        ' Records follow code order. The first is code 1, the next is INSS with code 2, and
        ' nothing follows the last, code 3.
        Assert.True(provento.LocalizarPrimeiro())
        Assert.False(provento.LocalizarAnterior())
        Assert.True(provento.LocalizarProximo())
        Assert.Equal("INSS", provento.Nome)
        Assert.True(provento.LocalizarUltimo())
        Assert.False(provento.LocalizarProximo())
        ' Valor is changed on record 3, loaded by LocalizarUltimo, and saved under that code.
        provento.Valor = 20D
        Assert.True(provento.Alterar(3))
        Assert.True(provento.LocalizarCodigo(3))
        Assert.Equal(20D, provento.Valor)
        Assert.True(provento.Excluir(3))
        Assert.False(provento.LocalizarCodigo(3))
        ' Only Tables(0) is read here, so the name given to the table does not matter to this
        ' test.
        Assert.Equal(2, provento.MontaDS("SELECT * FROM Tabela_Provento_Desconto").Tables(0).Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Premiacao_CadastroPorMes()
        For Each mes As Integer In {1, 2, 3}
            ' Each month is stored by its first day, with ValorBase equal to 1000 times the month
            ' number: 1000, 2000 and 3000.
            Dim nova As New cPremiacao With {.Empresa = 1, .MesAno = New Date(2024, mes, 1), .ValorBase = 1000D * mes, .PercentualBase1 = 10D,
                .PercentualComissao1 = 1.5D, .PercentualComissao3 = 3.25D}
            Assert.True(nova.Incluir())
        Next
        Dim premiacao As New cPremiacao()
        ' The key is company plus month. The second month's ValorBase is 1000 × 2 = 2000.
        Assert.True(premiacao.LocalizarCodigo(1, New Date(2024, 2, 1)))
        Assert.Equal(2000D, premiacao.ValorBase)
        Assert.Equal(3.25D, premiacao.PercentualComissao3)
        ' The failed search for the fifth month leaves the object on the second month. The
        ' previous record is therefore the first month, and there is none before that.
        Assert.False(premiacao.LocalizarCodigo(1, New Date(2024, 5, 1)))
        Assert.True(premiacao.LocalizarAnterior())
        Assert.Equal(New Date(2024, 1, 1), premiacao.MesAno)
        Assert.False(premiacao.LocalizarAnterior())
        ' There is no record after the last month.
        Assert.True(premiacao.LocalizarUltimo(1))
        Assert.False(premiacao.LocalizarProximo())
        ' From the first month, the next is the second.
        Assert.True(premiacao.LocalizarPrimeiro())
        Assert.True(premiacao.LocalizarProximo())
        Assert.Equal(New Date(2024, 2, 1), premiacao.MesAno)
        premiacao.ValorBase = 2500D
        ' ValorBase 2500 replaces 2000 on the second month, which is the record loaded just
        ' before.
        Assert.True(premiacao.Alterar(1, New Date(2024, 2, 1)))
        Assert.True(premiacao.LocalizarCodigo(1, New Date(2024, 2, 1)))
        Assert.Equal(2500D, premiacao.ValorBase)
        Assert.True(premiacao.Excluir(1, New Date(2024, 3, 1)))
        ' The first call removed the third month, so the second call deletes nothing and returns
        ' False.
        Assert.False(premiacao.Excluir(1, New Date(2024, 3, 1)))
        Assert.Equal(2, premiacao.MontaDS("SELECT * FROM Tabela_Premiacao").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub TabelaFolha_CadastroPorMesAno()
        ' MesAno is text made of a four-digit year and a two-digit month, and it is the whole key.
        ' Each row's Observacao1 repeats it.
        For Each mes As String In {"202401", "202402", "202403"}
            Dim nova As New CTabelaFolha With {.MesAno = mes, .SalarioMinimo = 1412D, .CestaBasica = 150.5D, .ValorInicial1 = 0D,
                .ValorFinal1 = 1412D, .Percentual1 = 7.5D, .Percentual4 = 14D, .Observacao1 = "Tabela " & mes}
            Assert.True(nova.Incluir())
        Next
        Dim folha As New CTabelaFolha()
        Assert.True(folha.LocalizarCodigo("202402"))
        Assert.Equal(1412D, folha.SalarioMinimo)
        Assert.Equal(150.5D, folha.CestaBasica)
        Assert.Equal(14D, folha.Percentual4)
        Assert.Equal("Tabela 202402", folha.Observacao1)
        ' Observacao2 was never set and comes back as an empty string, not Nothing.
        Assert.Equal("", folha.Observacao2)
        ' The failed search for the twelfth month leaves the object on the second month. The next
        ' record is therefore the third, and there is none after it.
        Assert.False(folha.LocalizarCodigo("202412"))
        Assert.True(folha.LocalizarProximo())
        Assert.Equal("202403", folha.MesAno)
        Assert.False(folha.LocalizarProximo())
        ' Navigation follows the months in order: the first is the first month, with nothing
        ' before it.
        Assert.True(folha.LocalizarPrimeiro())
        Assert.Equal("202401", folha.MesAno)
        Assert.False(folha.LocalizarAnterior())
        Assert.True(folha.LocalizarUltimo())
        ' Stepping back from the last month, the third, gives the second.
        Assert.True(folha.LocalizarAnterior())
        Assert.Equal("202402", folha.MesAno)
        folha.SalarioMinimo = 1500D
        ' The new minimum wage is saved under the month loaded just before.
        Assert.True(folha.Alterar("202402"))
        Assert.True(folha.LocalizarCodigo("202402"))
        Assert.Equal(1500D, folha.SalarioMinimo)
        ' Deleting the third month leaves 2 rows.
        Assert.True(folha.Excluir("202403"))
        Assert.False(folha.LocalizarCodigo("202403"))
        Assert.Equal(2, folha.MontaDS("SELECT * FROM Tabela_Folha").Tables(0).Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub CartaoAbastecimento_CadastroEIdentificacoes()
        ' The key is company plus card number as text. Employee 7 holds a card in each company.
        ' PosicaoRegistro becomes "ID" followed by the card number, for example "ID200".
        For Each item As Object() In {New Object() {1S, "100", 7S}, New Object() {1S, "200", 8S}, New Object() {2S, "300", 7S}}
            Dim novo As New cCartaoAbastecimento With {.Empresa = item(0), .NumeroCartao = item(1), .CodigoFuncionario = item(2), .Periodo = 1,
                .PosicaoRegistro = "ID" & item(1)}
            Assert.True(novo.Incluir())
        Next
        Dim cartao As New cCartaoAbastecimento()
        Assert.True(cartao.LocalizarNumeroCartao(1, "200"))
        Assert.Equal(8S, cartao.CodigoFuncionario)
        ' Card searches are limited to the company given.
        Assert.False(cartao.LocalizarNumeroCartao(2, "200"))
        ' Employee 7's card in company 2 is 300; card 100 of company 1 is not reached.
        Assert.True(cartao.LocalizarCodigoFuncionario(2, 7))
        Assert.Equal("300", cartao.NumeroCartao)
        Assert.False(cartao.LocalizarCodigoFuncionario(2, 8))
        ' Setting Empresa to 1 limits navigation to cards 100 and 200.
        cartao.Empresa = 1
        Assert.True(cartao.LocalizarPrimeiro())
        Assert.False(cartao.LocalizarAnterior())
        Assert.True(cartao.LocalizarProximo())
        Assert.Equal("200", cartao.NumeroCartao)
        Assert.False(cartao.LocalizarProximo())
        ' Periodo is changed on card 300, loaded by LocalizarUltimo(2), and saved under company 2.
        Assert.True(cartao.LocalizarUltimo(2))
        cartao.Periodo = 3
        Assert.True(cartao.Alterar(2, "300"))
        Assert.True(cartao.LocalizarNumeroCartao(2, "300"))
        Assert.Equal(3S, cartao.Periodo)
        ' ExcluirTodosIdentFid clears Posicao do Registro on the cards of the company without
        ' removing the cards. Company 1's values come back empty, company 2 keeps "ID300", and
        ' both company 1 cards are among the 2 rows counted later.
        Assert.True(cartao.ExcluirTodosIdentFid(1))
        Assert.Equal("", Consulta(PastaDados & "sgp_data.mdb", "SELECT GROUP_CONCAT([Posicao do Registro], '') FROM CartaoAbastecimento WHERE Empresa = 1"))
        Assert.Equal("ID300", Consulta(PastaDados & "sgp_data.mdb", "SELECT [Posicao do Registro] FROM CartaoAbastecimento WHERE Empresa = 2"))
        Assert.True(cartao.Excluir(2, "300"))
        Assert.False(cartao.LocalizarNumeroCartao(2, "300"))
        Assert.Equal(2, cartao.MontaDS("SELECT * FROM CartaoAbastecimento").Tables(0).Rows.Count)
        ' Company 2 has no card left once card 300 is deleted, so there is nothing to clear and
        ' the call returns False.
        Assert.False(cartao.ExcluirTodosIdentFid(2))
    End Sub

End Class
