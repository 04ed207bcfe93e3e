' Products and stock: cProduto, cEstoque, cProdutoUnidadeEntrada, cEstoquePadrao, cSubEstoque and the TicketCar tables.
Public Class ProdutosTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' Sends pSQL to sgp_data.mdb under PastaDados through Consulta and returns the raw Object, so
    ''' callers compare it with Long counts (COUNT(*)) or Double column values and must match both
    ''' the type and the value.
    ''' </summary>
    Private Function Banco(ByVal pSQL As String) As Object
        Return Consulta(PastaDados & "sgp_data.mdb", pSQL)
    End Function

    Private Function NovoProduto(ByVal pCodigo As Integer, ByVal pNome As String, ByVal pGrupo As Short, ByVal pPreco As Decimal) As cProduto
        ' The barcode, ANP and CEST values all carry the product code, so code 30 gets barcode
        ' "78930" for the later lookup, and after a renumbering the CEST and ANP show which
        ' original product's row was read.
        Dim produto As New cProduto With {.Codigo = pCodigo, .Nome = pNome, .CodigoGrupo = pGrupo, .PrecoVenda = pPreco,
                                          .Unidade = "UN", .CodigoBarra = "789" & pCodigo, .TipoCombustivel = "", .CodigoNCM = "27101932",
                                          .CodigoANP = "ANP" & pCodigo, .CEST = "CEST" & pCodigo, .DataAlteracao = #3/15/2024 10:30:00 AM#, .Comissao = True}
        ' Asserting inside the helper makes a failed product insert stop the test at setup instead
        ' of at some later count.
        Assert.True(produto.Incluir(1))
        Return produto
    End Function

    <Fact>
    Public Sub Produto_CadastroCompleto()
        ' With two companies and two sub-stock types in place, each new product should fan out
        ' into 2 Estoque rows and 2 × 2 SubEstoque rows.
        Banco("INSERT INTO Empresas VALUES (1); INSERT INTO Empresas VALUES (2); INSERT INTO TipoSubEstoque VALUES (1, 'Pista'); INSERT INTO TipoSubEstoque VALUES (2, 'Loja')")
        NovoProduto(10, "Oleo 1L", 1, 12.5D)
        NovoProduto(30, "Filtro", 2, 30D)
        NovoProduto(20, "Aditivo", 1, 8.9D)
        ' Three products × two companies = 6 Estoque rows; the literal is Long because COUNT(*)
        ' comes back as a Long.
        Assert.Equal(6L, Banco("SELECT COUNT(*) FROM Estoque"))
        ' Three products × two companies × two sub-stock types = 12 SubEstoque rows.
        Assert.Equal(12L, Banco("SELECT COUNT(*) FROM SubEstoque"))
        Dim produto As New cProduto()
        Assert.True(produto.LocalizarCodigoBarra("78930"))
        Assert.Equal("Filtro", produto.Nome)
        Assert.Equal("CEST30", produto.CEST)
        Assert.Equal(#3/15/2024 10:30:00 AM#, produto.DataAlteracao)
        Assert.True(produto.Comissao)
        Assert.True(produto.LocalizarNome("Aditivo"))
        Assert.Equal(8.9D, produto.PrecoVenda)
        ' Codes 10, 20 and 30 exist, so the greatest code below 30 is 20.
        Assert.True(produto.LocalizarUltimoMenorQue(30))
        Assert.Equal(20, produto.Codigo)
        ' Browsing follows code order 10, 20, 30, not the insertion order 10, 30, 20, and returns
        ' False at either edge.
        Assert.True(produto.LocalizarPrimeiro())
        Assert.Equal(10, produto.Codigo)
        Assert.False(produto.LocalizarAnterior())
        Assert.True(produto.LocalizarProximo())
        Assert.Equal(20, produto.Codigo)
        Assert.True(produto.LocalizarUltimo())
        Assert.Equal(30, produto.Codigo)
        Assert.False(produto.LocalizarProximo())
        Assert.True(produto.LocalizarAnterior())
        Assert.Equal(20, produto.Codigo)
        produto.PrecoVenda = 9.5D
        ' With these arguments, the new price of 9.5 is expected to reach only company 2's Estoque
        ' row; the next two checks show company 1 keeps 8.9.
        Assert.True(produto.Alterar(20, 2, 1))
        ' The expected value is a Double literal because the boxed column value must equal it in
        ' type as well as in value.
        Assert.Equal(9.5, Banco("SELECT [Preco de Venda] FROM Estoque WHERE Empresa = 2 AND [Codigo do Produto2] = 20"))
        Assert.Equal(8.9, Banco("SELECT [Preco de Venda] FROM Estoque WHERE Empresa = 1 AND [Codigo do Produto2] = 20"))
        Assert.True(produto.LocalizarCodigo(20))
        ' Reading the product back gives 9.5, so Alterar also updated the product record itself,
        ' not only Estoque.
        Assert.Equal(9.5D, produto.PrecoVenda)
        ' Deleting a product is expected to remove its SubEstoque and Estoque rows too, as the two
        ' counts below check.
        Assert.True(produto.Excluir(20))
        Assert.False(produto.LocalizarCodigo(20))
        Assert.Equal(0L, Banco("SELECT COUNT(*) FROM SubEstoque WHERE [Codigo do Produto] = 20"))
        Assert.Equal(0L, Banco("SELECT COUNT(*) FROM Estoque WHERE [Codigo do Produto2] = 20"))
        ' Of the three products only 10 and 30 remain, and the DataSet table takes its name from
        ' the table in the query.
        Assert.Equal(2, produto.MontaDS("SELECT Codigo, Nome FROM Produto").Tables("Produto").Rows.Count)
        ' Missing barcodes and codes make these calls return False without adding anything to
        ' Mensagens, as the final check requires.
        Assert.False(produto.LocalizarCodigoBarra("000"))
        Assert.False(produto.Alterar(999, 0, 1))
        Assert.False(produto.Excluir(999))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Produto_MudaSequenciaCodigo()
        ' Codes 50, 7 and 3 are inserted out of order, and no Empresas rows are inserted in this
        ' test.
        NovoProduto(50, "Zeta", 1, 1D)
        NovoProduto(7, "Alfa", 1, 2D)
        NovoProduto(3, "Beta", 2, 3D)
        ' Gives the first renumbering a default-stock row tied to product 50 to deal with.
        Assert.True(New cEstoquePadrao With {.Empresa = 1, .CodigoProduto = 50, .CodigoTipoSubEstoque = 1, .Quantidade = 5D, .Observacao = ""}.Incluir())
        Dim produto As New cProduto()
        ' After renumbering from 1, code 1 holds Alfa's full row, including CEST7 and ANP7, so
        ' every column moves with the product and not only the name.
        Assert.True(produto.zzMudaSequenciaCodigo(1))
        Assert.True(produto.LocalizarCodigo(1))
        Assert.Equal("Alfa", produto.Nome)
        Assert.Equal("CEST7", produto.CEST)
        Assert.Equal("ANP7", produto.CodigoANP)
        Assert.True(produto.LocalizarCodigo(3))
        Assert.Equal("Beta", produto.Nome)
        Assert.Equal("CEST3", produto.CEST)
        ' The renumbering is expected to leave exactly three Estoque rows.
        Assert.Equal(3L, Banco("SELECT COUNT(*) FROM Estoque"))
        Assert.True(produto.zzMudaSequenciaCodigo(1))   ' EstoquePadrao is empty now
        Assert.True(produto.LocalizarCodigo(3))
        Assert.Equal("Beta", produto.Nome)
        ' Both runs leave the product count at three, so renumbering only moves codes and never
        ' adds or removes products.
        Assert.Equal(3L, Banco("SELECT COUNT(*) FROM Produto"))
        Assert.Empty(Mensagens)
    End Sub

    ''' <summary>
    ''' Builds the query by concatenating the bracketed column name and the numeric keys, so one
    ''' helper reads Quantidade, Quantidade Temporaria or Preco de Venda for any company and
    ''' product.
    ''' </summary>
    Private Function Quantidade(ByVal pColuna As String, ByVal pEmpresa As Short, ByVal pProduto As Integer) As Object
        Return Banco("SELECT [" & pColuna & "] FROM Estoque WHERE Empresa = " & pEmpresa & " AND [Codigo do Produto2] = " & pProduto)
    End Function

    <Fact>
    Public Sub Estoque_MovimentaQuantidades()
        Banco("INSERT INTO Empresas VALUES (1); INSERT INTO Empresas VALUES (2)")
        NovoProduto(10, "Oleo", 1, 12.5D)
        NovoProduto(20, "Filtro", 1, 30D)
        Dim estoque As New cEstoque()
        ' 10.5 − 2.25 + 1 (True adds) − 4 (False subtracts) = 5.25, the value checked below.
        Assert.True(estoque.Adicionar(1, 10, 10.5D))
        Assert.True(estoque.Subtrair(1, 10, 2.25D))
        Assert.True(estoque.AlterarQuantidade(1, 10, 1D, True))
        Assert.True(estoque.AlterarQuantidade(1, 10, 4D, False))
        Assert.Equal(5.25, Quantidade("Quantidade", 1, 10))
        ' Company 2's row for product 10 stays at 0, so each movement touches only its own
        ' company's row.
        Assert.Equal(0.0, Quantidade("Quantidade", 2, 10))
        ' Temporary quantity follows the same rule in its own column: 3 − 0.5 + 1 − 2 = 1.5.
        Assert.True(estoque.AdicionarTemporaria(2, 20, 3D))
        Assert.True(estoque.SubtrairTemporaria(2, 20, 0.5D))
        Assert.True(estoque.AlterarQuantidadeTemporaria(2, 20, 1D, True))
        Assert.True(estoque.AlterarQuantidadeTemporaria(2, 20, 2D, False))
        Assert.Equal(1.5, Quantidade("Quantidade Temporaria", 2, 20))
        Assert.True(estoque.LocalizarCodigo(2, 20))
        Assert.Equal(1.5D, estoque.QuantidadeTemporaria)
        ' The price 30 comes from the product created by NovoProduto.
        Assert.Equal(30D, estoque.PrecoVenda)
        estoque.Quantidade = 2D
        Assert.True(estoque.Alterar(2, 20))
        Assert.Equal(2.0, Quantidade("Quantidade", 2, 20))
        ' Company 3 has no Estoque row yet, and product 99 does not exist, so both movements
        ' return False.
        Assert.False(estoque.Adicionar(3, 10, 1D))
        Assert.False(estoque.AlterarQuantidadeTemporaria(1, 99, 1D, True))
        Assert.True(estoque.Excluir(2, 20))
        ' Recreates the row that was just deleted; for company 3, which is not in Empresas, it
        ' still creates a row, copying the product's price of 30.
        Assert.True(estoque.IncluiEstoqueEmpresa(2, 20))
        Assert.True(estoque.IncluiEstoqueEmpresa(3, 20))
        Assert.Equal(30.0, Quantidade("Preco de Venda", 3, 20))
        ' Product 99 does not exist, so there is no price to copy and the call returns False.
        Assert.False(estoque.IncluiEstoqueEmpresa(3, 99))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub ProdutoUnidadeEntrada_MovimentaEstoque()
        NovoProduto(10, "Oleo", 1, 12.5D)
        ' No Empresas rows exist here; company 1 gets an Estoque row from NovoProduto's
        ' Incluir(1).
        Dim unidade As New cProdutoUnidadeEntrada With {.Empresa = 1, .CodigoProduto = 10, .CodigoBarraEntrada = 7891, .QuantidadeEntrada = 12D, .QuantidadeSaida = 1D}
        Assert.True(unidade.Incluir())
        unidade.QuantidadeEntrada = 24.5D
        Assert.True(unidade.Alterar(1, 10))
        Assert.True(unidade.LocalizarCodigo(1, 10))
        Assert.Equal(24.5D, unidade.QuantidadeEntrada)
        ' These movements land in Estoque, not in the unit table: starting from 0, 7 − 2 − 0.5 =
        ' 4.5 for company 1 and product 10.
        Assert.True(unidade.Adicionar(1, 10, 7D))
        Assert.True(unidade.Subtrair(1, 10, 2D))
        Assert.True(unidade.AlterarQuantidade(1, 10, 0.5D, False))
        Assert.Equal(4.5, Quantidade("Quantidade", 1, 10))
        ' Creates company 2's Estoque row with the product's price of 12.5, which cEstoque can
        ' then move.
        Assert.True(unidade.IncluiEstoqueEmpresa(2, 10))
        Assert.Equal(12.5, Quantidade("Preco de Venda", 2, 10))
        Assert.True(New cEstoque().AdicionarTemporaria(2, 10, 1D))
        Assert.Equal(1.0, Quantidade("Quantidade Temporaria", 2, 10))
        Assert.False(unidade.IncluiEstoqueEmpresa(2, 99))
        ' Company 5 has no Estoque row, so the subtraction returns False.
        Assert.False(unidade.Subtrair(5, 10, 1D))
        Assert.True(unidade.Excluir(1, 10))
        Assert.False(unidade.LocalizarCodigo(1, 10))
        ' A product code past 32767 is kept whole.
        Dim codigo As Integer = 40000
        unidade.CodigoProduto = codigo
        ' The same object is reused after Excluir; no cProduto with code 40000 exists, and the
        ' insert still succeeds.
        Assert.True(unidade.Incluir())
        Assert.True(unidade.LocalizarCodigo(1, codigo))
        Assert.Equal(codigo, unidade.CodigoProduto)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub EstoquePadrao_CadastroEExcluirProduto()
        ' The key is company, product and sub-stock type, so changing only the type or only the
        ' product adds a separate row.
        Dim padrao As New cEstoquePadrao With {.Empresa = 1, .CodigoProduto = 10, .CodigoTipoSubEstoque = 1, .Quantidade = 5D, .Observacao = "Pista"}
        Assert.True(padrao.Incluir())
        padrao.CodigoTipoSubEstoque = 2 : padrao.Observacao = "Loja"
        Assert.True(padrao.Incluir())
        padrao.CodigoProduto = 20
        Assert.True(padrao.Incluir())
        padrao.Quantidade = 7.5D
        ' Only the (1, 20, 2) row changes; the (1, 10, 2) row keeps 5, as read back below.
        Assert.True(padrao.Alterar(1, 20, 2))
        Assert.True(padrao.LocalizarCodigo(1, 10, 2))
        Assert.Equal("Loja", padrao.Observacao)
        Assert.Equal(5D, padrao.Quantidade)
        ' Removes every sub-stock type of product 10 in company 1; a second call finds nothing and
        ' returns False.
        Assert.True(padrao.ExcluirProduto(1, 10))
        Assert.False(padrao.LocalizarCodigo(1, 10, 1))
        Assert.False(padrao.ExcluirProduto(1, 10))
        Assert.True(padrao.LocalizarCodigo(1, 20, 2))
        Assert.Equal(7.5D, padrao.Quantidade)
        Assert.True(padrao.Excluir(1, 20, 2))
        ' After both deletions the table is empty, and MontaDS still returns a table named
        ' EstoquePadrao.
        Assert.Equal(0, padrao.MontaDS("SELECT * FROM EstoquePadrao").Tables("EstoquePadrao").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub SubEstoque_CadastroEQuantidade()
        ' Creates four rows, every pairing of products 10 and 20 with types 1 and 2, each with
        ' quantity 10.
        For Each chave As Integer() In {New Integer() {10, 1}, New Integer() {10, 2}, New Integer() {20, 1}, New Integer() {20, 2}}
            Assert.True(New cSubEstoque With {.Empresa = 1, .CodigoProduto = chave(0), .CodigoTipoSubEstoque = CShort(chave(1)), .Quantidade = 10D}.Incluir())
        Next
        Dim sub1 As New cSubEstoque()
        ' 10 − 3.5 (False subtracts) + 1 (True adds) = 7.5; type 3 has no row, so that call
        ' returns False.
        Assert.True(sub1.AlterarQuantidade(1, 20, 2, 3.5D, False))
        Assert.True(sub1.AlterarQuantidade(1, 20, 2, 1D, True))
        Assert.False(sub1.AlterarQuantidade(1, 20, 3, 1D, True))
        Assert.True(sub1.LocalizarCodigo(1, 20, 2))
        Assert.Equal(7.5D, sub1.Quantidade)
        sub1.Quantidade = 1D
        Assert.True(sub1.Alterar(1, 20, 2))
        ' The company's last record is found, whatever product and type are passed.
        Assert.True(sub1.LocalizarUltimo(1, 10, 1))
        Assert.Equal(20, sub1.CodigoProduto)
        Assert.Equal(CShort(2), sub1.CodigoTipoSubEstoque)
        ' Browsing goes by product, then by type: (10,1), (10,2), (20,1), (20,2).
        Assert.True(sub1.LocalizarUltimo(1, 20, 2))
        Assert.Equal(1D, sub1.Quantidade)
        Assert.True(sub1.LocalizarAnterior())
        Assert.Equal(20, sub1.CodigoProduto)
        Assert.Equal(CShort(1), sub1.CodigoTipoSubEstoque)
        Assert.True(sub1.LocalizarAnterior())
        Assert.Equal(10, sub1.CodigoProduto)
        Assert.Equal(CShort(2), sub1.CodigoTipoSubEstoque)
        Assert.True(sub1.LocalizarProximo())
        Assert.Equal(20, sub1.CodigoProduto)
        Assert.Equal(CShort(1), sub1.CodigoTipoSubEstoque)
        Assert.True(sub1.LocalizarPrimeiro())
        Assert.Equal(10, sub1.CodigoProduto)
        Assert.Equal(CShort(1), sub1.CodigoTipoSubEstoque)
        ' Going back from the first record returns False.
        Assert.False(sub1.LocalizarAnterior())
        Assert.True(sub1.Excluir(1, 10, 1))
        Assert.False(sub1.LocalizarCodigo(1, 10, 1))
        ' Four rows minus the deleted (10,1) leaves three.
        Assert.Equal(3, sub1.MontaDS("SELECT * FROM SubEstoque").Tables("SubEstoque").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub TicketCar_Cadastros()
        ' Code 5 is inserted before code 3, yet LocalizarPrimeiro returns 3, so browsing follows
        ' CodigoAC order.
        Dim depara As New cTicketCarDePara With {.CodigoAC = 5, .CodigoTCS = 500}
        Assert.True(depara.Incluir())
        depara.CodigoAC = 3 : depara.CodigoTCS = 300
        Assert.True(depara.Incluir())
        depara = New cTicketCarDePara()
        Assert.True(depara.LocalizarPrimeiro())
        Assert.Equal(3, depara.CodigoAC)
        Assert.True(depara.LocalizarProximo())
        Assert.Equal(500, depara.CodigoTCS)
        Assert.False(depara.LocalizarProximo())
        Assert.True(depara.LocalizarPrimeiro())
        Assert.Equal(3, depara.CodigoAC)
        Assert.False(depara.LocalizarAnterior())
        Assert.True(depara.LocalizarProximo())
        Assert.True(depara.LocalizarAnterior())
        Assert.Equal(3, depara.CodigoAC)
        depara.CodigoTCS = 301
        Assert.True(depara.Alterar(3))
        ' The expected TCS of 301 belongs to code 3, not to the highest code 5, so this call loads
        ' the code that is passed in.
        Assert.True(depara.LocalizarUltimo(3))
        Assert.Equal(301, depara.CodigoTCS)
        Assert.True(depara.Excluir(3))
        Assert.False(depara.LocalizarCodigo(3))
        Assert.Equal(1, depara.MontaDS("SELECT * FROM TicketCarDePara").Tables("TicketCarDePara").Rows.Count)

        Dim produto As New cTicketCarProduto With {.Codigo = 2, .Nome = "Arla", .CodigoGrupo = 1, .NomeGrupo = "Aditivos"}
        Assert.True(produto.Incluir())
        ' The object is reused, so only Codigo and Nome change and the group fields carry over to
        ' the second product.
        produto.Codigo = 1 : produto.Nome = "Oleo"
        Assert.True(produto.Incluir())
        Assert.True(produto.LocalizarNome("Arla"))
        Assert.Equal(2, produto.Codigo)
        ' LocalizarPrimeiro returns code 1, "Oleo", ahead of "Arla", so browsing follows code
        ' order, not name order.
        Assert.True(produto.LocalizarPrimeiro())
        Assert.Equal("Oleo", produto.Nome)
        Assert.False(produto.LocalizarAnterior())
        Assert.True(produto.LocalizarProximo())
        Assert.Equal("Aditivos", produto.NomeGrupo)
        produto.NomeGrupo = "Fluidos"
        Assert.True(produto.Alterar(2))
        Assert.True(produto.LocalizarUltimo(2))
        Assert.Equal("Fluidos", produto.NomeGrupo)
        Assert.True(produto.Excluir(2))
        Assert.False(produto.LocalizarCodigo(2))
        ' After code 2 is deleted, only code 1 remains.
        Assert.Equal(1, produto.MontaDS("SELECT * FROM TicketCarProduto").Tables("TicketCarProduto").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

End Class
