' Cash desk registers: cComposicaoCaixa, cGrupoTipoMovimentoCaixa, cMovimentoObservacao and
' cIntegracaoCaixa; cashier shortages (cMovimentoFaltaCaixa) and their write-offs (cBaixaFaltaCaixa).
Public Class CaixaCadastrosTests
    Inherits BaseCaixa

    ''' <summary>
    ''' The register is checked through a full cycle: three inserts, a walk in both directions, one
    ''' change, one deletion and a final row count.
    ''' </summary>
    <Fact>
    Public Sub ComposicaoCaixa_CadastroCompleto()
        ' Each item's Codigo is also used as its Ordem on the next line, so code order and Ordem
        ' agree and the browse expectations below hold whichever of the two the browse follows.
        For Each item In {New With {.Codigo = 1S, .Nome = "Dinheiro"}, New With {.Codigo = 2S, .Nome = "Cheque"}, New With {.Codigo = 3S, .Nome = "Moedas"}}
            Dim nova As New cComposicaoCaixa With {.Codigo = item.Codigo, .Nome = item.Nome, .Ordem = item.Codigo, .Configuracao = "N", .Ativo = True}
            Assert.True(nova.Incluir())
        Next
        Dim composicao As New cComposicaoCaixa()
        Assert.True(composicao.LocalizarNome("Cheque"))
        Assert.Equal(CShort(2), composicao.Codigo)
        ' On the first row (code 1) there is no earlier row, so LocalizarAnterior must return
        ' False; the next step must land on Cheque, code 2.
        Assert.True(composicao.LocalizarPrimeiro())
        Assert.False(composicao.LocalizarAnterior())
        Assert.True(composicao.LocalizarProximo())
        Assert.Equal("Cheque", composicao.Nome)
        ' On the last row (code 3) LocalizarProximo must return False, and one step back puts the
        ' cursor on code 2 again, the row that Alterar(2) then changes.
        Assert.True(composicao.LocalizarUltimo())
        Assert.False(composicao.LocalizarProximo())
        Assert.True(composicao.LocalizarAnterior())
        composicao.Ativo = False
        ' Alterar takes the key of the row to change, so the in-memory Ativo = False is written to
        ' code 2 and must read back False on the next lookup.
        Assert.True(composicao.Alterar(2))
        Assert.True(composicao.LocalizarCodigo(2))
        Assert.False(composicao.Ativo)
        ' After deleting code 2, codes 1 and 3 remain, hence the count of 2; the table is fetched
        ' by name, so MontaDS must name it Composicao_Caixa.
        Assert.True(composicao.Excluir(2))
        Assert.False(composicao.LocalizarCodigo(2))
        Assert.Equal(2, composicao.MontaDS("SELECT * FROM Composicao_Caixa").Tables("Composicao_Caixa").Rows.Count)
        ' Mensagens comes from the base class and must stay empty, since no step in this cycle is
        ' expected to report an error.
        Assert.Empty(Mensagens)
    End Sub

    ''' <summary>
    ''' The pairs (type, group) are (1,5), (2,3) and (2,4), and the browse must cross from type 1 to
    ''' type 2 and back again.
    ''' </summary>
    <Fact>
    Public Sub GrupoTipoMovimento_CadastroEPassagemDeUmTipoAoOutro()
        For Each par As Short() In {New Short() {1, 5}, New Short() {2, 3}, New Short() {2, 4}}
            Dim novo As New cGrupoTipoMovimentoCaixa With {.TipoMovimento = par(0), .CodigoGrupo = par(1)}
            Assert.True(novo.Incluir())
        Next
        Dim grupo As New cGrupoTipoMovimentoCaixa()
        ' The first row is (1,5) although group 5 is larger than groups 3 and 4, so the browse
        ' orders by movement type first and by group second.
        Assert.True(grupo.LocalizarPrimeiro())
        Assert.Equal(CShort(5), grupo.CodigoGrupo)
        Assert.False(grupo.LocalizarAnterior())
        Assert.True(grupo.LocalizarProximo())
        Assert.Equal(CShort(2), grupo.TipoMovimento)
        Assert.Equal(CShort(3), grupo.CodigoGrupo)
        ' This step reaches (2,4), the last row, so a further step forward fails; two steps back
        ' then return to (1,5).
        Assert.True(grupo.LocalizarProximo())
        Assert.False(grupo.LocalizarProximo())
        Assert.True(grupo.LocalizarAnterior())
        Assert.True(grupo.LocalizarAnterior())
        Assert.Equal(CShort(1), grupo.TipoMovimento)
        Assert.True(grupo.LocalizarUltimo())
        Assert.Equal(CShort(4), grupo.CodigoGrupo)
        ' Alterar(2, 4) receives the old key while CodigoGrupo holds the new one, so the key
        ' itself changes: afterwards (2,6) exists and (2,4) does not.
        grupo.CodigoGrupo = 6
        Assert.True(grupo.Alterar(2, 4))
        Assert.True(grupo.LocalizarCodigo(2, 6))
        Assert.False(grupo.LocalizarCodigo(2, 4))
        ' The second Excluir of the same key returns False because the row is gone, which leaves
        ' (1,5) and (2,3) as the 2 rows counted.
        Assert.True(grupo.Excluir(2, 6))
        Assert.False(grupo.Excluir(2, 6))
        Assert.Equal(2, grupo.MontaDS("SELECT * FROM GrupoTipoMovimentoCaixa").Tables(0).Rows.Count)
        ' More than 99 groups of one type: the browse still finds its neighbours.
        For vGrupo As Short = 1 To 105
            ' This adds groups 1 to 105 under type 3. The lookups below test both ends of that
            ' range: (3,3) must step back to (3,2), and (3,103) must step on to (3,104).
            Assert.True(New cGrupoTipoMovimentoCaixa With {.TipoMovimento = 3, .CodigoGrupo = vGrupo}.Incluir())
        Next
        Assert.True(grupo.LocalizarCodigo(3, 3))
        Assert.True(grupo.LocalizarAnterior())
        Assert.Equal(CShort(2), grupo.CodigoGrupo)
        Assert.True(grupo.LocalizarCodigo(3, 103))
        Assert.True(grupo.LocalizarProximo())
        Assert.Equal(CShort(104), grupo.CodigoGrupo)
    End Sub

    ''' <summary>
    ''' Observations are keyed by company, observation type and product. The cursor is scoped to
    ''' company 1 and type 1, and the type-2 row must never appear while browsing.
    ''' </summary>
    <Fact>
    Public Sub Observacao_CadastroPorTipo()
        For Each item In {New With {.Tipo = 1S, .Produto = 5, .Texto = "A"}, New With {.Tipo = 1S, .Produto = 8, .Texto = "B'C"},
                          New With {.Tipo = 1S, .Produto = 12, .Texto = "D"}, New With {.Tipo = 2S, .Produto = 3, .Texto = "E"}}
            Dim nova As New cMovimentoObservacao With {.Empresa = 1, .TipoObservacao = item.Tipo, .CodigoProduto = item.Produto, .Observacao = item.Texto}
            Assert.True(nova.Incluir())
        Next
        ' With company 1 and type 1 set, the walk covers products 5, 8 and 12 only. The third step
        ' forward therefore fails instead of reaching product 3 of type 2.
        Dim observacao As New cMovimentoObservacao With {.Empresa = 1, .TipoObservacao = 1}
        Assert.True(observacao.LocalizarPrimeiro())
        Assert.False(observacao.LocalizarAnterior())
        Assert.True(observacao.LocalizarProximo())
        Assert.Equal("B'C", observacao.Observacao)
        Assert.True(observacao.LocalizarProximo())
        Assert.False(observacao.LocalizarProximo())
        Assert.True(observacao.LocalizarAnterior())
        Assert.Equal(8, observacao.CodigoProduto)
        ' LocalizarUltimo takes company and type explicitly, and the last type-1 product is 12.
        Assert.True(observacao.LocalizarUltimo(1, 1))
        Assert.Equal(12, observacao.CodigoProduto)
        ' The key order is company, type, product, so (1, 2, 3) is the only type-2 row; its text
        ' is changed from E to F.
        Assert.True(observacao.LocalizarCodigo(1, 2, 3))
        observacao.Observacao = "F"
        Assert.True(observacao.Alterar(1, 2, 3))
        Assert.True(observacao.LocalizarCodigo(1, 2, 3))
        Assert.Equal("F", observacao.Observacao)
        ' Deleting that row leaves the three type-1 rows, which is the count checked on the next
        ' line.
        Assert.True(observacao.Excluir(1, 2, 3))
        Assert.False(observacao.LocalizarCodigo(1, 2, 3))
        Assert.Equal(3, observacao.MontaDS("SELECT * FROM MovimentoObservacao").Tables(0).Rows.Count)
        ' No Observacao is set here, and the lookup expects it to read back as Nothing rather than
        ' as an empty string.
        Assert.True(New cMovimentoObservacao With {.Empresa = 1, .TipoObservacao = 3, .CodigoProduto = 4}.Incluir())
        Assert.True(observacao.LocalizarCodigo(1, 3, 4))
        Assert.Null(observacao.Observacao)
    End Sub

    ''' <summary>
    ''' Integration rows are kept per company and name. They are browsed in name order, and
    ''' IncluiDeOutraEmpresa copies one company's rows into another.
    ''' </summary>
    <Fact>
    Public Sub Integracao_CadastroECopiaDeOutraEmpresa()
        For Each nome In {"Cheque", "Cartao", "Dinheiro"}
            ' ContaCredito is "2" followed by the name's length, for example "26" for Cheque and
            ' "28" for Dinheiro; only ContaDebito is checked later.
            Dim nova As New cIntegracaoCaixa With {.Empresa = 1, .NomeIntegracao = nome, .ContaDebito = "1101", .ContaCredito = "2" & nome.Length, .HistoricoPadrao = 4}
            Assert.True(nova.Incluir())
        Next
        Dim integracao As New cIntegracaoCaixa With {.Empresa = 1}
        ' The rows were inserted as Cheque, Cartao, Dinheiro, yet Cartao comes first, so the
        ' browse follows the name.
        Assert.True(integracao.LocalizarPrimeiro())
        Assert.Equal("Cartao", integracao.NomeIntegracao)
        Assert.False(integracao.LocalizarAnterior())
        Assert.True(integracao.LocalizarProximo())
        Assert.Equal("Cheque", integracao.NomeIntegracao)
        Assert.True(integracao.LocalizarUltimo(1))
        Assert.False(integracao.LocalizarProximo())
        Assert.True(integracao.LocalizarAnterior())
        integracao.ContaDebito = "1102"
        ' Alterar is keyed by company and name. The new debit account 1102 is what the copy to
        ' company 2 must carry over.
        Assert.True(integracao.Alterar(1, "Cheque"))
        Assert.True(integracao.LocalizarNome(1, "Cheque"))
        Assert.Equal("1102", integracao.ContaDebito)
        Assert.False(integracao.LocalizarNome(1, "Vale"))
        ' Copying company 1 into company 2 must create three rows, with Cheque keeping 1102; the
        ' test expects Sql to return COUNT(*) as a Long, hence 3L.
        Assert.True(integracao.IncluiDeOutraEmpresa(1, 2))
        Assert.Equal(3L, Sql("SELECT COUNT(*) FROM Integracao_Caixa WHERE Empresa = 2"))
        Assert.Equal("1102", Sql("SELECT [Conta Debito] FROM Integracao_Caixa WHERE Empresa = 2 AND [Nome da Integracao] = 'Cheque'"))
        Assert.Empty(Mensagens)
        ' Copying from company 5, which has no rows, still returns True. Copying into company 2 a
        ' second time returns False because the rows already exist, and a message must name
        ' Cartao.
        Assert.True(integracao.IncluiDeOutraEmpresa(5, 6))
        Assert.False(integracao.IncluiDeOutraEmpresa(1, 2))
        Assert.Contains(Mensagens, Function(m) m.Contains("Cartao"))
        ' Deleting Cartao from company 2 leaves 3 + 2 = 5 rows across both companies; repeating
        ' the delete returns False.
        Assert.True(integracao.Excluir(2, "Cartao"))
        Assert.False(integracao.Excluir(2, "Cartao"))
        Assert.Equal(5, integracao.MontaDS("SELECT * FROM Integracao_Caixa").Tables(0).Rows.Count)
    End Sub

    ''' <summary>
    ''' Every shortage gets company 1, period "1", type "F" and order 1, so in these tests only the
    ''' employee and the date tell rows apart.
    ''' </summary>
    Private Shared Sub NovaFalta(ByVal pFuncionario As Short, ByVal pData As Date, ByVal pValor As Decimal)
        Dim falta As New cMovimentoFaltaCaixa With {.Empresa = 1, .CodigoFuncionario = pFuncionario, .Data = pData, .Periodo = "1", .TipoMovimento = "F",
                                                    .Ordem = 1, .Valor = pValor, .Observacao = "", .NumeroIlha = 1}
        Assert.True(falta.Incluir())
    End Sub

    ''' <summary>
    ''' The test covers employee month totals, browsing grouped by employee, and finding
    ''' neighbouring employees after many rows of one employee.
    ''' </summary>
    <Fact>
    Public Sub FaltaCaixa_CadastroPorFuncionarioETotalDoMes()
        NovaFalta(7, Dia, 10D)
        NovaFalta(7, #1/20/2024#, 5D)
        NovaFalta(7, #2/1/2024#, 3D)
        NovaFalta(8, #1/15/2024#, 4D)
        Dim falta As New cMovimentoFaltaCaixa With {.Empresa = 1}
        ' The January 2024 total for employee 7 is Dia's 10 plus the 1/20 row's 5, which gives 15
        ' and leaves out February's 3. The test therefore expects Dia to fall in January 2024;
        ' another year or employee gives 0.
        Assert.Equal(15D, falta.TotalFuncionario(1, 7, #1/5/2024#))
        Assert.Equal(0D, falta.TotalFuncionario(1, 7, #1/5/2023#))
        Assert.Equal(0D, falta.TotalFuncionario(1, 9, #1/5/2024#))
        Assert.True(falta.LocalizarPrimeiroFuncionario(1, 7))
        Assert.Equal(Dia, falta.Data)
        Assert.True(falta.LocalizarUltimoFuncionario(1, 7))
        Assert.Equal(#2/1/2024#, falta.Data)
        ' The failed lookup for employee 9 must leave the cursor on employee 7's February row,
        ' since the next step forward is expected to reach employee 8.
        Assert.False(falta.LocalizarUltimoFuncionario(1, 9))
        Assert.True(falta.LocalizarProximo())
        Assert.Equal(CShort(8), falta.CodigoFuncionario)
        ' Employee 8's row is the last one overall, and stepping back returns to employee 7's
        ' February row, value 3.
        Assert.False(falta.LocalizarProximo())
        Assert.True(falta.LocalizarAnterior())
        Assert.Equal(3D, falta.Valor)
        Assert.True(falta.LocalizarPrimeiro())
        Assert.False(falta.LocalizarAnterior())
        ' LocalizarUltimo(1) reaches employee 8's 1/15 row, whose value is then changed to 6
        ' through the full six-part key.
        Assert.True(falta.LocalizarUltimo(1))
        falta.Valor = 6D
        Assert.True(falta.Alterar(1, 8, #1/15/2024#, "1", "F", 1))
        Assert.True(falta.LocalizarCodigo(1, 8, #1/15/2024#, "1", "F", 1))
        Assert.Equal(6D, falta.Valor)
        Assert.True(falta.Excluir(1, 8, #1/15/2024#, "1", "F", 1))
        Assert.False(falta.LocalizarCodigo(1, 8, #1/15/2024#, "1", "F", 1))
        ' Deleting employee 8's row leaves employee 7's three rows.
        Assert.Equal(3, falta.MontaDS("SELECT * FROM Movimento_Falta_Caixa").Tables(0).Rows.Count)
        ' More than 55 rows of one employee: the browse still finds its neighbours.
        For i As Integer = 0 To 59
            ' This adds 60 daily rows for employee 7 from 3/1/2024, and then one row each for
            ' employees 6 and 8 on either side of that run.
            NovaFalta(7, #3/1/2024#.AddDays(i), 1D)
        Next
        NovaFalta(6, #1/15/2024#, 2D)
        NovaFalta(8, #1/15/2024#, 4D)
        ' With 63 rows of employee 7, the step forward from its last row must still reach employee
        ' 8, and the step back from its first row must reach employee 6.
        Assert.True(falta.LocalizarUltimoFuncionario(1, 7))
        Assert.True(falta.LocalizarProximo())
        Assert.Equal(CShort(8), falta.CodigoFuncionario)
        Assert.True(falta.LocalizarPrimeiroFuncionario(1, 7))
        Assert.True(falta.LocalizarAnterior())
        Assert.Equal(CShort(6), falta.CodigoFuncionario)
        Assert.Equal("", Logs())
    End Sub

    Private Shared Sub NovaBaixa(ByVal pFuncionario As Short, ByVal pData As Date, ByVal pDataBaixa As Date)
        Dim baixa As New cBaixaFaltaCaixa With {.Empresa = 1, .CodigoFuncionario = pFuncionario, .Data = pData, .Periodo = "1", .TipoMovimento = "F",
                                                .Ordem = 1, .Valor = pFuncionario, .Observacao = "", .NumeroIlha = 1, .DataBaixa = pDataBaixa}
        Assert.True(baixa.Incluir())
    End Sub

    ''' <summary>
    ''' Write-offs are browsed by write-off date and then by employee: Dia/7 and 1/15/8 share 2/5,
    ''' and 1/20/7 falls on 2/10.
    ''' </summary>
    <Fact>
    Public Sub BaixaFalta_CadastroPorDataDaBaixaEFuncionario()
        NovaBaixa(7, Dia, #2/5/2024#)
        NovaBaixa(8, #1/15/2024#, #2/5/2024#)
        NovaBaixa(7, #1/20/2024#, #2/10/2024#)
        Dim baixa As New cBaixaFaltaCaixa With {.Empresa = 1}
        ' The first row is employee 7 on Dia, ahead of employee 8 on the same write-off date; two
        ' steps forward reach the 2/10 row.
        Assert.True(baixa.LocalizarPrimeiro())
        Assert.Equal(Dia, baixa.Data)
        Assert.False(baixa.LocalizarAnterior())
        Assert.True(baixa.LocalizarProximo())
        Assert.Equal(CShort(8), baixa.CodigoFuncionario)
        Assert.True(baixa.LocalizarProximo())
        Assert.Equal(#2/10/2024#, baixa.DataBaixa)
        Assert.False(baixa.LocalizarProximo())
        Assert.True(baixa.LocalizarAnterior())
        Assert.Equal(8D, baixa.Valor)
        Assert.True(baixa.LocalizarAnterior())
        Assert.Equal(Dia, baixa.Data)
        ' The last row is 1/20/7, written off on 2/10, and it receives the observation.
        Assert.True(baixa.LocalizarUltimo(1))
        baixa.Observacao = "Descontado"
        Assert.True(baixa.Alterar(1, 7, #1/20/2024#, "1", "F", 1))
        Assert.True(baixa.LocalizarCodigo(1, 7, #1/20/2024#, "1", "F", 1))
        Assert.Equal("Descontado", baixa.Observacao)
        ' The period is part of the key, so "2" in place of "1" finds nothing.
        Assert.False(baixa.LocalizarCodigo(1, 7, #1/20/2024#, "2", "F", 1))
        Assert.True(baixa.Excluir(1, 7, #1/20/2024#, "1", "F", 1))
        Assert.Equal(2, baixa.MontaDS("SELECT * FROM BaixaFaltaCaixa").Tables(0).Rows.Count)
        Assert.Equal("", Logs())
        Assert.False(baixa.Excluir(1, 7, #1/20/2024#, "1", "F", 1))
        Assert.Contains("Excluir - Erro ao excluir registro", Logs())
        ' Both rows of employee 9 share write-off date 3/1 and differ only by shortage date, so
        ' 1/10 must come before 1/12.
        NovaBaixa(9, #1/10/2024#, #3/1/2024#)   ' same write-off date and employee
        NovaBaixa(9, #1/12/2024#, #3/1/2024#)
        Assert.True(baixa.LocalizarUltimo(1))
        Assert.Equal(#1/12/2024#, baixa.Data)
        Assert.True(baixa.LocalizarAnterior())
        Assert.Equal(#1/10/2024#, baixa.Data)
        Assert.True(baixa.LocalizarProximo())
        Assert.Equal(#1/12/2024#, baixa.Data)
        For i As Integer = 1 To 60   ' more than 55 write-offs on one date
            ' AddDays(1) to AddDays(60) give shortage dates from 1/1/2024 to 2/29/2024, all
            ' written off on 4/1/2024.
            NovaBaixa(20, #12/31/2023#.AddDays(i), #4/1/2024#)
        Next
        ' Neighbours are checked deep inside the date group (day 57 to day 58) and near its start
        ' (day 3 back to day 2).
        Assert.True(baixa.LocalizarCodigo(1, 20, #12/31/2023#.AddDays(57), "1", "F", 1))
        Assert.True(baixa.LocalizarProximo())
        Assert.Equal(#12/31/2023#.AddDays(58), baixa.Data)
        Assert.True(baixa.LocalizarCodigo(1, 20, #12/31/2023#.AddDays(3), "1", "F", 1))
        Assert.True(baixa.LocalizarAnterior())
        Assert.Equal(#12/31/2023#.AddDays(2), baixa.Data)
        NovaBaixa(10, #1/5/2024#, Date.MinValue)   ' no write-off date: stored as Null
        ' The missing write-off date must read back as Date.MinValue.
        Assert.True(baixa.LocalizarCodigo(1, 10, #1/5/2024#, "1", "F", 1))
        Assert.Equal(Date.MinValue, baixa.DataBaixa)
    End Sub

End Class
