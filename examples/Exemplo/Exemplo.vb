' Example: puts the sample settings where the library reads them (c:\Exemplo.Net\Sgp.ini, through
' the drive stand-in), creates a fresh database from the schema, opens it through CConexao and
' registers, finds and lists two banks with cBanco.
Imports CadastroDLL
Imports Mono.Data.Sqlite

Module Exemplo

    Sub Main()
        Dim pasta As String = AppDomain.CurrentDomain.BaseDirectory

        ' The settings: the sample file copied to where the code looks for it.
        Dim ini As String = CaminhoLocal("c:\Exemplo.Net\Sgp.ini")
        Directory.CreateDirectory(Path.GetDirectoryName(ini))
        File.Copy(Path.Combine(pasta, "Sgp.ini"), ini, True)

        ' A fresh database, built from the schema script.
        Dim dados As String = ReadINI("LOCAL", "Diretorio BD", ini)
        Directory.CreateDirectory(dados)
        Dim arquivo As String = dados & ReadINI("LOCAL", "Nome do Banco de Dados", ini)
        File.Delete(arquivo)
        Using banco As New SqliteConnection("Data Source=" & arquivo & ";Version=3")
            banco.Open()
            Using comando As New SqliteCommand(File.ReadAllText(Path.Combine(pasta, "schema.sql")), banco)
                comando.ExecuteNonQuery()
            End Using
        End Using

        Dim conexao As New CConexao()
        Console.WriteLine("Conexao: " & conexao.ConnectionString)
        If Not conexao.AbreConexao() Then Environment.Exit(1)

        Dim banco1 As New cBanco With {.Codigo = 1, .Nome = "Banco do Brasil"}
        Dim banco2 As New cBanco With {.Codigo = 341, .Nome = "Itau Unibanco"}
        Console.WriteLine("Incluidos: " & banco1.Incluir() & ", " & banco2.Incluir())

        Dim procura As New cBanco()
        If procura.LocalizarCodigo(341) Then Console.WriteLine("Codigo 341: " & procura.Nome)
        If procura.LocalizarNome("Banco do Brasil") Then Console.WriteLine("Banco do Brasil: codigo " & procura.Codigo)

        For Each linha As DataRow In procura.MontaDS("SELECT Codigo, Nome FROM Bancos ORDER BY Codigo").Tables("Bancos").Rows
            Console.WriteLine(linha("Codigo") & " - " & linha("Nome"))
        Next

        conexao.FechaConexao()
    End Sub

    ' Reads one setting through the INI stand-in, as the library does.
    Private Function ReadINI(ByVal pSecao As String, ByVal pChave As String, ByVal pArquivo As String) As String
        Dim valor As String = ""
        Dim tamanho As Integer = GetPrivateProfileString(pSecao, pChave, "", valor, 255, pArquivo)
        Return valor.Substring(0, tamanho)
    End Function

End Module
