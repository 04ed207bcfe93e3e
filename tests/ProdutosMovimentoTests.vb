' Products and stock, movements: purchase invoices and items, internal transfers, product locations,
' purchase orders, lubricant and convenience-store sales.
Public Class ProdutosMovimentoTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' Runs SQL on the data file directly, without the classes under test. Callers use it to change
    ''' rows and to read single values.
    ''' </summary>
    Private Function Banco(ByVal pSQL As String) As Object
        Return Consulta(PastaDados & "sgp_data.mdb", pSQL)
    End Function

    ''' <summary>
    ''' Runs once for each mode named in InlineData.
    ''' </summary>
    <Theory>
    <InlineData("ACCESS")>
    <InlineData("SQLSERVER")>
    Public Sub EntradaProdutoCabecalho_CadastroENfFornecedor(ByVal pGerenciador As String)
        ' Called before any object reaches the database.
        AbreModo(pGerenciador)
        ' Each array holds a date, a document number and a supplier. Numbers are text, so "050"
        ' keeps its leading zero.
        For Each nota As String() In {New String() {"02/03/2024", "100", "7"}, New String() {"01/03/2024", "200", "7"}, New String() {"02/03/2024", "050", "8"}}
            Assert.True(New cEntradaProdutoCabecalho With {.Empresa = 1, .DataEntrada = CDate(nota(0)), .NumeroDocumento = nota(1), .CodigoFornecedor = CShort(nota(2)),
                        .TipoEntrada = "1", .TotalNota = 150.75D, .DataDigitacao = CDate(nota(0)), .Observacao = "", .CFOP = "1102", .Modelo = "55", .Serie = "1",
                        .ChaveAcessoNFe = "", .FormaPagamento = "", .TipoFrete = "", .ValorICMS = 12.34D, .IncidePisCofins = True}.Incluir())
        Next
        Dim nota1 As New cEntradaProdutoCabecalho With {.Empresa = 1}
        ' The count comes back as a Short: 2 for supplier 7 and 0 for supplier 9.
        Assert.Equal(CShort(2), nota1.ExisteNfFornecedor(1, 7))
        Assert.Equal(CShort(0), nota1.ExisteNfFornecedor(1, 9))
        ' Headers browse by entry date, then number as text: 01/03 "200", then 02/03 "050" before
        ' "100", since "0" sorts before "1".
        Assert.True(nota1.LocalizarPrimeiro())
        Assert.Equal("200", nota1.NumeroDocumento)
        Assert.True(nota1.LocalizarProximo())
        Assert.Equal("050", nota1.NumeroDocumento)
        Assert.True(nota1.LocalizarProximo())
        Assert.Equal("100", nota1.NumeroDocumento)
        Assert.False(nota1.LocalizarProximo())
        ' Stepping back from "100" reaches "050", and its PIS/COFINS flag and ICMS read back as
        ' saved.
        Assert.True(nota1.LocalizarAnterior())
        Assert.Equal("050", nota1.NumeroDocumento)
        Assert.True(nota1.IncidePisCofins)
        Assert.Equal(12.34D, nota1.ValorICMS)
        nota1.TotalNota = 99.9D   ' Alterar keeps the flag in both modes
        ' The date and number passed in select the row to rewrite.
        Assert.True(nota1.Alterar(1, #3/2/2024#, "050"))
        Assert.True(nota1.LocalizarUltimo(1))
        Assert.Equal("100", nota1.NumeroDocumento)
        ' Reading "050" back shows the new total 99.9 with the flag still set.
        Assert.True(nota1.LocalizarCodigo(1, #3/2/2024#, "050"))
        Assert.Equal(99.9D, nota1.TotalNota)
        Assert.True(nota1.IncidePisCofins)
        Assert.True(nota1.Excluir(1, #3/2/2024#, "050"))
        Assert.False(nota1.LocalizarCodigo(1, #3/2/2024#, "050"))
        ' After "050" is deleted, "200" and "100" remain.
        Assert.Equal(2, nota1.MontaDS("SELECT * FROM EntradaProdutoCabecalho").Tables(0).Rows.Count)
        ' N10 to N44 all have two digits, so their text order matches their numeric order.
        For i As Integer = 10 To 44   ' more than 30 notes on one day
            Assert.True(New cEntradaProdutoCabecalho With {.Empresa = 1, .DataEntrada = #3/5/2024#, .NumeroDocumento = "N" & i, .DataDigitacao = #3/5/2024#}.Incluir())
        Next
        Assert.True(nota1.LocalizarCodigo(1, #3/5/2024#, "N42"))
        Assert.True(nota1.LocalizarProximo())
        Assert.Equal("N43", nota1.NumeroDocumento)
        Assert.True(nota1.LocalizarCodigo(1, #3/5/2024#, "N12"))
        Assert.True(nota1.LocalizarAnterior())
        Assert.Equal("N11", nota1.NumeroDocumento)
        Assert.True(New cEntradaProdutoCabecalho With {.Empresa = 1, .DataEntrada = #3/6/2024#, .NumeroDocumento = "N99", .CodigoUsuario = 5, .Observacao = "Sem digitacao"}.Incluir())
        Assert.True(nota1.LocalizarCodigo(1, #3/6/2024#, "N99"))   ' Data da Digitacao stored as Null
        ' A Null typing date reads back as Date.MinValue while the user and remark still load.
        Assert.Equal(Date.MinValue, nota1.DataDigitacao)
        Assert.Equal(CShort(5), nota1.CodigoUsuario)
        Assert.Equal("Sem digitacao", nota1.Observacao)
        Assert.Empty(Mensagens)
    End Sub

    ''' <summary>
    ''' Each item gets cost 2.5, order 1 and empty text fields; only the date, product, document,
    ''' type and quantity vary.
    ''' </summary>
    Private Shared Sub NovaEntrada(ByVal pData As Date, ByVal pProduto As Integer, ByVal pDocumento As String, ByVal pTipo As String, ByVal pQuantidade As Decimal)
        Assert.True(New cEntradaProduto With {.Empresa = 1, .DataEntrada = pData, .CodigoProduto = pProduto, .NumeroDocumento = pDocumento, .TipoEntrada = pTipo,
                    .Quantidade = pQuantidade, .PrecoCusto = 2.5D, .DataDigitacao = pData, .Observacao = "", .CFOP = "", .Modelo = "", .Serie = "", .Ordem = 1}.Incluir())
    End Sub

    <Fact>
    Public Sub EntradaProduto_TotaisEExclusao()
        NovaEntrada(#3/1/2024#, 10, "A", "1", 5D)
        NovaEntrada(#3/1/2024#, 20, "A", "1", 7D)
        NovaEntrada(#3/2/2024#, 10, "B", "2", 2.5D)
        NovaEntrada(#3/3/2024#, 10, "INV", "3", 100D)
        NovaEntrada(#3/5/2024#, 10, "C", "1", 1D)
        ' Product and document in key order: both items of 01/03 are visited, each way
        Dim chaves() As String = {"10A", "20A", "10B", "10INV", "10C"}
        ' Empresa is set here because LocalizarPrimeiro takes no company.
        Dim entrada As New cEntradaProduto With {.Empresa = 1}
        ' Items run by date, then product, then document, so both items of 01/03 precede the 02/03
        ' one.
        Assert.True(entrada.LocalizarPrimeiro())
        For i As Integer = 0 To 4
            If i > 0 Then Assert.True(entrada.LocalizarProximo())
            Assert.Equal(chaves(i), entrada.CodigoProduto & entrada.NumeroDocumento)
        Next
        Assert.False(entrada.LocalizarProximo())
        Assert.True(entrada.LocalizarUltimo(1))
        For i As Integer = 4 To 0 Step -1
            If i < 4 Then Assert.True(entrada.LocalizarAnterior())
            Assert.Equal(chaves(i), entrada.CodigoProduto & entrada.NumeroDocumento)
        Next
        Assert.False(entrada.LocalizarAnterior())
        ' For product 10 between 01/03 and 04/03 the total is 5 + 2.5 = 7.5. The type-"3" 100 and
        ' the 05/03 item are left out. Document "A" narrows it to 5 and type 2 to 2.5.
        Assert.Equal(7.5D, entrada.TotalQtdData(1, #3/1/2024#, #3/4/2024#, 10, "", 0))
        Assert.Equal(5D, entrada.TotalQtdData(1, #3/1/2024#, #3/4/2024#, 10, "A", 0))
        Assert.Equal(2.5D, entrada.TotalQtdData(1, #3/1/2024#, #3/4/2024#, 10, "", 2))
        Assert.Equal(0D, entrada.TotalQtdData(1, #4/1/2024#, #4/30/2024#, 10, "", 0))
        ' Only the type-"3" item of the given date counts: 100 on 03/03 and 0 on 01/03.
        Assert.Equal(100D, entrada.TotalQtdInventario(1, #3/3/2024#, 10))
        Assert.Equal(0D, entrada.TotalQtdInventario(1, #3/1/2024#, 10))
        Assert.True(entrada.ExisteProduto(1, 20))
        Assert.False(entrada.ExisteProduto(1, 99))
        Assert.True(entrada.LocalizarCodigo(1, #3/2/2024#, 10, "B"))
        Assert.Equal(2.5D, entrada.Quantidade)
        entrada.Quantidade = 3D
        Assert.True(entrada.Alterar(1, #3/2/2024#, 10, "B"))
        Assert.True(entrada.Excluir(1, #3/3/2024#, 10, "INV"))
        ' Every item of document A on 01/03 is deleted, products 10 and 20 alike. The repeat
        ' returns False, and product 20 then has no entries.
        Assert.True(entrada.ExcluirDataDocumento(1, #3/1/2024#, "A"))
        Assert.False(entrada.ExcluirDataDocumento(1, #3/1/2024#, "A"))
        Assert.False(entrada.ExisteProduto(1, 20))
        ' With A and INV gone, the first row is B with its new quantity 3.
        Assert.True(entrada.LocalizarPrimeiro())
        Assert.Equal(3D, entrada.Quantidade)
        ' Only items B and C remain.
        Assert.Equal(2, entrada.MontaDS("SELECT * FROM Entrada_Produto").Tables(0).Rows.Count)
        Assert.True(New cEntradaProduto With {.Empresa = 1, .DataEntrada = #3/6/2024#, .CodigoProduto = 30, .NumeroDocumento = "D", .TipoEntrada = "1",
                    .Quantidade = 4D, .Observacao = "Sem digitacao", .CodigoUsuario = 5, .CFOP = "", .Modelo = "", .Serie = "", .Ordem = 2}.Incluir())
        Assert.True(entrada.LocalizarCodigo(1, #3/6/2024#, 30, "D"))   ' Data da Digitacao stored as Null
        Assert.Equal(Date.MinValue, entrada.DataDigitacao)
        Assert.Equal("Sem digitacao", entrada.Observacao)
        Assert.Equal(CShort(5), entrada.CodigoUsuario)
        Assert.Equal(CShort(2), entrada.Ordem)
        Assert.Empty(Mensagens)
        ' A row whose remark is NULL is not reported as read: the error is shown and the look-up fails.
        Banco("UPDATE Entrada_Produto SET Observacao = NULL WHERE [Numero do Documento] = 'D'")
        ' The row that loaded a moment ago now fails, and exactly one message is collected.
        Assert.False(entrada.LocalizarCodigo(1, #3/6/2024#, 30, "D"))
        Assert.Single(Mensagens)
    End Sub

    ''' <summary>
    ''' Each transfer uses period 1, island 1, entry sub-stock 1 and exit sub-stock 2; only the
    ''' date, employee, product and quantity vary.
    ''' </summary>
    Private Shared Sub NovaTransferencia(ByVal pData As Date, ByVal pFuncionario As Short, ByVal pProduto As Integer, ByVal pQuantidade As Decimal)
        Assert.True(New cTransferenciaInternaEstoque With {.Empresa = 1, .Data = pData, .Periodo = 1, .NumeroIlha = 1, .CodigoSubEstoqueEntrada = 1,
                    .CodigoProduto = pProduto, .CodigoFuncionario = pFuncionario, .CodigoSubEstoqueSaida = 2, .Quantidade = pQuantidade, .Transferido = True}.Incluir())
    End Sub

    <Fact>
    Public Sub TransferenciaInterna_NavegaEntreMaisDeCemNoMesmoDia()
        For produto As Integer = 1 To 102
            NovaTransferencia(#3/1/2024#, 1, produto, 1D)
        Next
        Dim transferencia As New cTransferenciaInternaEstoque()
        ' Product 101 leads to 102 and product 2 steps back to 1, among 102 rows of one day.
        Assert.True(transferencia.LocalizarCodigo(1, #3/1/2024#, 1, 1, 1, 101, 1))
        Assert.True(transferencia.LocalizarProximo())
        Assert.Equal(102, transferencia.CodigoProduto)
        Assert.True(transferencia.LocalizarCodigo(1, #3/1/2024#, 1, 1, 1, 2, 1))
        Assert.True(transferencia.LocalizarAnterior())
        Assert.Equal(1, transferencia.CodigoProduto)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub TransferenciaInterna_NavegaPorGrupoEExclui()
        NovaTransferencia(#3/1/2024#, 1, 10, 5D)
        NovaTransferencia(#3/1/2024#, 1, 20, 3D)
        NovaTransferencia(#3/1/2024#, 2, 10, 1D)
        NovaTransferencia(#3/2/2024#, 1, 30, 4D)
        Dim transferencia As New cTransferenciaInternaEstoque()
        ' LocalizarProximoPerData moves a group at a time. From employee 1's product 10 it skips
        ' product 20 and lands on employee 2 of 01/03, then on 02/03, then fails.
        Assert.True(transferencia.LocalizarCodigo(1, #3/1/2024#, 1, 1, 1, 10, 1))
        Assert.True(transferencia.LocalizarProximoPerData())
        Assert.Equal(CShort(2), transferencia.CodigoFuncionario)
        Assert.True(transferencia.LocalizarProximoPerData())
        Assert.Equal(30, transferencia.CodigoProduto)
        Assert.False(transferencia.LocalizarProximoPerData())
        ' Going back, employee 1's group is entered at its last row, product 20.
        Assert.True(transferencia.LocalizarAnteriorPerData())
        Assert.Equal(CShort(2), transferencia.CodigoFuncionario)
        Assert.True(transferencia.LocalizarAnteriorPerData())
        Assert.Equal(20, transferencia.CodigoProduto)
        Assert.False(transferencia.LocalizarAnteriorPerData())
        ' LocalizarAnterior and LocalizarProximo move one row at a time within a group.
        Assert.True(transferencia.LocalizarAnterior())
        Assert.Equal(10, transferencia.CodigoProduto)
        Assert.True(transferencia.LocalizarProximo())
        Assert.Equal(20, transferencia.CodigoProduto)
        Assert.True(transferencia.ExisteProduto(1, 30))
        Assert.False(transferencia.ExisteProduto(1, 99))
        ' Each row holds company 1, product, sub-stock type and quantity. Product 10 holds 15 and
        ' 5, and product 20 holds 3 and 7.
        For Each saldo As Integer() In {New Integer() {10, 1, 15}, New Integer() {10, 2, 5}, New Integer() {20, 1, 3}, New Integer() {20, 2, 7}}
            Banco("INSERT INTO SubEstoque VALUES (1, " & saldo(0) & ", " & saldo(1) & ", " & saldo(2) & ")")
        Next
        ' Deleting employee 1's transfers of 01/03 reverses their stock. Product 10's 5 units
        ' leave type 1 (15 to 10) and return to type 2 (5 to 10). Product 20's 3 take type 1 to 0.
        Assert.True(transferencia.ExcluirDataPer(1, #3/1/2024#, 1, 1, 1, 1))
        Assert.Equal(10.0, Banco("SELECT Quantidade FROM SubEstoque WHERE [Codigo do Produto] = 10 AND [Codigo do Tipo do SubEstoque] = 1"))
        Assert.Equal(10.0, Banco("SELECT Quantidade FROM SubEstoque WHERE [Codigo do Produto] = 10 AND [Codigo do Tipo do SubEstoque] = 2"))
        Assert.Equal(0.0, Banco("SELECT Quantidade FROM SubEstoque WHERE [Codigo do Produto] = 20 AND [Codigo do Tipo do SubEstoque] = 1"))
        Assert.Equal(2L, Banco("SELECT COUNT(*) FROM TransferenciaInternaEstoque"))
        ' The group is already gone, so the repeat returns False.
        Assert.False(transferencia.ExcluirDataPer(1, #3/1/2024#, 1, 1, 1, 1))
        Assert.True(transferencia.LocalizarPrimeiro())
        Assert.Equal(CShort(2), transferencia.CodigoFuncionario)
        transferencia.Quantidade = 9D
        ' The key names employee 2's product-10 row, whose quantity becomes 9.
        Assert.True(transferencia.Alterar(1, #3/1/2024#, 1, 1, 1, 10, 2))
        Assert.True(transferencia.LocalizarUltimo(1))
        Assert.Equal(30, transferencia.CodigoProduto)
        Assert.Equal(9.0, Banco("SELECT Quantidade FROM TransferenciaInternaEstoque WHERE [Codigo do Funcionario] = 2"))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub LocalizacaoProduto_CadastroEExcluirLocalizacao()
        ' Each pair holds a location and a product.
        For Each chave As Integer() In {New Integer() {1, 10}, New Integer() {1, 20}, New Integer() {2, 10}, New Integer() {2, 30}}
            Assert.True(New cMovimentoLocalizacaoProduto With {.Empresa = 1, .CodigoLocalizacao = CShort(chave(0)), .CodigoProduto = chave(1)}.Incluir())
        Next
        ' Location and product in key order: every product of a location is visited, each way
        Dim chaves() As String = {"1/10", "1/20", "2/10", "2/30"}
        Dim local As New cMovimentoLocalizacaoProduto With {.Empresa = 1}
        Assert.True(local.LocalizarPrimeiro())
        For i As Integer = 0 To 3
            If i > 0 Then Assert.True(local.LocalizarProximo())
            Assert.Equal(chaves(i), local.CodigoLocalizacao & "/" & local.CodigoProduto)
        Next
        Assert.False(local.LocalizarProximo())
        Assert.True(local.LocalizarUltimo(1))
        For i As Integer = 3 To 0 Step -1
            If i < 3 Then Assert.True(local.LocalizarAnterior())
            Assert.Equal(chaves(i), local.CodigoLocalizacao & "/" & local.CodigoProduto)
        Next
        Assert.False(local.LocalizarAnterior())
        local.CodigoLocalizacao = 1 : local.CodigoProduto = 30
        ' The object carries the new key 1/30 and Alterar gets the old key 1/20, so the row is
        ' re-keyed.
        Assert.True(local.Alterar(1, 1, 20))
        Assert.True(local.LocalizarCodigo(1, 1, 30))
        ' Every product of location 1 is removed, here 10 and 30, so the repeat returns False.
        Assert.True(local.ExcluirLocalizacao(1, 1))
        Assert.False(local.ExcluirLocalizacao(1, 1))
        Assert.False(local.LocalizarCodigo(1, 1, 10))
        Assert.True(local.Excluir(1, 2, 10))
        ' Only 2/30 remains.
        Assert.Equal(1, local.MontaDS("SELECT * FROM MovimentoLocalizacaoProduto").Tables(0).Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub OrdemCompra_CadastroEProximoNumero()
        For Each chave As Integer() In {New Integer() {1, 1}, New Integer() {1, 2}, New Integer() {2, 5}}
            Assert.True(New cOrdemCompra With {.Empresa = CShort(chave(0)), .Numero = chave(1), .Data = #3/1/2024#, .NomeFornecedor = "Distribuidora", .NomeProduto = "Oleo",
                        .Unidade = "CX", .Quantidade = 2.5D, .NumeroNota = "", .Embalagem = "", .Comprador = "", .Observacao = "", .NumeroCheque = "", .AgenciaCheque = "",
                        .ContaCheque = "", .NumeroDuplicata = "", .DataVencimento1 = #4/1/2024#, .ObservacaoLiberacaoPagamento = ""}.Incluir())
        Next
        Dim ordem As New cOrdemCompra With {.Empresa = 1}
        ' ProximoNumero uses the object's company: company 1's highest number, 2, gives 3, and
        ' company 3, which has no orders, gives 1.
        Assert.Equal(3, ordem.ProximoNumero())
        ordem.Empresa = 3
        Assert.Equal(1, ordem.ProximoNumero())
        ' The company passed here overrides the 3 just set.
        Assert.True(ordem.LocalizarCodigo(1, 2))
        Assert.Equal(#4/1/2024#, ordem.DataVencimento1)
        ' The unset second due date reads back as Date.MinValue.
        Assert.Equal(Date.MinValue, ordem.DataVencimento2)
        Assert.True(ordem.LocalizarAnterior())
        Assert.Equal(1, ordem.Numero)
        Assert.False(ordem.LocalizarAnterior())
        Assert.True(ordem.LocalizarProximo())
        ordem.Quantidade = 4D
        Assert.True(ordem.Alterar(1, 2))
        ' LocalizarUltimo(1) lands on 1/2, not on company 2's order 5, and shows quantity 4.
        Assert.True(ordem.LocalizarUltimo(1))
        Assert.Equal(4D, ordem.Quantidade)
        Assert.True(ordem.Excluir(1, 2))
        ' After 1/2 is deleted, stepping on from 1/1 fails even though company 2's order 5 exists,
        ' so browsing stays within one company.
        Assert.True(ordem.LocalizarPrimeiro())
        Assert.False(ordem.LocalizarProximo())
        Assert.Equal(2, ordem.MontaDS("SELECT * FROM OrdemCompra").Tables(0).Rows.Count)
        Assert.True(New cOrdemCompra With {.Empresa = 1, .Numero = 9, .NomeFornecedor = "Sem data"}.Incluir())
        Assert.True(ordem.LocalizarCodigo(1, 9))
        Assert.Equal("Sem data", ordem.NomeFornecedor)
        ' The unset Data reads back as Date.MinValue.
        Assert.Equal(Date.MinValue, ordem.Data)
        Assert.Empty(Mensagens)
    End Sub

    Private Shared Sub NovoLubrificante(ByVal pData As Date, ByVal pPeriodo As String, ByVal pTipo As Short, ByVal pSubEstoque As Short, ByVal pProduto As Integer,
                                        ByVal pQuantidade As Decimal, ByVal pCusto As Decimal, ByVal pVenda As Decimal, ByVal pOrdem As Short)
        Assert.True(New cMovimentoLubrificante With {.Empresa = 1, .Data = pData, .Periodo = pPeriodo, .NumeroIlha = 1, .TipoMovimento = pTipo, .CodigoTipoSubEstoque = pSubEstoque,
                    .CodigoProduto2 = pProduto, .CodigoFuncionario = 1, .Quantidade = pQuantidade, .ValorCusto = pCusto, .ValorVenda = pVenda, .OrdemDigitacao = pOrdem}.Incluir())
    End Sub

    <Fact>
    Public Sub Lubrificante_TotaisOrdemENavegacao()
        ' Product 10 is in group 1 and product 20 in group 2, and the group totals below depend on
        ' that.
        Banco("INSERT INTO Produto (Codigo, [Codigo do Grupo]) VALUES (10, 1); INSERT INTO Produto (Codigo, [Codigo do Grupo]) VALUES (20, 2)")
        NovoLubrificante(#3/1/2024#, "1", 1, 2, 10, 2D, 1.234D, 3.333D, 1)
        NovoLubrificante(#3/1/2024#, "1", 2, 1, 10, 1D, 1D, 1D, 1)
        NovoLubrificante(#3/1/2024#, "2", 1, 1, 20, 1D, 10D, 15D, 1)
        NovoLubrificante(#3/2/2024#, "1", 1, 2, 10, 3D, 1.234D, 3.333D, 2)
        NovoLubrificante(#3/9/2024#, "1", 1, 2, 10, 50D, 1D, 1D, 3)
        Dim lub As New cMovimentoLubrificante()
        ' Product 10's quantities from 01/03 to 02/03 add to 2 + 1 + 3 = 6, including the
        ' movement-2 row.
        Assert.Equal(6D, lub.TotalQtdProduto(1, #3/1/2024#, #3/2/2024#, 10, 1, 2))
        Assert.Equal(1D, lub.TotalQtdProduto(1, #3/1/2024#, #3/2/2024#, 0, 2, 2))
        ' Group 1 gives the same 6; group 0 adds product 20's 1, making 7.
        Assert.Equal(6D, lub.TotalGrupoQtd(1, #3/1/2024#, #3/2/2024#, 1, 1, 2))
        Assert.Equal(7D, lub.TotalGrupoQtd(1, #3/1/2024#, #3/2/2024#, 0, 1, 2))
        ' 2×3.333 + 1×1 + 3×3.333 = 17.665, which is expected as 17.67. The cost is 2×1.234 + 1 +
        ' 3×1.234 = 7.17.
        Assert.Equal(17.67D, lub.TotalGrupoValor(1, #3/1/2024#, #3/2/2024#, 1, 1, 2))
        Assert.Equal(7.17D, lub.TotalGrupoCusto(1, #3/1/2024#, #3/2/2024#, 1, 1, 2))
        Assert.Equal(0D, lub.TotalGrupoQtd(1, #4/1/2024#, #4/30/2024#, 0, 1, 2))
        ' The matching row has order 1, so the next is 2. With last argument 5 nothing matches,
        ' giving 1.
        Assert.Equal(CShort(2), lub.ProximaOrdem(1, #3/1/2024#, "1", 1, 1, 2))
        Assert.Equal(CShort(1), lub.ProximaOrdem(1, #3/1/2024#, "1", 1, 1, 5))
        Assert.True(lub.ExisteProduto(1, 20))
        Assert.False(lub.ExisteProduto(1, 99))
        ' The period-2 row of product 20 loads its sale price 15, and the same key with product 10
        ' fails.
        Assert.True(lub.LocalizarRegistro(1, #3/1/2024#, "2", 1, 1, 20, 1))
        Assert.Equal(15D, lub.ValorVenda)
        Assert.False(lub.LocalizarRegistro(1, #3/1/2024#, "2", 1, 1, 10, 1))
        lub.Empresa = 1
        ' Both 01/03 period "1" rows come first, movement 1 before movement 2.
        Assert.True(lub.LocalizarPrimeiro())
        Assert.Equal(CShort(1), lub.TipoMovimento)
        Assert.True(lub.LocalizarProximo())
        Assert.Equal(CShort(2), lub.TipoMovimento)
        Assert.True(lub.LocalizarAnterior())
        Assert.Equal(CShort(1), lub.TipoMovimento)
        lub.Quantidade = 4D
        Assert.True(lub.Alterar(1, #3/1/2024#, "1", 1, 1, 2, 10, 1))
        Assert.True(lub.LocalizarCodigo(1, #3/1/2024#, "1", 1, 1, 2, 10, 1))
        Assert.Equal(4D, lub.Quantidade)
        ' The last row is the 09/03 entry of 50, which is deleted next and leaves four rows.
        Assert.True(lub.LocalizarUltimo(1))
        Assert.Equal(50D, lub.Quantidade)
        Assert.True(lub.Excluir(1, #3/9/2024#, "1", 1, 1, 2, 10, 1))
        Assert.Equal(4, lub.MontaDS("SELECT * FROM Movimento_Lubrificante").Tables(0).Rows.Count)
        For produto As Integer = 1 To 102   ' more than 100 entries on one day
            NovoLubrificante(#3/20/2024#, "1", 1, 2, produto, 1D, 1D, 1D, 1)
        Next
        ' Product 101 leads to 102 and product 2 steps back to 1, past the hundredth row of 20/03.
        Assert.True(lub.LocalizarCodigo(1, #3/20/2024#, "1", 1, 1, 2, 101, 1))
        Assert.True(lub.LocalizarProximo())
        Assert.Equal(102, lub.CodigoProduto2)
        Assert.True(lub.LocalizarCodigo(1, #3/20/2024#, "1", 1, 1, 2, 2, 1))
        Assert.True(lub.LocalizarAnterior())
        Assert.Equal(1, lub.CodigoProduto2)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub VendaConveniencia_CadastroEExisteProduto()
        ' Each triple holds a receipt, an order and a product.
        For Each chave As Integer() In {New Integer() {100, 1, 10}, New Integer() {100, 2, 20}, New Integer() {101, 1, 10}}
            Assert.True(New cMovimentoVendaConveniencia With {.Empresa = 1, .NumeroCupom = chave(0), .Data = #3/1/2024#, .DataCupom = #3/1/2024#, .Ordem = CShort(chave(1)),
                        .Hora = #10:15:30 AM#, .Periodo = "1", .TipoMovimento = "V", .CodigoProduto = chave(2), .Quantidade = 2D, .ValorUnitario = 4.5D, .ValorTotal = 9D,
                        .OrigemVenda = "PDV", .Ilha = 1, .ItemCancelado = True}.Incluir())
        Next
        Dim venda As New cMovimentoVendaConveniencia()
        Assert.True(venda.ExisteProduto(1, 20))
        Assert.False(venda.ExisteProduto(1, 99))
        ' ExisteProduto is checked per company, so company 2 has no product 10.
        Assert.False(venda.ExisteProduto(2, 10))
        Assert.True(venda.LocalizarCodigo(1, 100, #3/1/2024#, 1, "PDV", 2))
        Assert.Equal(20, venda.CodigoProduto)
        ' Only Hora's time of day is compared.
        Assert.Equal(#10:15:30 AM#.TimeOfDay, venda.Hora.TimeOfDay)
        Assert.True(venda.ItemCancelado)
        venda.ValorTotal = 8.5D
        Assert.True(venda.Alterar(1, 100, #3/1/2024#, 1, "PDV", 2))
        ' Receipt/order in key order, from the first row whatever the object holds, each way
        Dim chaves() As String = {"100/1", "100/2", "101/1"}
        Assert.True(venda.LocalizarPrimeiro())
        For i As Integer = 0 To 2
            If i > 0 Then Assert.True(venda.LocalizarProximo())
            Assert.Equal(chaves(i), venda.NumeroCupom & "/" & venda.Ordem)
        Next
        Assert.False(venda.LocalizarProximo())
        Assert.True(venda.LocalizarUltimo(1, 1, "PDV"))
        For i As Integer = 2 To 0 Step -1
            If i < 2 Then Assert.True(venda.LocalizarAnterior())
            Assert.Equal(chaves(i), venda.NumeroCupom & "/" & venda.Ordem)
        Next
        Assert.False(venda.LocalizarAnterior())
        ' The repeat returns False because the row is gone.
        Assert.True(venda.Excluir(1, 101, #3/1/2024#, 1, "PDV", 1))
        Assert.False(venda.Excluir(1, 101, #3/1/2024#, 1, "PDV", 1))
        ' The 8.5 saved by Alterar is read straight from the table.
        Assert.Equal(8.5, Banco("SELECT [Valor Total] FROM Movimento_Venda_Conveniencia WHERE Ordem = 2"))
        Assert.Equal(2, venda.MontaDS("SELECT * FROM Movimento_Venda_Conveniencia").Tables(0).Rows.Count)
        ' A sale with no receipt date and no hour: both are stored as Null and read back as empty.
        Assert.True(New cMovimentoVendaConveniencia With {.Empresa = 1, .NumeroCupom = 102, .Data = #3/1/2024#, .Ordem = 1, .Periodo = "1", .TipoMovimento = "V",
                    .CodigoProduto = 30, .OrigemVenda = "PDV", .Ilha = 1}.Incluir())
        ' A sale saved without a receipt date or hour still loads, and both fields read back as
        ' Date.MinValue.
        Assert.True(venda.LocalizarCodigo(1, 102, #3/1/2024#, 1, "PDV", 1))
        Assert.Equal(Date.MinValue, venda.DataCupom)
        Assert.Equal(Date.MinValue, venda.Hora)
        Assert.Equal(30, venda.CodigoProduto)
        Assert.Empty(Mensagens)
    End Sub

End Class
