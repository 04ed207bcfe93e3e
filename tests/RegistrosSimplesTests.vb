' Simple registers: cBaseCadastro's family and the code-and-name tables, run as the program runs them.
Public Class RegistrosSimplesTests
    Inherits BaseDeTeste

    ' cBaseCadastro on its default table Grupo (a subclass that sets no table of its own).
    Private Class cCadastroPadrao
        Inherits cBaseCadastro
    End Class

    ''' <summary>
    ''' Path of the same database file that the classes under test are checked against through
    ''' direct Consulta queries.
    ''' </summary>
    Private ReadOnly Property Banco As String
        Get
            Return PastaDados & "sgp_data.mdb"
        End Get
    End Property

    ' The whole register of a code-and-name class: Incluir, Localizar*, browse to both edges,
    ' Alterar, Excluir and MontaDS, with a code that does not exist and an empty table.
    Private Sub RegistroCodigoNome(ByVal r As Object, ByVal pTabela As String)
        ' The table starts empty, so the first browse must return False before any insert.
        Assert.False(r.LocalizarPrimeiro())
        ' Codes go in as 1, 3, 2, so browsing must follow code order, and the apostrophe in one
        ' name has to survive the SQL both when written and when searched.
        For Each item As Object() In {New Object() {1, "Alfa"}, New Object() {3, "Gama D'Oeste"}, New Object() {2, "Beta"}}
            r.Codigo = item(0) : r.Nome = item(1)
            Assert.True(r.Incluir())
        Next
        Assert.True(r.LocalizarNome("Gama D'Oeste"))
        ' CInt brings each class's Codigo, whatever its numeric type, to Integer so that it
        ' matches the literal under late binding.
        Assert.Equal(3, CInt(r.Codigo))
        Assert.True(r.LocalizarPrimeiro())
        Assert.Equal("Alfa", r.Nome)
        Assert.True(r.LocalizarProximo())
        Assert.Equal(2, CInt(r.Codigo))
        Assert.True(r.LocalizarProximo())
        ' The failed move past the end still leaves code 3 loaded, as the next check shows; the
        ' same holds at the start edge.
        Assert.False(r.LocalizarProximo())
        Assert.Equal(3, CInt(r.Codigo))
        Assert.True(r.LocalizarAnterior())
        Assert.Equal("Beta", r.Nome)
        Assert.True(r.LocalizarAnterior())
        Assert.False(r.LocalizarAnterior())
        Assert.True(r.LocalizarUltimo())
        Assert.Equal(3, CInt(r.Codigo))
        Assert.False(r.LocalizarCodigo(99))
        Assert.True(r.LocalizarCodigo(2))
        r.Nome = "Beta 2"
        Assert.True(r.Alterar(2))
        ' Updating a code that does not exist returns False, and so does a second delete of the
        ' same code.
        Assert.False(r.Alterar(99))
        Assert.True(r.LocalizarCodigo(2))
        Assert.Equal("Beta 2", r.Nome)
        Assert.True(r.Excluir(2))
        Assert.False(r.Excluir(2))
        ' MontaDS is late-bound here, so its result is cast to DataSet before its table is read;
        ' the direct COUNT(*) then cross-checks that two rows remain.
        Assert.Equal(2, CType(r.MontaDS("SELECT Codigo, Nome FROM " & pTabela), DataSet).Tables(pTabela).Rows.Count)
        Assert.Equal(2L, Consulta(Banco, "SELECT COUNT(*) FROM " & pTabela))
        Assert.Empty(Mensagens)
    End Sub

    ''' <summary>
    ''' Each class is paired with the table it works on; cCadastroPadrao uses the base default,
    ''' Grupo.
    ''' </summary>
    <Theory>
    <InlineData(GetType(cCadastroPadrao), "Grupo")>
    <InlineData(GetType(cGrupoCliente), "GrupoCliente")>
    <InlineData(GetType(cHistoricoPadrao), "HistoricoPadrao")>
    <InlineData(GetType(cProdutoTipo), "ProdutoTipo")>
    <InlineData(GetType(cTipoDocumentoValeAbastecimento), "TipoDocumentoValeAbastecimento")>
    <InlineData(GetType(cTipoEnviarMensagem), "TipoEnviarMensagem")>
    <InlineData(GetType(cTipoMensagem), "TipoMensagem")>
    <InlineData(GetType(cTipoMovimentoCaixa), "TipoMovimentoCaixa")>
    <InlineData(GetType(cSubGrupo), "Sub_Grupo")>
    <InlineData(GetType(cTipoDocumento), "Tipo_Documentos")>
    <InlineData(GetType(cTipoMovimento), "Tipo_Movimento")>
    <InlineData(GetType(cTipoRecebimento), "TipoRecebimento")>
    <InlineData(GetType(cTipoSubEstoque), "TipoSubEstoque")>
    <InlineData(GetType(cSituacaoChequeDevolvido), "Situacao_Cheque_Devolvido")>
    <InlineData(GetType(cGrauDependencia), "Grau_Dependencia")>
    <InlineData(GetType(cListaServico), "ListaServico")>
    <InlineData(GetType(cLocalCobranca), "Local_Cobrancas")>
    <InlineData(GetType(cLocalizacaoProduto), "LocalizacaoProduto")>
    Public Sub CodigoNome_CadastroCompleto(ByVal pClasse As Type, ByVal pTabela As String)
        ' True lets reflection use a non-public constructor too, and the instance is passed as
        ' Object, so the shared routine calls its members by late binding.
        RegistroCodigoNome(Activator.CreateInstance(pClasse, True), pTabela)
    End Sub

    <Fact>
    Public Sub Grupo_GravaCamposFiscaisEConvivesComCadastroBase()
        Dim grupo As New cGrupo With {.Codigo = 5, .Nome = "Combustiveis", .CstEntrada = "060", .CfopEntrada = "1652",
            .CstSaida = "060", .CfopSaida = "5656", .CstCofinsEntrada = "70", .AliquotaCofins = 7.6D,
            .CstPisEntrada = "70", .AliquotaPis = 1.65D, .CstCofinsSaida = "04", .CstPisSaida = "04"}
        Assert.True(grupo.Incluir())
        ' The object is reused for code 7 with a negative PIS rate, which must be stored and read
        ' back unchanged.
        grupo.Codigo = 7 : grupo.Nome = "Lubrificantes" : grupo.AliquotaPis = -0.5D
        Assert.True(grupo.Incluir())
        Dim lido As New cGrupo()
        Assert.True(lido.LocalizarCodigo(5))
        Assert.Equal("5656", lido.CfopSaida)
        Assert.Equal(7.6D, lido.AliquotaCofins)
        Assert.Equal(1.65D, lido.AliquotaPis)
        Assert.Equal("04", lido.CstPisSaida)
        ' From code 5 the next record is code 7.
        Assert.True(lido.LocalizarProximo())
        Assert.Equal(-0.5D, lido.AliquotaPis)
        Assert.False(lido.LocalizarProximo())
        lido.AliquotaCofins = 3D
        Assert.True(lido.Alterar(7))
        ' Convert.ToDecimal accepts whatever numeric type the column comes back as.
        Assert.Equal(3D, Convert.ToDecimal(Consulta(Banco, "SELECT [Aliquota COFINS] FROM Grupo WHERE Codigo = 7")))
        ' The base register works on the same table, each reading the other's rows.
        Dim basico As New cCadastroPadrao With {.Codigo = 9, .Nome = "Diversos"}
        Assert.True(basico.Incluir())
        Assert.True(basico.LocalizarCodigo(7))
        Assert.Equal("Lubrificantes", basico.Nome)
        ' The last record is code 9, written by the base class.
        Assert.True(lido.LocalizarUltimo())
        Assert.Equal("Diversos", lido.Nome)
        Assert.Equal("", lido.CfopSaida)   ' the base register leaves the fiscal columns NULL
        ' The NULL rate left by the base class reads back as 0.
        Assert.Equal(0D, lido.AliquotaPis)
        Assert.True(lido.Excluir(5))
        Assert.False(lido.LocalizarCodigo(5))
        ' Codes 7 and 9 remain.
        Assert.Equal(2, lido.MontaDS("SELECT * FROM Grupo").Tables("Grupo").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub ListaServico_GuardaADescricao()
        ' The description contains apostrophes, which must be saved and read back as written.
        Assert.True(New cListaServico With {.Codigo = 107, .Nome = "Suporte", .Descricao = "Suporte tecnico em informatica, inclusive 'help desk'"}.Incluir())
        Dim servico As New cListaServico()
        Assert.True(servico.LocalizarCodigo(107))
        Assert.Equal("Suporte tecnico em informatica, inclusive 'help desk'", servico.Descricao)
        servico.Descricao = "Outra"
        Assert.True(servico.Alterar(107))
        Assert.Equal("Outra", Consulta(Banco, "SELECT Descricao FROM ListaServico WHERE Codigo = 107"))
        ' A service kept with no description reads back with none.
        Assert.True(New cListaServico With {.Codigo = 108, .Nome = "Outro"}.Incluir())
        Assert.True(servico.LocalizarCodigo(108))
        ' A description that was never set reads back as Nothing rather than as "", unlike
        ' cGrupo's NULL fiscal text columns.
        Assert.Null(servico.Descricao)
    End Sub

    <Fact>
    Public Sub Historico_NavegaDentroDaEmpresa()
        For Each item As Object() In {New Object() {1, 1, "D", "Pagamento"}, New Object() {1, 2, "C", "Recebimento"}, New Object() {2, 1, "C", "Outra empresa"}}
            ' Company 1 gets codes 1 and 2, and company 2 gets code 1, so the key is company plus
            ' code.
            Assert.True(New cHistorico With {.Empresa = item(0), .Codigo = item(1), .Natureza = item(2), .Nome = item(3)}.Incluir())
        Next
        ' Setting Empresa confines browsing to company 1's two records.
        Dim historico As New cHistorico With {.Empresa = 1}
        Assert.True(historico.LocalizarPrimeiro())
        Assert.Equal("Pagamento", historico.Nome)
        Assert.True(historico.LocalizarProximo())
        Assert.Equal("C", historico.Natureza)
        Assert.False(historico.LocalizarProximo())
        Assert.True(historico.LocalizarAnterior())
        Assert.False(historico.LocalizarAnterior())
        ' The last record of company 2 is that company's code 1.
        Assert.True(historico.LocalizarUltimo(2))
        Assert.Equal("Outra empresa", historico.Nome)
        Assert.True(historico.LocalizarNome(1, "Recebimento"))
        Assert.Equal(CShort(2), historico.Codigo)
        ' Code 2 exists only in company 1.
        Assert.False(historico.LocalizarCodigo(2, 2))
        historico.Nome = "Recebimento de cliente"
        Assert.True(historico.Alterar(1, 2))
        Assert.True(historico.LocalizarCodigo(1, 2))
        Assert.Equal("Recebimento de cliente", historico.Nome)
        Assert.True(historico.Excluir(1, 2))
        ' Three rows minus one deleted leaves two, across both companies.
        Assert.Equal(2, historico.MontaDS("SELECT * FROM Historico").Tables("Historico").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub CidadeIBGE_CodigoTextoENomePorUF()
        Assert.True(New cCidadeIBGE With {.Codigo = "5208707", .Nome = "Goiania", .UF = "GO"}.Incluir())
        Assert.True(New cCidadeIBGE With {.Codigo = "3550308", .Nome = "Sao Paulo", .UF = "SP"}.Incluir())
        Dim cidade As New cCidadeIBGE()
        ' The name search is scoped by UF, so the same name under SP is not found.
        Assert.True(cidade.LocalizarNome("GO", "Goiania"))
        Assert.Equal("5208707", cidade.Codigo)
        Assert.False(cidade.LocalizarNome("SP", "Goiania"))
        ' The first record is code "3550308" (SP), so browsing follows the text code, not the name
        ' or the UF.
        Assert.True(cidade.LocalizarPrimeiro())
        Assert.Equal("SP", cidade.UF)
        Assert.True(cidade.LocalizarProximo())
        Assert.False(cidade.LocalizarProximo())
        Assert.True(cidade.LocalizarAnterior())
        Assert.True(cidade.LocalizarUltimo())
        cidade.Nome = "Goiania (GO)"
        Assert.True(cidade.Alterar("5208707"))
        Assert.True(cidade.LocalizarCodigo("5208707"))
        Assert.Equal("Goiania (GO)", cidade.Nome)
        Assert.True(cidade.Excluir("3550308"))
        Assert.Single(cidade.MontaDS("SELECT * FROM CidadeIBGE").Tables("CidadeIBGE").Rows)
    End Sub

    <Fact>
    Public Sub Vencimento_GravaAsTresFaixas()
        ' Each record holds three day bands, each with a start day, an end day and a due day.
        Dim regra As New cVencimento With {.Codigo = 1, .Dia1Inicial = 1, .Dia1Final = 10, .Dia1Vencimento = 15, .Dia2Inicial = 11,
            .Dia2Final = 20, .Dia2Vencimento = 25, .Dia3Inicial = 21, .Dia3Final = 31, .Dia3Vencimento = 5}
        Assert.True(regra.Incluir())
        ' Only Codigo and the third due day change for the second record; the other bands carry
        ' over.
        regra.Codigo = 2 : regra.Dia3Vencimento = 10
        Assert.True(regra.Incluir())
        Dim lida As New cVencimento()
        Assert.True(lida.LocalizarPrimeiro())
        ' CShort matches the Short properties, since Assert.Equal needs both sides to be of the
        ' same type.
        Assert.Equal(CShort(20), lida.Dia2Final)
        Assert.Equal(CShort(5), lida.Dia3Vencimento)
        Assert.True(lida.LocalizarProximo())
        Assert.False(lida.LocalizarProximo())
        Assert.True(lida.LocalizarAnterior())
        Assert.True(lida.LocalizarUltimo())
        Assert.Equal(CShort(10), lida.Dia3Vencimento)
        Assert.False(lida.LocalizarCodigo(9))
        lida.Dia1Vencimento = 12
        Assert.True(lida.Alterar(2))
        Assert.True(lida.LocalizarCodigo(2))
        Assert.Equal(CShort(12), lida.Dia1Vencimento)
        Assert.True(lida.Excluir(1))
        Assert.Single(lida.MontaDS("SELECT * FROM Vencimento").Tables("Vencimento").Rows)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub MalaDireta_LocalizaECarregaOContato()
        Dim contato As New cMalaDireta With {.Codigo = 1, .NomeRazaoSocial = "Posto D'Ouro", .Endereco = "Rua 1", .Bairro = "Centro",
            .Cidade = "Goiania", .UnidadeFederativa = "GO", .CEP = "74000-000", .Telefone1 = "6232220000",
            .DataNascimento = New Date(1980, 3, 15), .CPFCNPJ = "00.000.000/0001-00", .Telefone2 = "", .Fax = "",
            .PessoaparaContato = "Joao", .Email = "posto@example.com"}
        Assert.True(contato.Incluir())
        ' Nothing for a Date is Date.MinValue, which is what reads back below.
        contato.Codigo = 2 : contato.NomeRazaoSocial = "Sem aniversario" : contato.DataNascimento = Nothing
        Assert.True(contato.Incluir())
        Dim lido As New cMalaDireta()
        ' The name contains an apostrophe, so the search must carry the quote through intact.
        Assert.True(lido.LocalizarNome("Posto D'Ouro"))
        Assert.Equal(New Date(1980, 3, 15), lido.DataNascimento)
        Assert.Equal("posto@example.com", lido.Email)
        Assert.True(lido.LocalizarProximo())
        Assert.Equal(Date.MinValue, lido.DataNascimento)
        Assert.False(lido.LocalizarProximo())
        Assert.True(lido.LocalizarAnterior())
        Assert.True(lido.LocalizarUltimo())
        Assert.True(lido.LocalizarPrimeiro())
        Assert.False(lido.LocalizarCodigo(9))
        lido.Cidade = "Anapolis"
        Assert.True(lido.Alterar(1))
        Assert.True(lido.LocalizarCodigo(1))
        Assert.Equal("Anapolis", lido.Cidade)
        Assert.True(lido.Excluir(2))
        ' The class works on the table Mala_Direta, and one record remains after the deletion.
        Assert.Single(lido.MontaDS("SELECT * FROM Mala_Direta").Tables("Mala_Direta").Rows)
        Assert.Empty(Mensagens)
    End Sub

End Class
