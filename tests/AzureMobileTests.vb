' cConexaoAzureMobile through SqlClient against the SQL Server stand-in (stubs/TdsServer), which
' the fixture starts on 127.0.0.1:1433; servidor.example points there through /etc/hosts.
Imports System.Diagnostics
Imports System.Net.Sockets

Public Class ServidorSqlFixture
    Implements IDisposable

    Public ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "tds-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mProcesso As Process

    Public Sub New()
        mProcesso = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TdsServer.exe") & """ """ & Pasta & """ 1433") With {.UseShellExecute = False})
        For tentativa As Integer = 1 To 100
            Try
                Using cliente As New TcpClient("127.0.0.1", 1433)
                    Exit For
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SqlClient.SqlConnection.ClearAllPools()
        mProcesso.Kill()
        mProcesso.WaitForExit()
    End Sub

End Class

Public Class AzureMobileTests
    Inherits BaseDeTeste
    Implements IClassFixture(Of ServidorSqlFixture)

    <Fact>
    Public Sub AbreGravaLeEFecha()
        Dim nuvem As New cConexaoAzureMobile()
        Assert.True(nuvem.AbreConexao())
        Assert.True(nuvem.ExecutaComandoSQLSemRetorno("CREATE TABLE Abastecimento (Codigo INTEGER, Bico VARCHAR(10), Litros DOUBLE)", 30))
        Assert.True(nuvem.ExecutaComandoSQLSemRetorno("INSERT INTO Abastecimento VALUES (1, 'B01', 20.5)", 30))
        Assert.True(nuvem.ExecutaComandoSQLSemRetorno("INSERT INTO Abastecimento VALUES (2, 'B02', NULL)", 30))
        Dim tabela As DataTable = nuvem.MontaDS("SELECT Codigo, Bico, Litros FROM Abastecimento ORDER BY Codigo").Tables(0)
        Assert.Equal(2, tabela.Rows.Count)
        Assert.Equal(1L, tabela.Rows(0)("Codigo"))
        Assert.Equal("B02", tabela.Rows(1)("Bico"))
        Assert.Equal(20.5, tabela.Rows(0)("Litros"))
        Assert.True(IsDBNull(tabela.Rows(1)("Litros")))
        Assert.Equal(2, nuvem.ExecutaComandoSQL("UPDATE Abastecimento SET Litros = 10", 30))
        Assert.Empty(Mensagens)
        Assert.True(nuvem.FechaConexao())
    End Sub

    <Fact>
    Public Sub ComandoRecusado_MostraOErroDoServidor()
        Dim nuvem As New cConexaoAzureMobile()
        Assert.True(nuvem.AbreConexao())
        Assert.False(nuvem.ExecutaComandoSQLSemRetorno("INSERT INTO TabelaQueNaoExiste VALUES (1)", 30))
        Assert.Equal(0, nuvem.ExecutaComandoSQL("DELETE FROM OutraQueNaoExiste", 30))
        Assert.Equal(2, Mensagens.Count)
        Assert.Contains("no such table: TabelaQueNaoExiste", Mensagens(0))
        Assert.True(nuvem.FechaConexao())
    End Sub

End Class
