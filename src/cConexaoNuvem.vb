Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' The class keeps two connections opened from the same string. mConexaoNuvem is exposed through
''' ConexaoNuvem, and the global gConnNuvem is the one every method here uses.
''' </summary>
Public Class cConexaoNuvem

#Region "Propriedades"

    Private mConexaoNuvem As OleDbConnection
    Private mIpBancoDados As String
    Private mStringConexao As String
    Private mTransacao As OleDbTransaction

    Public ReadOnly Property ConexaoNuvem() As OleDbConnection
        Get
            Return mConexaoNuvem
        End Get
    End Property

    Public ReadOnly Property IpBancoDados() As String
        Get
            Return mIpBancoDados
        End Get
    End Property

    Public ReadOnly Property StringConexao() As String
        Get
            Return mStringConexao
        End Get
    End Property

#End Region

#Region "Métodos Público"

    '-------------------------------------------------------------------------
    '	Descrição:
    '	Função utilizada para confirmar a transação
    '-------------------------------------------------------------------------
    '	Parâmetros:
    '	Nome			Tipo		Descrição
    '	-------------------------------------------------------------------------
    '	Retorno:
    '	Não tem
    '	Implementado:
    '	2004
    '-------------------------------------------------------------------------
    Public Sub ConfirmaTransacao()
        mTransacao.Commit()
    End Sub

    '-------------------------------------------------------------------------
    '	Descrição:
    '	Função utilizada para desfazer a transação
    '-------------------------------------------------------------------------
    '	Parâmetros:
    '	Nome			Tipo		Descrição
    '	-------------------------------------------------------------------------
    '	Retorno:
    '	Não tem
    '	Implementado:
    '	2004
    '-------------------------------------------------------------------------
    Public Sub DesfazTransacao()
        mTransacao.Rollback()
    End Sub

    '-------------------------------------------------------------------------
    '	Descrição:
    '	Função responsável por auxiliar na execução de comandos SQL sem retorno
    '-------------------------------------------------------------------------
    '	Parâmetros:
    '	Nome			Tipo		Descrição
    '   pSQL            String      Comando SQL a ser utilizado
    '   pTempo          short       Quantidade de Segundos Máximo para obter
    '                               retorno. Se o retorno não acontecer antes
    '                               disto, ocorerá um erro.
    '	-------------------------------------------------------------------------
    '	Retorno:
    '	Boolean - True se o comando foi executado
    '	Implementado:
    '	2/03/04	
    '	Alterado:
    '   Abril/2007
    '-------------------------------------------------------------------------
    Public Function ExecutaComandoSQLSemRetorno(ByVal pSQL As String, ByVal pTempo As Short) As Boolean

        Dim cmd As OleDbCommand
        Dim t_retorno As Boolean
        t_retorno = False

        Try
            ' gConnNuvem is opened by New of this class, and the command needs it open.
            cmd = New OleDbCommand(pSQL, gConnNuvem)

            ' The value is in seconds and 0 means no limit.
            cmd.CommandTimeout = pTempo

            cmd.ExecuteNonQuery()
            t_retorno = True

        Catch
            MessageBox.Show(Err.Description, "Erro: ExecutaComandoSemRetorno", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()
        End Try

        Return t_retorno

    End Function

    '-------------------------------------------------------------------------
    '	Descrição:
    '	Função utilizada para iniciar uma transação no banco de dados
    '-------------------------------------------------------------------------
    '	Parâmetros:
    '	Nome			Tipo		Descrição
    '	-------------------------------------------------------------------------
    '	Retorno:
    '	Não tem
    '	Implementado:
    '	2004
    '-------------------------------------------------------------------------
    Public Sub IniciaTransacao()
        mTransacao = gConnNuvem.BeginTransaction()
    End Sub

    '-------------------------------------------------------------------------
    '	Descrição:
    '   Função utilizada para montar um dataset a partir de um comando SQL
    '-------------------------------------------------------------------------
    '	Parâmetros:
    '	Nome			Tipo		Descrição
    '	-------------------------------------------------------------------------
    '	Retorno:
    '   DataSet - Resultado do comando SQL (Nothing em caso de erro)
    '	Implementado:
    '	xx/01/03	
    '-------------------------------------------------------------------------
    Public Function MontaDS(ByVal pSQL As String, ByVal pNomeTabela As String) As DataSet

        Dim t_adapter As OleDbDataAdapter
        Dim t_retorno As New DataSet

        Try
            t_adapter = New OleDbDataAdapter(pSQL, gConnNuvem)
            ' The first result table is named pNomeTabela, and further result sets become
            ' pNomeTabela1, pNomeTabela2 and so on.
            t_adapter.Fill(t_retorno, pNomeTabela)
            Return t_retorno

        Catch
            ' With no Return after the Catch, an error leaves the function returning Nothing.
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    '-------------------------------------------------------------------------
    '	Descrição:
    '   Função utilizada para executar um comando quando o DataSet que será 
    '   retornado contém apenas 1 coluna e 1 registro
    '-------------------------------------------------------------------------
    '	Parâmetros:
    '	Nome			Tipo		Descrição
    '	pSQL	        String	    Comando SQL a ser utilizado
    '	pTempo	        short	    Quantidade de Segundos Máximo para obter
    '                               retorno. Se o retorno não acontecer antes
    '                               disto, ocorerá um erro.
    '	-------------------------------------------------------------------------
    '	Retorno:
    '   Retorna o resultado do comando SQL executado 
    '	Implementado:
    '	xx/jan/03	
    '   Abril/2007 
    '-------------------------------------------------------------------------
    Public Function MontaDsComApenas1Retorno(ByVal pSQL As String, ByVal pTempo As Short) As String

        Dim cmdGeral As OleDbCommand
        ' This starts empty so that a failed query returns "" rather than Nothing.
        Dim t_retorno As String = ""

        Try
            cmdGeral = New OleDbCommand(pSQL, gConnNuvem)

            cmdGeral.CommandTimeout = pTempo
            ' ExecuteScalar gives the first column of the first row and ignores the rest. No rows
            ' yields Nothing. A NULL value fails the cast, shows the message box and returns "". A
            ' number comes back as text, so 42 becomes "42".
            t_retorno = CType(cmdGeral.ExecuteScalar, String)

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDsComApenas1Retorno", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmdGeral.Dispose()
        End Try

        Return t_retorno

    End Function

    '-------------------------------------------------------------------------
    '	Descrição:
    '	Função responsável por verificar o TimeOut da conexão
    '-------------------------------------------------------------------------
    '	Parâmetros:
    '	Nome			Tipo		    Descrição
    '	-------------------------------------------------------------------------
    '	Retorno:
    '	Integer - Tempo limite da conexão em segundos
    '	Implementado:
    '	18/01/2007
    '-------------------------------------------------------------------------
    Public Function TimeOut() As Integer
        Try
            ' ConnectionTimeout is the wait allowed for opening the connection, not the command
            ' timeout. Any exception leaves the function at its default of 0.
            TimeOut = gConnNuvem.ConnectionTimeout

        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "Métodos Privados"

    Public Sub New()

        Dim t_NomeBD As String
        mIpBancoDados = ReadINI("LOCAL", "Nome do Banco de Dados", gNomeArquivoINI)
        t_NomeBD = ReadINI("Local", "Nome Interno BD", gNomeArquivoINI)

        'Esta parte é por que estava ocorrendo algum problema com a conecao.
        'Só deu para resolver se o segundo banco de dados tivesse na mesma máquina.
        'Na hora de rodar a copia, configurar o book para o "Nome Interno Banco de Dados" da outra maquina
        'e aqui coloca nome antigo.
        If t_NomeBD <> "sgp_data" Then
            t_NomeBD = "sgp_nuvem" & t_NomeBD
        Else
            t_NomeBD = "sgp_nuvem"
        End If

        mConexaoNuvem = New OleDbConnection

        ' The server comes from the INI entry read above and the password from gSenhaBD.
        mStringConexao = "PROVIDER=SQLOLEDB.1;DATA SOURCE=" & mIpBancoDados & ";INITIAL CATALOG=" & t_NomeBD & _
                                ";USER ID=sa;PASSWORD=" & gSenhaBD & ";"

        mConexaoNuvem.ConnectionString = mStringConexao
        ' There is no Try here, so an unreachable server or rejected login throws out of New
        ' instead of showing a message box like the other methods.
        mConexaoNuvem.Open()

        ' Each new instance replaces the global with a freshly opened connection, so every
        ' instance then runs its commands on the latest one.
        gConnNuvem = New OleDbConnection
        gConnNuvem.ConnectionString = mStringConexao
        gConnNuvem.Open()

    End Sub

#End Region

End Class
