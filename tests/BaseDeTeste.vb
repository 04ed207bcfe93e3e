' Test helper: each test gets its own folder standing for the drives, the INI written where the
' code reads it (c:\Exemplo.Net\Sgp.ini), a fresh database built from src/schema.sql and opened
' through CConexao, and a timer that closes any MessageBox the test reaches, keeping its text.
Imports System.Reflection
Imports System.Windows.Forms
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public MustInherit Class BaseDeTeste
    Implements IDisposable

    Protected ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "cadastro-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly PastaDados As String = Path.Combine(Pasta, "dados") & "/"
    Protected ReadOnly PastaSqlServer As String = Path.Combine(Pasta, "sqlserver")
    Protected Conexao As CConexao
    Protected ReadOnly Mensagens As New List(Of String)
    Private WithEvents mRelogio As New Timer With {.Interval = 50}
    Private ReadOnly mPastaInicial As String = Directory.GetCurrentDirectory()

    Protected Sub New()
        Environment.SetEnvironmentVariable("CADASTRO_DRIVES", Path.Combine(Pasta, "drives"))
        Environment.SetEnvironmentVariable("CADASTRO_SQLSERVER", PastaSqlServer)
        Directory.CreateDirectory(PastaDados)
        mRelogio.Start()
        EscreveIni("ACCESS")
        CriaBanco(PastaDados & "sgp_data.mdb")
        Conexao = New CConexao()
        Assert.True(Conexao.AbreConexao())
    End Sub

    ' Writes the settings file the library reads.
    Protected Sub EscreveIni(ByVal pGerenciador As String, Optional ByVal pNomeInterno As String = "", Optional ByVal pNomeBanco As String = "sgp_data.mdb", Optional ByVal pSecaoLocal As String = "LOCAL")
        Dim arquivo As String = Path.Combine(Pasta, "drives", "c", "Exemplo.Net", "Sgp.ini")
        Directory.CreateDirectory(Path.GetDirectoryName(arquivo))
        File.WriteAllText(arquivo, "[" & pSecaoLocal & "]" & vbLf & "Drive=" & vbLf & "Diretorio BD=" & PastaDados & vbLf &
                          "Nome do Banco de Dados=" & pNomeBanco & vbLf & "Nome Interno BD=" & pNomeInterno & vbLf &
                          "[SGBD]" & vbLf & "Gerenciador de Banco de Dados=" & pGerenciador & vbLf)
    End Sub

    ' Reopens gConn in the mode named: ACCESS stays as it is; SQLSERVER writes the INI for the
    ' server and creates the catalog sgp_data first. Returns the file that holds the data.
    Protected Function AbreModo(ByVal pGerenciador As String) As String
        If pGerenciador = "ACCESS" Then Return PastaDados & "sgp_data.mdb"
        Dim arquivo As String = Path.Combine(PastaSqlServer, "sgp_data.db")
        Conexao.FechaConexao()
        EscreveIni("SQLSERVER", "", "servidor")
        CriaBanco(arquivo)
        Conexao = New CConexao()
        Assert.True(Conexao.AbreConexao())
        Return arquivo
    End Function

    ' Creates a database file from the schema script.
    Protected Shared Sub CriaBanco(ByVal pArquivo As String)
        Directory.CreateDirectory(Path.GetDirectoryName(pArquivo))
        Using conexao As New SqliteConnection("Data Source=" & pArquivo & ";Version=3")
            conexao.Open()
            Using comando As New SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")), conexao)
                comando.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Runs SQL straight on a database file, for what a test checks behind the library's back.
    Protected Shared Function Consulta(ByVal pArquivo As String, ByVal pSQL As String) As Object
        Using conexao As New SqliteConnection("Data Source=" & pArquivo & ";Version=3")
            conexao.Open()
            Using comando As New SqliteCommand(pSQL, conexao)
                Return comando.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Sub mRelogio_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mRelogio.Tick
        For Each janela As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            Dim campo As FieldInfo = janela.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Mensagens.Add(janela.Text & ": " & If(campo Is Nothing, "", CStr(campo.GetValue(janela))))
            janela.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Conexao.FechaConexao()
        mRelogio.Stop()
        mRelogio.Dispose()
        Directory.SetCurrentDirectory(mPastaInicial)
        Try
            Directory.Delete(Pasta, True)
        Catch
        End Try
    End Sub

End Class
