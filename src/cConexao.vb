' Builds the connection string for the configured database engine and wraps the shared connection
' gConn and transaction gTransaction. The constructor reads the location globals and INI settings,
' sets at most one of the bdAccess, bdMySql, bdSqlServer and bdOracle flags, and publishes the
' string in gStringConexao. The remaining methods run SQL on gConn either without results, as a
' single value or as a DataSet.
#Region "Imports"

Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.Win32

#End Region

Public Class CConexao

#Region "Propriedades"

    Private mConexaoDrive As String
    Private mConexaoDiretorio As String
    Private mConexaoBaseDados As String
    Private mConexaoConnectionString As String

    Public ReadOnly Property Drive() As String
        Get
            Drive = mConexaoDrive
        End Get
    End Property
    Public ReadOnly Property Diretorio() As String
        Get
            Diretorio = mConexaoDiretorio
        End Get
    End Property
    Public ReadOnly Property BaseDados() As String
        Get
            BaseDados = mConexaoBaseDados
        End Get
    End Property
    Public ReadOnly Property ConnectionString() As String
        Get
            ConnectionString = mConexaoConnectionString
        End Get
    End Property

#End Region

#Region "Metodos"

    Public Function AbreConexao() As Boolean

        AbreConexao = False

        If OpenGConn() = True Then
            AbreConexao = True
        End If

    End Function
    ''' <summary>
    ''' Commit and rollback act on the transaction opened by IniciaTransacao, so one of them must
    ''' follow it.
    ''' </summary>
    Public Sub ConfirmaTransacao()
        gTransaction.Commit()
    End Sub
    Public Sub DesfazTransacao()
        gTransaction.Rollback()
    End Sub
    ''' <summary>
    ''' Runs a statement with a timeout of pTempo seconds. True means it ran without an exception,
    ''' whatever the number of rows affected.
    ''' </summary>
    Public Function ExecutaComandoSQLSemRetorno(ByVal pSQL As String, ByVal pTempo As Short) As Boolean

        Dim cmd As OleDbCommand

        ExecutaComandoSQLSemRetorno = False

        Try

            cmd = New OleDbCommand(pSQL, gConn)
            cmd.CommandTimeout = pTempo
            cmd.ExecuteNonQuery()

            ExecutaComandoSQLSemRetorno = True

        Catch

            Call MessageBox.Show(Err.Description, "Erro: ExecutaComandoSemRetorno", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()
        End Try

    End Function
    Public Function FechaConexao() As Boolean

        FechaConexao = False

        If CloseGConn() = True Then
            FechaConexao = True
        End If

    End Function
    Public Sub IniciaTransacao()
        gTransaction = gConn.BeginTransaction()
    End Sub
    Public Function MontaDS(ByVal pSQL As String, ByVal pNomeTabela As String) As DataSet

        Dim pDS As New DataSet
        Dim pDA As OleDbDataAdapter

        Try

            pDA = New OleDbDataAdapter(pSQL, gConn)
            pDA.Fill(pDS, pNomeTabela)
            MontaDS = pDS

        Catch
            Call MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
        End Try

    End Function
    ''' <summary>
    ''' Without a table name, Fill creates a table named Table. Unlike the other overload, errors
    ''' are logged through CriaLogRN with the SQL text instead of being shown, and Nothing is
    ''' returned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim pDS As New DataSet
        Dim pDA As OleDbDataAdapter

        Try

            pDA = New OleDbDataAdapter(pSQL, gConn)
            pDA.Fill(pDS)
            MontaDS = pDS

        Catch
            Call CriaLogRN("cConexao.MontaDS - Erro inesperado", Err.Description, pSQL)

        Finally
        End Try

    End Function
    ''' <summary>
    ''' Returns the first column of the first row converted to String, or an empty string when the
    ''' command fails.
    ''' </summary>
    Public Function MontaDsComApenas1Retorno(ByVal pSQL As String, ByVal pTempo As Short) As String

        Dim cmd As OleDbCommand

        MontaDsComApenas1Retorno = ""

        Try

            cmd = New OleDbCommand(pSQL, gConn)
            cmd.CommandTimeout = pTempo
            MontaDsComApenas1Retorno = cmd.ExecuteScalar


        Catch

            Call MessageBox.Show(Err.Description, "Erro: MontaDsComApenas1Retorno", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the drive, directory and database name from globals after ChamaDrive, then chooses the
    ''' engine and connection string.
    ''' </summary>
    Public Sub New()

        ChamaDrive()

        mConexaoDrive = gDrive
        mConexaoDiretorio = gDiretorioData
        mConexaoBaseDados = gNomeBancoDados

        ' When the database name contains the host pattern in this Like expression, the global
        ' password is replaced by a fixed value before the SQL Server string is built.
        If gNomeBancoDados Like "*cloudapp.net*" Then
            gSenhaBD = "<senha-do-banco>"
        End If

        bdAccess = False
        bdMySql = False
        bdSqlServer = False
        bdOracle = False

        Dim Leitura As String

        Dim Gerenciador, NomeInterno As String

        Leitura = ReadINI("SGBD", "Gerenciador de Banco de Dados", gNomeArquivoINI)
        Gerenciador = Leitura

        Leitura = ReadINI("Local", "Nome Interno BD", gNomeArquivoINI)
        NomeInterno = Leitura

        ' The internal database name always starts with sgp_data: a setting of 01 gives
        ' sgp_data01, an empty setting gives sgp_data, and sgp_data itself is kept as it is.
        If NomeInterno <> "sgp_data" Then
            NomeInterno = "sgp_data" & NomeInterno
        Else
            NomeInterno = "sgp_data"
        End If

        If Gerenciador = "ACCESS" Then
            bdAccess = True
        ElseIf Gerenciador = "MYSQL" Then
            bdMySql = True
        ElseIf Gerenciador = "SQLSERVER" Then
            bdSqlServer = True
        ElseIf Gerenciador = "ORACLE" Then
            bdOracle = True
        End If

        ' Only ACCESS and SQLSERVER produce a connection string. For MYSQL, ORACLE or an unknown
        ' name the field stays unset, and that is what gStringConexao receives. Access joins
        ' drive, directory and file name as one path; SQL Server uses the database name as the
        ' server and the internal name as the catalog.
        If bdAccess = True Then
            mConexaoConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Persist Security Info=False;Data Source=" & mConexaoDrive & mConexaoDiretorio & mConexaoBaseDados
        ElseIf bdSqlServer = True Then
            mConexaoConnectionString = "PROVIDER=SQLOLEDB.1;DATA SOURCE=" & gNomeBancoDados & ";INITIAL CATALOG=" & NomeInterno & ";USER ID=sa;PASSWORD=" & gSenhaBD & ";"
        End If

        gStringConexao = mConexaoConnectionString

    End Sub
    ''' <summary>
    ''' Returns the connection timeout of gConn, or 0 when it cannot be read, for instance when
    ''' gConn is Nothing.
    ''' </summary>
    Public Function TimeOut() As Integer

        TimeOut = 0

        Try
            TimeOut = gConn.ConnectionTimeout

        Catch ex As Exception

        End Try

    End Function

#End Region

End Class
