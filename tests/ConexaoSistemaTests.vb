' Connection, settings and system tables: the SQL formatters in both modes, CConexao and the cloud
' connection, and the system registers, run as the program runs them.
Public Class ConexaoSistemaTests
    Inherits BaseDeTeste

    Private ReadOnly Property Banco As String
        Get
            Return PastaDados & "sgp_data.mdb"
        End Get
    End Property

    Private ReadOnly Property PastaSqlServer As String
        Get
            Return Environment.GetEnvironmentVariable("CADASTRO_SQLSERVER")
        End Get
    End Property

    ' Reopens gConn in the mode named: ACCESS stays as it is; SQLSERVER writes the INI for the
    ' server and creates the catalog sgp_data first. Returns the file that holds the data.
    Private Function AbreModo(ByVal pGerenciador As String) As String
        If pGerenciador = "ACCESS" Then Return Banco
        Conexao.FechaConexao()
        EscreveIni("SQLSERVER", "", "servidor")
        CriaBanco(Path.Combine(PastaSqlServer, "sgp_data.db"))
        Conexao = New CConexao()
        Assert.True(Conexao.AbreConexao())
        Return Path.Combine(PastaSqlServer, "sgp_data.db")
    End Function

    ' The cloud catalog sgp_nuvem, opened through cConexaoNuvem.
    Private Function AbreNuvem() As cConexaoNuvem
        CriaBanco(Path.Combine(PastaSqlServer, "sgp_nuvem.db"))
        Return New cConexaoNuvem()
    End Function

