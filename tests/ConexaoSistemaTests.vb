' Connection, settings and system tables: the SQL formatters in both modes, CConexao and the cloud
' connection, and the system registers, run as the program runs them.
Public Class ConexaoSistemaTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' Path of the local data file. The tests read it directly through Consulta, so they can check
    ''' what the classes actually wrote without relying on the classes' own reads.
    ''' </summary>
    Private ReadOnly Property Banco As String
        Get
            Return PastaDados & "sgp_data.mdb"
        End Get
    End Property

    ' The cloud catalog sgp_nuvem, opened through cConexaoNuvem.
    Private Function AbreNuvem() As cConexaoNuvem
        ' The catalog file has to exist before cConexaoNuvem is constructed, because its
        ' constructor opens the connection at once. Later assertions count rows in this same file.
        CriaBanco(Path.Combine(PastaSqlServer, "sgp_nuvem.db"))
        Return New cConexaoNuvem()
    End Function

#Region "Formatters, CConexao, cConexaoNuvem, CriaLogRN"

    ''' <summary>
    ''' Runs the same sequence once under each database mode, so both SQL formatters must produce
    ''' statements that round-trip the same values. AbreModo returns the data file path that is used
    ''' for the direct count at the end.
    ''' </summary>
    <Theory>
    <InlineData("ACCESS")>
    <InlineData("SQLSERVER")>
    Public Sub ConfiguracaoDiversa_GravaELeDataHoraValorBooleanoTexto(ByVal pGerenciador As String)
        Dim arquivo As String = AbreModo(pGerenciador)
        ' The name and text hold apostrophes, so every statement built from them must escape
        ' quotes. The hour sits on year 1 with only a time part, and the decimal has four places,
        ' to test exact date, time and decimal round-trips.
        Dim config As New cConfiguracaoDiversa With {.Empresa = 1, .Nome = "Preco D'agua", .CampoUtilizado = "Valor",
            .QuantidadeCasaDecimal = 3, .QuantidadeCaracter = 10, .Data = New Date(2023, 12, 25),
            .Hora = New Date(1, 1, 1, 14, 35, 20), .Codigo = 123456, .Valor = 1234.5678D, .Verdadeiro = True, .Texto = "Don't"}
        Assert.True(config.Incluir())
        ' Reuses the same object for a second record. Its Data and Hora are set to Nothing, and
        ' the test later expects Data to come back as Date.MinValue.
        config.Nome = "Zeta" : config.Data = Nothing : config.Hora = Nothing : config.Valor = -2.5D : config.Verdadeiro = False
        Assert.True(config.Incluir())
        Dim lida As New cConfiguracaoDiversa()
        Assert.True(lida.LocalizarCodigo(1, "Preco D'agua"))
        Assert.Equal(New Date(2023, 12, 25), lida.Data)
        ' Only the time of day is compared, so the date part stored along with a time value does
        ' not matter here.
        Assert.Equal(New TimeSpan(14, 35, 20), lida.Hora.TimeOfDay)
        Assert.Equal(1234.5678D, lida.Valor)
        Assert.True(lida.Verdadeiro)
        Assert.Equal("Don't", lida.Texto)
        Assert.Equal(123456, lida.Codigo)
        ' From the first key, LocalizarProximo moves to "Zeta", the second record under company 1,
        ' which also sorts after "Preco D'agua" by name.
        Assert.True(lida.LocalizarProximo())
        Assert.Equal(-2.5D, lida.Valor)
        Assert.False(lida.Verdadeiro)
        Assert.Equal(Date.MinValue, lida.Data)
        ' Past the last record, LocalizarProximo returns False and leaves a record that
        ' LocalizarAnterior can still step back from.
        Assert.False(lida.LocalizarProximo())
        Assert.True(lida.LocalizarAnterior())
        Assert.True(lida.LocalizarUltimo(1))
        Assert.Equal("Zeta", lida.Nome)
        Assert.True(lida.LocalizarPrimeiro())
        ' Both records belong to company 1, so a lookup with company 2 fails even though the name
        ' exists. The lookup matches both key parts.
        Assert.False(lida.LocalizarCodigo(2, "Zeta"))
        ' 1899-12-30 is the OLE Automation zero date. Giving Hora that date part checks that the
        ' time alone is kept and read back.
        lida.Hora = New Date(1899, 12, 30, 8, 5, 0) : lida.Data = New Date(2024, 1, 31)
        Assert.True(lida.Alterar(1, "Preco D'agua"))
        Assert.True(lida.LocalizarCodigo(1, "Preco D'agua"))
        Assert.Equal(New TimeSpan(8, 5, 0), lida.Hora.TimeOfDay)
        Assert.Equal(New Date(2024, 1, 31), lida.Data)
        ' After deleting "Zeta", one row is left. This is confirmed both through MontaDS and by a
        ' direct count on the data file.
        Assert.True(lida.Excluir(1, "Zeta"))
        Assert.Single(lida.MontaDS("SELECT * FROM ConfiguracaoDiversa").Tables("ConfiguracaoDiversa").Rows)
        Assert.Equal(1L, Consulta(arquivo, "SELECT COUNT(*) FROM ConfiguracaoDiversa"))
        ' Nothing in the whole sequence raised a message, in either mode.
        Assert.Empty(Mensagens)
    End Sub

    <Theory>
    <InlineData("ACCESS")>
    <InlineData("SQLSERVER")>
    Public Sub IntegracaoNuvem_CadastroComDataHoraNaNuvem(ByVal pGerenciador As String)
        ' The cloud connection object returned by AbreNuvem is not kept. The row count at the end
        ' is taken from the cloud catalog file, which shows that cIntegracaoNuvem writes there and
        ' not to the local file.
        AbreModo(pGerenciador)
        AbreNuvem()
        Dim dia As New Date(2024, 3, 15, 14, 30, 0)   ' Data keeps its time, and is found by it
        Dim integracao As New cIntegracaoNuvem With {.Empresa = 1, .Data = dia, .NomeTabela = "Cliente",
            .ChaveAcesso = "1|D'Avila", .TipoOperacao = "I", .IntegradoEm = New Date(2024, 3, 15, 10, 20, 30)}
        Assert.True(integracao.Incluir())
        ' The second record differs only in its access key. It has an empty IntegradoEm, which is
        ' expected back as Date.MinValue.
        integracao.ChaveAcesso = "2" : integracao.IntegradoEm = Nothing
        Assert.True(integracao.Incluir())
        Dim lida As New cIntegracaoNuvem()
        Assert.True(lida.LocalizarCodigo(1, dia, "Cliente", "1|D'Avila", "I"))
        Assert.Equal(New Date(2024, 3, 15, 10, 20, 30), lida.IntegradoEm)
        ' The same key one day later is not found, so Data, time included, takes part in the key
        ' match.
        Assert.False(lida.LocalizarCodigo(1, dia.AddDays(1), "Cliente", "1|D'Avila", "I"))
        Assert.True(lida.LocalizarCodigo(1, dia, "Cliente", "2", "I"))
        Assert.Equal(Date.MinValue, lida.IntegradoEm)
        lida.TipoOperacao = "A" : lida.IntegradoEm = New Date(2024, 3, 16, 8, 0, 0)
        ' Alterar is passed the old key, ending in "I", while the object now holds "A". The lookup
        ' with "A" below succeeds, so the key column itself is rewritten.
        Assert.True(lida.Alterar(1, dia, "Cliente", "2", "I"))
        ' No row has the access key "3", and Alterar returns False. It reports whether a row
        ' matched, not just whether the command ran.
        Assert.False(lida.Alterar(1, dia, "Cliente", "3", "I"))
        Assert.True(lida.LocalizarCodigo(1, dia, "Cliente", "2", "A"))
        Assert.Equal(New Date(2024, 3, 16, 8, 0, 0), lida.IntegradoEm)
        Assert.True(lida.Excluir(1, dia, "Cliente", "2", "A"))
        ' Deleting a key that is already gone returns False.
        Assert.False(lida.Excluir(1, dia, "Cliente", "2", "A"))
        Assert.Single(lida.MontaDS("SELECT * FROM IntegracaoNuvem").Tables("IntegracaoNuvem").Rows)
        ' The count runs against the cloud catalog file, where exactly one of the two inserted
        ' rows remains.
        Assert.Equal(1L, Consulta(Path.Combine(PastaSqlServer, "sgp_nuvem.db"), "SELECT COUNT(*) FROM IntegracaoNuvem"))
    End Sub

    <Fact>
    Public Sub Conexao_TransacaoDesfeitaSomeEConfirmadaFica()
        ' The first insert runs inside a transaction that is rolled back. The second runs inside
        ' one that is committed, on the same shared connection.
        Conexao.IniciaTransacao()
        Assert.True(New cBanco With {.Codigo = 1, .Nome = "Desfeito"}.Incluir())
        Conexao.DesfazTransacao()
        Conexao.IniciaTransacao()
        Assert.True(New cBanco With {.Codigo = 2, .Nome = "Confirmado"}.Incluir())
        Conexao.ConfirmaTransacao()
        ' Code 1 is absent after the rollback. The direct query then returns the single remaining
        ' name, and the count of 1 shows that only the committed row reached the file.
        Assert.False(New cBanco().LocalizarCodigo(1))
        Assert.Equal("Confirmado", Consulta(Banco, "SELECT Nome FROM Bancos"))
        Assert.Equal(1L, Consulta(Banco, "SELECT COUNT(*) FROM Bancos"))
    End Sub

    <Fact>
    Public Sub Conexao_FechaReabreETempoLimite()
        ' With nothing configured, the command timeout reported is 15.
        Assert.Equal(15, Conexao.TimeOut())
        Assert.True(Conexao.FechaConexao())
        ' While the connection is closed, the command returns False instead of throwing. It adds
        ' exactly one message, whose text contains "ExecutaComandoSemRetorno".
        Assert.False(Conexao.ExecutaComandoSQLSemRetorno("DELETE FROM Bancos", 30))
        Assert.Contains("ExecutaComandoSemRetorno", Mensagens.Single())
        ' Reopening restores the same connection object, and the identical command then succeeds.
        Assert.True(Conexao.AbreConexao())
        Assert.True(Conexao.ExecutaComandoSQLSemRetorno("DELETE FROM Bancos", 30))
    End Sub

    <Fact>
    Public Sub ConexaoNuvem_AbreOCatalogoDoIniERodaComandos()
        ' Writes an ini with ACCESS mode, the suffix "02" and the server name. The catalog name is
        ' "sgp_nuvem" plus that suffix, which is why the file created next is sgp_nuvem02.db.
        EscreveIni("ACCESS", "02", "servidor")
        CriaBanco(Path.Combine(PastaSqlServer, "sgp_nuvem02.db"))
        Dim nuvem As New cConexaoNuvem()
        Assert.Equal("servidor", nuvem.IpBancoDados)
        Assert.Contains("INITIAL CATALOG=sgp_nuvem02;", nuvem.StringConexao)
        ' The constructor alone leaves the connection open, with no separate open call.
        Assert.Equal(ConnectionState.Open, nuvem.ConexaoNuvem.State)
        Assert.Equal(15, nuvem.TimeOut())
        Assert.True(nuvem.ExecutaComandoSQLSemRetorno("INSERT INTO Bancos (Codigo, Nome) VALUES (1, 'Nuvem')", 30))
        Assert.True(nuvem.ExecutaComandoSQLSemRetorno("INSERT INTO Bancos (Codigo, Nome) VALUES (2, 'Outro')", 30))
        ' Returns the first column of the first row, here the name for code 2.
        Assert.Equal("Outro", nuvem.MontaDsComApenas1Retorno("SELECT Nome FROM Bancos WHERE Codigo = 2", 30))
        Assert.Equal(2, nuvem.MontaDS("SELECT * FROM Bancos", "Bancos").Tables("Bancos").Rows.Count)
        ' The local data file still has no Bancos rows, so cloud commands never touch the local
        ' database even in ACCESS mode.
        Assert.Equal(0L, Consulta(Banco, "SELECT COUNT(*) FROM Bancos"))
        ' A failed command returns False and a failed query returns Nothing. Each adds one
        ' message, giving the count of 2.
        Assert.False(nuvem.ExecutaComandoSQLSemRetorno("INSERT INTO Inexistente VALUES (1)", 30))
        Assert.Null(nuvem.MontaDS("SELECT * FROM Inexistente", "X"))
        Assert.Equal(2, Mensagens.Count)
        ' Its transaction calls: a rolled-back delete is undone, a committed one stays.
        nuvem.IniciaTransacao()
        ' The delete of code 1 is rolled back and the delete of code 2 is committed. The
        ' concatenated names left in the catalog file are therefore only "Nuvem".
        Assert.True(nuvem.ExecutaComandoSQLSemRetorno("DELETE FROM Bancos WHERE Codigo = 1", 30))
        nuvem.DesfazTransacao()
        nuvem.IniciaTransacao()
        Assert.True(nuvem.ExecutaComandoSQLSemRetorno("DELETE FROM Bancos WHERE Codigo = 2", 30))
        nuvem.ConfirmaTransacao()
        Assert.Equal("Nuvem", Consulta(Path.Combine(PastaSqlServer, "sgp_nuvem02.db"), "SELECT group_concat(Nome) FROM Bancos"))
    End Sub

    <Fact>
    Public Sub CriaLogRN_AcrescentaNoLogDoDiaNaPastaDosDados()
        Dim usuario As New cUsuario With {.Nome = "Ninguem"}
        ' Both updates target codes that do not exist, so each fails. Each failure appends two
        ' lines to the log instead of showing a message, giving four lines in all.
        Assert.False(usuario.Alterar(98))
        Assert.False(usuario.Alterar(99))
        ' The log file is named SGP_RN_ plus the current date as day_month_year, and it is written
        ' to the data folder.
        Dim log As String = Path.Combine(PastaDados, "SGP_RN_" & Now.ToString("dd_MM_yyyy") & ".LOG")
        Dim linhas() As String = File.ReadAllLines(log)
        Assert.Equal(4, linhas.Length)
        ' The first line is the time, the class and method, and the error text, joined by " - ".
        Assert.Matches("^\d\d:\d\d:\d\d - cUsuario:Alterar - Erro ao alterar registro\.$", linhas(0))
        ' The last line ends with the failing SQL. Empty dates are written as Null, empty strings
        ' as '', and a zero access type as 0.
        Assert.EndsWith("Detalhe:" & "UPDATE Usuario SET Nome = 'Ninguem', [Hora de Entrada] = Null, [Hora de Saida] = Null, Situacao = '', Senha = '', [Tipo de Acesso] = 0, [Data da Alteracao da Senha] = Null WHERE Codigo = 99", linhas(3))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub ChamaDrive_PastaInexistenteAvisa()
        Dim ini As String = Path.Combine(Pasta, "drives", "c", "Exemplo.Net", "Sgp.ini")
        ' Rewrites the ini so that the data directory points at a folder that does not exist.
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("Diretorio BD=" & PastaDados, "Diretorio BD=" & Pasta & "/naoexiste/"))
        Dim conexaoErrada As New CConexao()
        ' Diretorio still takes the configured path even though the folder is missing.
        Assert.Equal(Pasta & "/naoexiste/", conexaoErrada.Diretorio)
        ' The failed drive change adds exactly one message naming ChamaDrive.
        Assert.Contains("ChamaDrive", Mensagens.Single())
        ' The working directory stays at the data folder, compared without its trailing slash.
        Assert.Equal(PastaDados.TrimEnd("/"c), Directory.GetCurrentDirectory())
    End Sub

#End Region

#Region "System registers"

    <Fact>
    Public Sub VersaoBancoDados_CopiaDaReferenciaERodaOsScripts()
        ' Two local version rows, 1.0/1 and 1.0/2, are stored as already applied.
        Dim versao As New cVersaoBancoDados With {.Versao = "1.0", .Ordem = 1, .StringComando = "-", .Descricao = "Inicial", .Atualizado = True}
        Assert.True(versao.Incluir())
        versao.Ordem = 2
        Assert.True(versao.Incluir())
        ' Before any reference database exists under the drives folder, copying returns False.
        Assert.False(versao.AtualizaVersaoBD(True))
        Dim referencia As String = Path.Combine(Pasta, "drives", "c", "Cerrado.Net", "sgp_data.mdb")
        CriaBanco(referencia)
        ' The reference holds the two local rows plus 1.0/3, which creates a table, and 1.1/1,
        ' which inserts into that table. The second script depends on the first one running
        ' earlier.
        Consulta(referencia, "INSERT INTO VersaoBancoDados VALUES ('1.0', 1, '-', 'Inicial', 1), ('1.0', 2, '-', 'Inicial', 1), " &
                 "('1.0', 3, 'CREATE TABLE Teste (Valor INTEGER)', 'Cria Teste', 1), ('1.1', 1, 'INSERT INTO Teste VALUES (7)', 'Grava 7', 1)")
        ' Every local row is marked applied, so no update is pending yet.
        Assert.False(versao.ExisteAtualizacao())
        ' With False, the call returns True because newer rows exist, yet the local count stays at
        ' 2. Only the True call below copies the rows.
        Assert.True(versao.AtualizaVersaoBD(False))
        Assert.Equal(2L, Consulta(Banco, "SELECT COUNT(*) FROM VersaoBancoDados"))
        Assert.True(versao.AtualizaVersaoBD(True))
        ' After the copy, updates are pending, so the copied rows count as not yet applied.
        Assert.True(versao.ExisteAtualizacao())
        ' Runs each pending script, marks it applied and saves it by its key, until none is left.
        ' The loop ends on 1.1, so 1.0/3 ran before 1.1/1 and the table existed before the insert.
        While versao.LocalizarPrimeiroAtualizar()
            Assert.True(versao.ExecutaComandoSQL(versao.StringComando))
            versao.Atualizado = True
            Assert.True(versao.Alterar(versao.Versao, versao.Ordem))
        End While
        Assert.Equal("1.1", versao.Versao)
        Assert.False(versao.ExisteAtualizacao())
        ' Once everything is applied and copied, there is nothing newer, so it returns False.
        Assert.False(versao.AtualizaVersaoBD(False))
        Assert.Equal(7L, Consulta(Banco, "SELECT Valor FROM Teste"))
        ' Running the CREATE again fails, returning False with one message that contains the
        ' command text.
        Assert.False(versao.ExecutaComandoSQL("CREATE TABLE Teste (Valor INTEGER)"))
        Assert.Contains("CREATE TABLE Teste", Mensagens.Single())
    End Sub

    <Fact>
    Public Sub VersaoBancoDados_NavegaPorVersaoEOrdem()
        For Each chave As Object() In {New Object() {"1.0", 1}, New Object() {"1.0", 2}, New Object() {"1.1", 1}}
            ' Three keys are inserted with an empty command and an apostrophe in the description.
            Assert.True(New cVersaoBancoDados With {.Versao = chave(0), .Ordem = chave(1), .StringComando = "", .Descricao = "D'escricao"}.Incluir())
        Next
        Dim versao As New cVersaoBancoDados()
        ' Navigation follows Versao and then Ordem: 1.0/1, 1.0/2, 1.1/1. Stepping past either end
        ' returns False.
        Assert.True(versao.LocalizarPrimeiro())
        Assert.Equal(CShort(1), versao.Ordem)
        Assert.True(versao.LocalizarProximo())
        Assert.Equal("1.0", versao.Versao)
        Assert.Equal(CShort(2), versao.Ordem)
        Assert.True(versao.LocalizarProximo())
        Assert.Equal("1.1", versao.Versao)
        Assert.False(versao.LocalizarProximo())
        Assert.True(versao.LocalizarAnterior())
        Assert.Equal(CShort(2), versao.Ordem)
        Assert.True(versao.LocalizarPrimeiro())
        Assert.Equal("1.0", versao.Versao)
        Assert.Equal(CShort(1), versao.Ordem)
        Assert.False(versao.LocalizarAnterior())
        Assert.True(versao.LocalizarUltimo("1.1", 1))
        Assert.Equal("1.1", versao.Versao)
        ' The last version is found, whatever key is passed.
        Assert.True(versao.LocalizarUltimo("1.0", 2))
        Assert.Equal("1.1", versao.Versao)
        Assert.Equal(CShort(1), versao.Ordem)
        ' A version that is not stored is not found, even with an existing Ordem.
        Assert.False(versao.LocalizarCodigo("2.0", 1))
        Assert.True(versao.LocalizarCodigo("1.0", 2))
        Assert.Equal("D'escricao", versao.Descricao)
        Assert.True(versao.Excluir("1.0", 2))
        ' After deleting 1.0/2, two of the three rows remain.
        Assert.Equal(2, versao.MontaDS("SELECT * FROM VersaoBancoDados").Tables("VersaoBancoDados").Rows.Count)
    End Sub

    <Fact>
    Public Sub Setup_Cadastro()
        Assert.True(New cSetup With {.Codigo = 1, .TipoFormulario = 2}.Incluir())
        Assert.True(New cSetup With {.Codigo = 2, .TipoFormulario = 5}.Incluir())
        ' This object carries only TipoFormulario. Alterar(1) applies it to the record whose key
        ' is passed in, not to a loaded record.
        Dim setup As New cSetup With {.TipoFormulario = 3}
        Assert.True(setup.Alterar(1))
        Assert.False(setup.LocalizarCodigo(9))
        Assert.True(setup.LocalizarCodigo(1))
        Assert.Equal(CShort(3), setup.TipoFormulario)
        Assert.True(setup.Excluir(2))
        Assert.False(setup.LocalizarCodigo(2))
    End Sub

    <Fact>
    Public Sub Configuracao_CadastroEProximaSolicitacaoTEF()
        Dim config As New cConfiguracao With {.Empresa = 1, .QuantidadePeriodos = 3, .CustoDuplicata = 2.75D, .AnoEsquerda = 10.5D,
            .OutrasConfiguracoes = "x'y", .MensagemCobranca = "Pague", .ProgramacaoAntiga = True,
            .HoraFechamento1 = New Date(1, 1, 1, 6, 0, 0), .HoraFechamento2 = New Date(1, 1, 1, 14, 0, 0),
            .ControleSolicitacaoTEF = 41, .NomeclaturaCaixa = "Turno", .BloqueiaVendaPeloSubEstoque = True, .NumeroDuplicata = 500}
        Assert.True(config.Incluir())
        ' The second company starts with a TEF counter of 0.
        config.Empresa = 2 : config.ControleSolicitacaoTEF = 0
        Assert.True(config.Incluir())
        ' Each call adds one to company 1's stored counter, saves it and returns it: 41 becomes
        ' 42, then 43.
        Assert.Equal(42, config.ProximaSolicitacaoTEF(1))
        Assert.Equal(43, config.ProximaSolicitacaoTEF(1))
        ' Company 9 has no row. The call still returns 1 but adds one "Registro não foi alterado!"
        ' message, so nothing was saved.
        Assert.Equal(1, config.ProximaSolicitacaoTEF(9))
        Assert.Contains("Registro não foi alterado!", Mensagens.Single())
        Dim lida As New cConfiguracao()
        Assert.True(lida.LocalizarCodigo(1))
        ' The stored counter is 43 after the two calls, which shows each call persisted its value.
        Assert.Equal(43, lida.ControleSolicitacaoTEF)
        Assert.Equal(44, lida.ProximaSolicitacaoTEF(1))
        Assert.Equal(2.75D, lida.CustoDuplicata)
        Assert.Equal("x'y", lida.OutrasConfiguracoes)
        Assert.Equal(New TimeSpan(14, 0, 0), lida.HoraFechamento2.TimeOfDay)
        ' HoraFechamento3 and ImprimirReducaoZ were never set, so they read back as Date.MinValue
        ' and False.
        Assert.Equal(Date.MinValue, lida.HoraFechamento3)
        Assert.True(lida.ProgramacaoAntiga)
        Assert.False(lida.ImprimirReducaoZ)
        Assert.True(lida.BloqueiaVendaPeloSubEstoque)
        lida.NomeclaturaCaixa = "Caixa" : lida.AnoEsquerda = 11D
        Assert.True(lida.Alterar(1))
        Assert.True(lida.LocalizarCodigo(1))
        Assert.Equal("Caixa", lida.NomeclaturaCaixa)
        ' The counter advanced to 44 by the call above survives the Alterar, together with the
        ' changed name and decimal.
        Assert.Equal(44, lida.ControleSolicitacaoTEF)
        Assert.Equal(11D, lida.AnoEsquerda)
        Assert.Equal(New TimeSpan(6, 0, 0), lida.HoraFechamento1.TimeOfDay)
        Assert.True(lida.Excluir(2))
        Assert.False(lida.LocalizarCodigo(2))
    End Sub

    <Fact>
    Public Sub ConfiguracaoCheque_Cadastro()
        ' The key is company plus cheque type. The second row sets only ValorSuperior.
        Assert.True(New cConfiguracaoCheque With {.Empresa = 1, .TipoCheque = 1, .ValorSuperior = 1.25D, .AnoEsquerda = 14.5D}.Incluir())
        Assert.True(New cConfiguracaoCheque With {.Empresa = 1, .TipoCheque = 2, .ValorSuperior = 2D}.Incluir())
        Dim cheque As New cConfiguracaoCheque()
        Assert.True(cheque.LocalizarCodigo(1, 1))
        Assert.Equal(1.25D, cheque.ValorSuperior)
        Assert.Equal(14.5D, cheque.AnoEsquerda)
        ' Company 2 has no cheque rows, so type 1 alone does not match.
        Assert.False(cheque.LocalizarCodigo(2, 1))
        cheque.MesEsquerda = 3.5D
        Assert.True(cheque.Alterar(1, 1))
        Assert.True(cheque.LocalizarCodigo(1, 1))
        Assert.Equal(3.5D, cheque.MesEsquerda)
        ' Deletes only type 2, so company 1's type 1 row stays.
        Assert.True(cheque.Excluir(1, 2))
        Assert.False(cheque.LocalizarCodigo(1, 2))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Dados_Cadastro()
        Assert.True(New cDados With {.Codigo = 1, .Empresa = 1, .ContaBancaria = "12345-6", .Empresa2 = 2}.Incluir())
        ' The second record sets no account, which is read back as an empty string.
        Assert.True(New cDados With {.Codigo = 2, .Empresa = 3}.Incluir())
        Dim dados As New cDados()
        Assert.True(dados.LocalizarCodigo(1))
        Assert.Equal("12345-6", dados.ContaBancaria)
        Assert.Equal(CShort(2), dados.Empresa2)
        Assert.False(dados.LocalizarCodigo(9))
        dados.ContaBancaria = "999"
        Assert.True(dados.Alterar(1))
        ' Loading record 2 replaces every field on the object, including the account just changed,
        ' which the direct query confirms was saved for record 1.
        Assert.True(dados.LocalizarCodigo(2))
        Assert.Equal("", dados.ContaBancaria)
        Assert.Equal("999", Consulta(Banco, "SELECT [Conta Bancaria] FROM Dados WHERE Codigo = 1"))
    End Sub

    <Fact>
    Public Sub LiberacaoDigitacao_Cadastro()
        ' The key is company plus movement type. The periods are strings.
        Assert.True(New cLiberacaoDigitacao With {.Empresa = 1, .TipoMovimento = 1, .DataInicial = New Date(2024, 1, 1),
            .DataFinal = New Date(2024, 1, 31), .PeriodoInicial = "1", .PeriodoFinal = "3"}.Incluir())
        Assert.True(New cLiberacaoDigitacao With {.Empresa = 1, .TipoMovimento = 2, .DataInicial = New Date(2024, 2, 1),
            .DataFinal = New Date(2024, 2, 29), .PeriodoInicial = "1", .PeriodoFinal = "1"}.Incluir())
        Dim liberacao As New cLiberacaoDigitacao()
        Assert.True(liberacao.LocalizarCodigo(1, 2))
        Assert.Equal(New Date(2024, 2, 29), liberacao.DataFinal)
        Assert.False(liberacao.LocalizarCodigo(2, 2))
        liberacao.DataFinal = New Date(2024, 3, 10)
        Assert.True(liberacao.Alterar(1, 2))
        Assert.True(liberacao.LocalizarCodigo(1, 2))
        Assert.Equal(New Date(2024, 3, 10), liberacao.DataFinal)
        Assert.True(liberacao.Excluir(1, 1))
        ' Deleting the same key twice returns False the second time.
        Assert.False(liberacao.Excluir(1, 1))
        Assert.False(liberacao.LocalizarCodigo(1, 1))
        ' An empty date is stored as NULL and read back as the empty date.
        Assert.True(New cLiberacaoDigitacao With {.Empresa = 2, .TipoMovimento = 1, .DataFinal = New Date(2024, 4, 30),
            .PeriodoInicial = "1", .PeriodoFinal = "2"}.Incluir())
        ' This record has no final date, the mirror of the previous one, which has no initial
        ' date.
        Assert.True(New cLiberacaoDigitacao With {.Empresa = 2, .TipoMovimento = 2, .DataInicial = New Date(2024, 5, 1),
            .PeriodoInicial = "2", .PeriodoFinal = "3"}.Incluir())
        Assert.True(liberacao.LocalizarCodigo(2, 1))
        Assert.Equal(Date.MinValue, liberacao.DataInicial)
        Assert.Equal(New Date(2024, 4, 30), liberacao.DataFinal)
        Assert.True(liberacao.LocalizarCodigo(2, 2))
        Assert.Equal(New Date(2024, 5, 1), liberacao.DataInicial)
        Assert.Equal(Date.MinValue, liberacao.DataFinal)
        ' A missing date does not disturb the other fields read from the same row.
        Assert.Equal("3", liberacao.PeriodoFinal)
    End Sub

    <Theory>
    <InlineData("ACCESS")>
    <InlineData("SQLSERVER")>
    Public Sub Auditoria_SequenciaLocalizacaoENavegacao(ByVal pGerenciador As String)
        AbreModo(pGerenciador)
        Dim dia As New Date(2024, 5, 10), hora As New Date(1, 1, 1, 9, 30, 0)
        Dim auditoria As New cAuditoria With {.CodigoUsuario = 1, .Data = dia, .Hora = hora, .NomeInternoPrograma = "frmCliente",
            .Operacao = 1, .Computador = "CAIXA01", .Observacao = "Incluiu cliente D'Avila"}
        ' Inserting the same key fields twice gives the second entry Sequencia 2. Incluir assigns
        ' the next sequence and writes it back to the object.
        Assert.True(auditoria.Incluir())
        Assert.True(auditoria.Incluir())
        Assert.Equal(CShort(2), auditoria.Sequencia)
        auditoria.Operacao = 2
        ' With a different Operacao, the sequence starts again at 1, so it counts within the key
        ' that includes the operation.
        Assert.True(auditoria.Incluir())
        Assert.Equal(CShort(1), auditoria.Sequencia)
        Dim lida As New cAuditoria()
        ' The key order is user, date, hour, sequence, program and operation. Sequence 3 does not
        ' exist.
        Assert.True(lida.LocalizarCodigo(1, dia, hora, 2, "frmCliente", 1))
        Assert.Equal("Incluiu cliente D'Avila", lida.Observacao)
        Assert.False(lida.LocalizarCodigo(1, dia, hora, 3, "frmCliente", 1))
        Assert.True(lida.LocalizarNome("frmCliente"))
        ' Navigation goes by sequence and then operation: (1,1), then (1,2), then (2,1).
        Assert.True(lida.LocalizarPrimeiro())
        Assert.Equal(CShort(1), lida.Sequencia)
        Assert.True(lida.LocalizarProximo())
        Assert.Equal(CShort(2), lida.Operacao)
        Assert.True(lida.LocalizarProximo())
        Assert.Equal(CShort(2), lida.Sequencia)
        Assert.False(lida.LocalizarProximo())
        Assert.True(lida.LocalizarAnterior())
        Assert.Equal(CShort(2), lida.Operacao)
        ' The last entry is found, whatever key is passed.
        Assert.True(lida.LocalizarUltimo(1, dia, hora, 1, "frmCliente", 2))
        Assert.Equal(CShort(2), lida.Sequencia)
        Assert.Equal(CShort(1), lida.Operacao)
        Assert.True(lida.LocalizarCodigo(1, dia, hora, 1, "frmCliente", 2))
        lida.Computador = "CAIXA02"
        Assert.True(lida.Alterar(1, dia, hora, 1, "frmCliente", 2))
        ' Deleting sequence 1, operation 1 leaves two of the three rows.
        Assert.True(lida.Excluir(1, dia, hora, 1, "frmCliente", 1))
        Assert.Equal(2, lida.MontaDS("SELECT * FROM Auditoria").Tables("Auditoria").Rows.Count)
        ' An entry logged at midnight is saved, found by its key and changed.
        auditoria.Hora = New Date(1, 1, 1, 0, 0, 0)
        ' At midnight this entry gets sequence 1 with operation 2, the key that is then found and
        ' changed.
        Assert.True(auditoria.Incluir())
        Assert.True(lida.LocalizarCodigo(1, dia, auditoria.Hora, 1, "frmCliente", 2))
        Assert.True(lida.Alterar(1, dia, auditoria.Hora, 1, "frmCliente", 2))
        Assert.Empty(Mensagens)
    End Sub

    <Theory>
    <InlineData("ACCESS")>
    <InlineData("SQLSERVER")>
    Public Sub Usuario_Cadastro(ByVal pGerenciador As String)
        AbreModo(pGerenciador)
        Assert.True(New cUsuario With {.Codigo = 1, .Nome = "Ana", .HoraEntrada = New Date(1, 1, 1, 7, 0, 0), .HoraSaida = New Date(1, 1, 1, 15, 0, 0),
            .Situacao = "A", .Senha = "s'1", .TipoAcesso = 1, .DataAlteracaoSenha = New Date(2024, 1, 2)}.Incluir())
        ' Bia's entry hour is midnight, which is read back as described further down.
        Assert.True(New cUsuario With {.Codigo = 2, .Nome = "Bia", .HoraEntrada = New Date(1, 1, 1, 0, 0, 0), .HoraSaida = New Date(1, 1, 1, 23, 0, 0),
            .Situacao = "A", .Senha = "x", .TipoAcesso = 2, .DataAlteracaoSenha = New Date(2024, 2, 3)}.Incluir())
        Dim usuario As New cUsuario()
        ' Finds Ana by name. Next is Bia, and stepping past her returns False.
        Assert.True(usuario.LocalizarNome("Ana"))
        Assert.Equal("s'1", usuario.Senha)
        Assert.Equal(New TimeSpan(15, 0, 0), usuario.HoraSaida.TimeOfDay)
        Assert.Equal(New Date(2024, 1, 2), usuario.DataAlteracaoSenha)
        Assert.True(usuario.LocalizarProximo())
        Assert.False(usuario.LocalizarProximo())
        Assert.True(usuario.LocalizarAnterior())
        Assert.True(usuario.LocalizarUltimo())   ' hours from 00:00, stored as NULL, read back whole
        Assert.Equal(CShort(2), usuario.TipoAcesso)
        Assert.Equal(New TimeSpan(23, 0, 0), usuario.HoraSaida.TimeOfDay)
        Assert.True(usuario.LocalizarPrimeiro())
        Assert.False(usuario.LocalizarCodigo(9))
        ' The entry hour is given on the 1899-12-30 zero date, and only its time is checked after
        ' the save.
        usuario.Situacao = "I" : usuario.HoraEntrada = New Date(1899, 12, 30, 8, 0, 0)
        Assert.True(usuario.Alterar(1))
        Assert.True(usuario.LocalizarCodigo(1))
        Assert.Equal("I", usuario.Situacao)
        Assert.Equal(New TimeSpan(8, 0, 0), usuario.HoraEntrada.TimeOfDay)
        ' Deleting Bia leaves only Ana.
        Assert.True(usuario.Excluir(2))
        Assert.Single(usuario.MontaDS("SELECT * FROM Usuario").Tables("Usuario").Rows)
        ' A password never changed: the date is stored as NULL and read back empty.
        Assert.True(New cUsuario With {.Codigo = 3, .Nome = "Caio", .Situacao = "A", .Senha = "y", .TipoAcesso = 1}.Incluir())
        Assert.True(usuario.LocalizarCodigo(3))
        ' Caio was inserted without DataAlteracaoSenha.
        Assert.Equal(Date.MinValue, usuario.DataAlteracaoSenha)
    End Sub

    <Fact>
    Public Sub ConfiguracaoPesquisa_AtualizaIncluiOuAltera()
        Dim pesquisa As New cConfiguracaoPesquisa With {.Programa = "frmCliente", .Campo = "Nome", .Operador = "Like", .Condicao = "'A%'"}
        ' Atualiza inserts when the program has no row and changes the row when it has one. The
        ' third call replaces the operator and leaves two rows in total.
        Assert.True(pesquisa.Atualiza("frmCliente"))
        Assert.True(New cConfiguracaoPesquisa With {.Programa = "frmProduto", .Campo = "Codigo", .Operador = "=", .Condicao = "1"}.Atualiza("frmProduto"))
        pesquisa.Operador = "="
        Assert.True(pesquisa.Atualiza("frmCliente"))
        Dim lida As New cConfiguracaoPesquisa()
        Assert.True(lida.LocalizarPrograma("frmCliente"))
        Assert.Equal("=", lida.Operador)
        ' The quoted condition text is stored and returned exactly as given.
        Assert.Equal("'A%'", lida.Condicao)
        Assert.False(lida.LocalizarPrograma("frmNada"))
        Assert.Equal(2, lida.MontaDS("SELECT * FROM Configuracao_Pesquisa").Tables("Configuracao_Pesquisa").Rows.Count)
    End Sub

    Private Shared Function NovoPrograma(ByVal pCodigo As Short, ByVal pDisco As String, ByVal pTipo As String, ByVal pMenu As String) As cPrograma
        ' NomeInterno is always the disk name plus "_int". The helper asserts that the insert
        ' succeeds and returns the filled object.
        Dim programa As New cPrograma With {.Codigo = pCodigo, .NomenoDisco = pDisco, .NomeInterno = pDisco & "_int", .Tipo = pTipo,
            .NomeparaMenu = pMenu, .Configuravel = "S", .Observacao = ""}
        Assert.True(programa.Incluir())
        Return programa
    End Function

    <Fact>
    Public Sub Programa_LocalizacoesEProximoCodigo()
        ' On an empty table, the next code is 1.
        Assert.Equal(CShort(1), New cPrograma().ProximoCodigo())
        NovoPrograma(1, "CadCliente", "Cadastro", "Clientes")
        NovoPrograma(7, "CadBanco", "Cadastro", "Bancos")
        NovoPrograma(3, "RelCaixa", "Relatorio", "Caixa D'ia")
        Dim programa As New cPrograma()
        ' Codes 1, 7 and 3 give 8, the highest code plus one, not the row count plus one.
        Assert.Equal(CShort(8), programa.ProximoCodigo())
        Assert.True(programa.LocalizarNomeInterno("RelCaixa_int"))
        Assert.Equal(CShort(3), programa.Codigo)
        Assert.True(programa.LocalizarNomeMenu("Caixa D'ia", "Relatorio"))
        ' The menu name matches only together with its type.
        Assert.False(programa.LocalizarNomeMenu("Caixa D'ia", "Cadastro"))
        Assert.True(programa.LocalizarTipoNome("Cadastro", "Bancos"))
        Assert.Equal("CadBanco", programa.NomenoDisco)
        Assert.True(programa.LocalizarCodigo(1))
        ' The first is CadBanco, then CadCliente, which is not code order, since CadCliente has
        ' code 1.
        Assert.True(programa.LocalizarPrimeiro())
        Assert.Equal("CadBanco", programa.NomenoDisco)
        Assert.True(programa.LocalizarProximo())
        Assert.Equal("CadCliente", programa.NomenoDisco)
        Assert.True(programa.LocalizarUltimo())
        Assert.False(programa.LocalizarProximo())
        Assert.True(programa.LocalizarAnterior())
        Assert.True(programa.LocalizarNomeDisco("CadBanco"))
        programa.NomeparaMenu = "Bancos e contas"
        ' Alterar locates the row by disk name and saves the new menu text.
        Assert.True(programa.Alterar("CadBanco"))
        Assert.True(programa.LocalizarNomeDisco("CadBanco"))
        Assert.Equal("Bancos e contas", programa.NomeparaMenu)
        Assert.True(programa.Excluir("RelCaixa"))
        Assert.False(programa.LocalizarNomeDisco("RelCaixa"))
        ' Deleting RelCaixa by disk name leaves two programs.
        Assert.Equal(2, programa.MontaDS("SELECT * FROM Programa").Tables("Programa").Rows.Count)
    End Sub

    <Fact>
    Public Sub Menu_CriaMenuDoUsuarioNovoAPartirDeOutro()
        For Each item As String() In {New String() {"Cadastro", "Clientes", "frmCliente"}, New String() {"Cadastro", "Bancos", "frmBanco"},
                                      New String() {"Relatorio", "Caixa", "relCaixa"}}
            Assert.True(New cMenu With {.Usuario = 1, .Tipo = item(0), .Menu = item(1), .Disco = item(2), .Interno = item(2) & "_int"}.Incluir())
        Next
        Assert.True(New cMenu With {.Usuario = 2, .Tipo = "Cadastro", .Menu = "Antigo", .Disco = "frmAntigo", .Interno = ""}.Incluir())
        Dim menu As New cMenu()
        ' Copies user 1's three menu rows to user 2 and drops user 2's own "Antigo" row, giving
        ' three rows.
        Assert.True(menu.CriaMenuUsuario(1, 2))
        Assert.True(menu.ExisteProgramaUsuario(2, "Relatorio", "Caixa"))
        Assert.False(menu.ExisteProgramaUsuario(2, "Cadastro", "Antigo"))
        Assert.Equal(3, menu.MontaDS("SELECT * FROM Menu WHERE Usuario = 2").Tables("Menu").Rows.Count)
        ' User 5 has no menu rows, so the copy returns False.
        Assert.False(menu.CriaMenuUsuario(5, 3))
        ' Deleting from user 2 leaves user 1's matching row in place.
        Assert.True(menu.Excluir(2, "Cadastro", "Bancos"))
        Assert.False(menu.ExisteProgramaUsuario(2, "Cadastro", "Bancos"))
        Assert.True(menu.ExisteProgramaUsuario(1, "Cadastro", "Bancos"))
        ' Rows with no program and rows that share a program are copied as well.
        For Each item As String() In {New String() {"Cadastro", "-", ""}, New String() {"Relatorio", "Caixa", "relCaixa"}, New String() {"Relatorio", "Caixa do dia", "relCaixa"}}
            Assert.True(New cMenu With {.Usuario = 6, .Tipo = item(0), .Menu = item(1), .Disco = item(2), .Interno = ""}.Incluir())
        Next
        ' Sets the "-" row's Disco to NULL directly, outside the class.
        Consulta(Banco, "UPDATE Menu SET Disco = NULL WHERE Menu = '-'")
        ' All three of user 6's rows reach user 7, including the NULL disk row and the two rows
        ' sharing relCaixa.
        Assert.True(menu.CriaMenuUsuario(6, 7))
        Assert.Equal(3, menu.MontaDS("SELECT * FROM Menu WHERE Usuario = 7").Tables("Menu").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

#End Region

End Class
