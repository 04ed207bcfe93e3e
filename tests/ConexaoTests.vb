' CConexao: the INI it reads, the connection string it builds and the SQL it runs on gConn.
Public Class ConexaoTests
    Inherits BaseDeTeste

    ''' <summary>
    ''' Expects the default set-up to point at an Access file. The connection string is the fixed
    ''' provider prefix followed by the data folder and the file name, and Diretorio and BaseDados
    ''' hold those two parts separately.
    ''' </summary>
    <Fact>
    Public Sub Access_JuntaUnidadePastaEArquivo()
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Persist Security Info=False;Data Source=" & PastaDados & "sgp_data.mdb", Conexao.ConnectionString)
        Assert.Equal(PastaDados, Conexao.Diretorio)
        Assert.Equal("sgp_data.mdb", Conexao.BaseDados)
    End Sub

    ''' <summary>
    ''' The catalog name is "sgp_data" joined to the second INI value, so "01" gives sgp_data01. A
    ''' value that is already "sgp_data" must stay "sgp_data", because "sgp_datasgp_data" would fail
    ''' the Contains check.
    ''' </summary>
    <Fact>
    Public Sub SqlServer_CatalogoLevaPrefixoENomeInterno()
        EscreveIni("SQLSERVER", "01", "servidor")
        Dim conexaoSql As New CConexao()
        Assert.StartsWith("PROVIDER=SQLOLEDB.1;DATA SOURCE=servidor;INITIAL CATALOG=sgp_data01;USER ID=sa;", conexaoSql.ConnectionString)
        EscreveIni("SQLSERVER", "sgp_data", "servidor")
        Assert.Contains("INITIAL CATALOG=sgp_data;", New CConexao().ConnectionString)
    End Sub

    <Fact>
    Public Sub GerenciadorDesconhecido_NaoMontaConexao()
        ' An unknown manager name leaves ConnectionString as Nothing rather than falling back to
        ' Access.
        EscreveIni("POSTGRES")
        Assert.Null(New CConexao().ConnectionString)
    End Sub

    <Fact>
    Public Sub SecaoLocal_NaoDiferenciaMaiusculas()
        ' The section is written as "Local" in mixed case and is still found, so its database name
        ' replaces the default.
        EscreveIni("ACCESS", pSecaoLocal:="Local", pNomeBanco:="outro.mdb")
        Assert.Equal("outro.mdb", New CConexao().BaseDados)
    End Sub

    <Fact>
    Public Sub ComandoEConsultas_NoBancoAberto()
        Assert.True(Conexao.ExecutaComandoSQLSemRetorno("INSERT INTO Bancos (Codigo, Nome) VALUES (1, 'Caixa')", 30))
        Assert.True(Conexao.ExecutaComandoSQLSemRetorno("INSERT INTO Bancos (Codigo, Nome) VALUES (2, 'Itau')", 30))
        Assert.Equal("Itau", Conexao.MontaDsComApenas1Retorno("SELECT Nome FROM Bancos WHERE Codigo = 2", 30))
        Dim ds As DataSet = Conexao.MontaDS("SELECT Codigo, Nome FROM Bancos ORDER BY Codigo", "Bancos")
        Assert.Equal(2, ds.Tables("Bancos").Rows.Count)
        ' The test casts the expected value to Short because the column comes back as a Short, and
        ' Assert.Equal would fail against an Integer 1.
        Assert.Equal(CShort(1), ds.Tables("Bancos").Rows(0)("Codigo"))
        ' With no table name given, the result is read through Tables(0).
        Assert.Equal(1, Conexao.MontaDS("SELECT Nome FROM Bancos WHERE Codigo = 1").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ComandoRecusado_MostraErroERetornaFalso()
        ' A refused command returns False and shows exactly one message naming
        ' ExecutaComandoSemRetorno. A refused query returns Nothing, not an empty DataSet.
        Assert.False(Conexao.ExecutaComandoSQLSemRetorno("INSERT INTO TabelaQueNaoExiste VALUES (1)", 30))
        Assert.Single(Mensagens)
        Assert.Contains("ExecutaComandoSemRetorno", Mensagens(0))
        Assert.Null(Conexao.MontaDS("SELECT * FROM TabelaQueNaoExiste"))
    End Sub

End Class