#Region "Formatters, CConexao, cConexaoNuvem, CriaLogRN"

    <Theory>
    <InlineData("ACCESS")>
    <InlineData("SQLSERVER")>
    Public Sub ConfiguracaoDiversa_GravaELeDataHoraValorBooleanoTexto(ByVal pGerenciador As String)
        Dim arquivo As String = AbreModo(pGerenciador)
        Dim config As New cConfiguracaoDiversa With {.Empresa = 1, .Nome = "Preco D'agua", .CampoUtilizado = "Valor",
            .QuantidadeCasaDecimal = 3, .QuantidadeCaracter = 10, .Data = New Date(2023, 12, 25),
            .Hora = New Date(1, 1, 1, 14, 35, 20), .Codigo = 123456, .Valor = 1234.5678D, .Verdadeiro = True, .Texto = "Don't"}
        Assert.True(config.Incluir())
        config.Nome = "Zeta" : config.Data = Nothing : config.Hora = Nothing : config.Valor = -2.5D : config.Verdadeiro = False
        Assert.True(config.Incluir())
        Dim lida As New cConfiguracaoDiversa()
        Assert.True(lida.LocalizarCodigo(1, "Preco D'agua"))
        Assert.Equal(New Date(2023, 12, 25), lida.Data)
        Assert.Equal(New TimeSpan(14, 35, 20), lida.Hora.TimeOfDay)
        Assert.Equal(1234.5678D, lida.Valor)
        Assert.True(lida.Verdadeiro)
        Assert.Equal("Don't", lida.Texto)
        Assert.Equal(123456, lida.Codigo)
        Assert.True(lida.LocalizarProximo())
        Assert.Equal(-2.5D, lida.Valor)
        Assert.False(lida.Verdadeiro)
        Assert.Equal(Date.MinValue, lida.Data)
        Assert.False(lida.LocalizarProximo())
        Assert.True(lida.LocalizarAnterior())
        Assert.True(lida.LocalizarUltimo(1))
        Assert.Equal("Zeta", lida.Nome)
        Assert.True(lida.LocalizarPrimeiro())
        Assert.False(lida.LocalizarCodigo(2, "Zeta"))
        lida.Hora = New Date(1899, 12, 30, 8, 5, 0) : lida.Data = New Date(2024, 1, 31)
        Assert.True(lida.Alterar(1, "Preco D'agua"))
        Assert.True(lida.LocalizarCodigo(1, "Preco D'agua"))
        Assert.Equal(New TimeSpan(8, 5, 0), lida.Hora.TimeOfDay)
        Assert.Equal(New Date(2024, 1, 31), lida.Data)
        Assert.True(lida.Excluir(1, "Zeta"))
        Assert.Single(lida.MontaDS("SELECT * FROM ConfiguracaoDiversa").Tables("ConfiguracaoDiversa").Rows)
        Assert.Equal(1L, Consulta(arquivo, "SELECT COUNT(*) FROM ConfiguracaoDiversa"))
        Assert.Empty(Mensagens)
    End Sub

    <Theory>
    <InlineData("ACCESS")>
    <InlineData("SQLSERVER")>
    Public Sub IntegracaoNuvem_CadastroComDataHoraNaNuvem(ByVal pGerenciador As String)
        AbreModo(pGerenciador)
        AbreNuvem()
        Dim integracao As New cIntegracaoNuvem With {.Empresa = 1, .Data = New Date(2024, 3, 15), .NomeTabela = "Cliente",
            .ChaveAcesso = "1|D'Avila", .TipoOperacao = "I", .IntegradoEm = New Date(2024, 3, 15, 10, 20, 30)}
        Assert.True(integracao.Incluir())
        integracao.ChaveAcesso = "2" : integracao.IntegradoEm = Nothing
        Assert.True(integracao.Incluir())
        Dim lida As New cIntegracaoNuvem()
        Assert.True(lida.LocalizarCodigo(1, New Date(2024, 3, 15), "Cliente", "1|D'Avila", "I"))
        Assert.Equal(New Date(2024, 3, 15, 10, 20, 30), lida.IntegradoEm)
        Assert.False(lida.LocalizarCodigo(1, New Date(2024, 3, 16), "Cliente", "1|D'Avila", "I"))
        Assert.True(lida.LocalizarCodigo(1, New Date(2024, 3, 15), "Cliente", "2", "I"))
        Assert.Equal(Date.MinValue, lida.IntegradoEm)
        lida.TipoOperacao = "A" : lida.IntegradoEm = New Date(2024, 3, 16, 8, 0, 0)
        Assert.True(lida.Alterar(1, New Date(2024, 3, 15), "Cliente", "2", "I"))
        Assert.False(lida.Alterar(1, New Date(2024, 3, 15), "Cliente", "3", "I"))
        Assert.True(lida.LocalizarCodigo(1, New Date(2024, 3, 15), "Cliente", "2", "A"))
        Assert.Equal(New Date(2024, 3, 16, 8, 0, 0), lida.IntegradoEm)
        Assert.True(lida.Excluir(1, New Date(2024, 3, 15), "Cliente", "2", "A"))
        Assert.False(lida.Excluir(1, New Date(2024, 3, 15), "Cliente", "2", "A"))
        Assert.Single(lida.MontaDS("SELECT * FROM IntegracaoNuvem").Tables("IntegracaoNuvem").Rows)
        Assert.Equal(1L, Consulta(Path.Combine(PastaSqlServer, "sgp_nuvem.db"), "SELECT COUNT(*) FROM IntegracaoNuvem"))
    End Sub

    <Fact>
    Public Sub Conexao_TransacaoDesfeitaSomeEConfirmadaFica()
        Conexao.IniciaTransacao()
        Assert.True(New cBanco With {.Codigo = 1, .Nome = "Desfeito"}.Incluir())
        Conexao.DesfazTransacao()
        Conexao.IniciaTransacao()
        Assert.True(New cBanco With {.Codigo = 2, .Nome = "Confirmado"}.Incluir())
        Conexao.ConfirmaTransacao()
        Assert.False(New cBanco().LocalizarCodigo(1))
        Assert.Equal("Confirmado", Consulta(Banco, "SELECT Nome FROM Bancos"))
        Assert.Equal(1L, Consulta(Banco, "SELECT COUNT(*) FROM Bancos"))
    End Sub

    <Fact>
    Public Sub Conexao_FechaReabreETempoLimite()
        Assert.Equal(15, Conexao.TimeOut())
        Assert.True(Conexao.FechaConexao())
        Assert.False(Conexao.ExecutaComandoSQLSemRetorno("DELETE FROM Bancos", 30))
        Assert.Contains("ExecutaComandoSemRetorno", Mensagens.Single())
        Assert.True(Conexao.AbreConexao())
        Assert.True(Conexao.ExecutaComandoSQLSemRetorno("DELETE FROM Bancos", 30))
    End Sub

    <Fact>
    Public Sub ConexaoNuvem_AbreOCatalogoDoIniERodaComandos()
        EscreveIni("ACCESS", "02", "servidor")
        CriaBanco(Path.Combine(PastaSqlServer, "sgp_nuvem02.db"))
        Dim nuvem As New cConexaoNuvem()
        Assert.Equal("servidor", nuvem.IpBancoDados)
        Assert.Contains("INITIAL CATALOG=sgp_nuvem02;", nuvem.StringConexao)
        Assert.Equal(ConnectionState.Open, nuvem.ConexaoNuvem.State)
        Assert.Equal(15, nuvem.TimeOut())
        Assert.True(nuvem.ExecutaComandoSQLSemRetorno("INSERT INTO Bancos (Codigo, Nome) VALUES (1, 'Nuvem')", 30))
        Assert.True(nuvem.ExecutaComandoSQLSemRetorno("INSERT INTO Bancos (Codigo, Nome) VALUES (2, 'Outro')", 30))
        Assert.Equal("Outro", nuvem.MontaDsComApenas1Retorno("SELECT Nome FROM Bancos WHERE Codigo = 2", 30))
        Assert.Equal(2, nuvem.MontaDS("SELECT * FROM Bancos", "Bancos").Tables("Bancos").Rows.Count)
        Assert.Equal(0L, Consulta(Banco, "SELECT COUNT(*) FROM Bancos"))
        Assert.False(nuvem.ExecutaComandoSQLSemRetorno("INSERT INTO Inexistente VALUES (1)", 30))
        Assert.Null(nuvem.MontaDS("SELECT * FROM Inexistente", "X"))
        Assert.Equal(2, Mensagens.Count)
        ' Its transaction calls, as they stand.
        nuvem.IniciaTransacao()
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
        Assert.False(usuario.Alterar(98))
        Assert.False(usuario.Alterar(99))
        Dim log As String = Path.Combine(PastaDados, "SGP_RN_" & Now.ToString("dd_MM_yyyy") & ".LOG")
        Dim linhas() As String = File.ReadAllLines(log)
        Assert.Equal(4, linhas.Length)
        Assert.Matches("^\d\d:\d\d:\d\d - cUsuario:Alterar - Erro ao alterar registro\.$", linhas(0))
        Assert.EndsWith("Detalhe:" & "UPDATE Usuario SET Nome = 'Ninguem', [Hora de Entrada] = Null, [Hora de Saida] = Null, Situacao = '', Senha = '', [Tipo de Acesso] = 0, [Data da Alteracao da Senha] = Null WHERE Codigo = 99", linhas(3))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub ChamaDrive_PastaInexistenteAvisa()
        Dim ini As String = Path.Combine(Pasta, "drives", "c", "Exemplo.Net", "Sgp.ini")
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("Diretorio BD=" & PastaDados, "Diretorio BD=" & Pasta & "/naoexiste/"))
        Dim conexaoErrada As New CConexao()
        Assert.Equal(Pasta & "/naoexiste/", conexaoErrada.Diretorio)
        Assert.Contains("ChamaDrive", Mensagens.Single())
        Assert.Equal(PastaDados.TrimEnd("/"c), Directory.GetCurrentDirectory())
    End Sub

#End Region

End Class
