Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class cConexaoAzureMobile

    Private mStringDeConexao As String

    Public ReadOnly Property StringDeConexao() As String
        Get
            Return mStringDeConexao
        End Get
    End Property

    Public Sub New()

        'variável global utilizada por outras funções
        mStringDeConexao = "Data Source=servidor.example;Initial Catalog=mobile;Persist Security Info=True;User ID=<USUARIO>;Password=<SENHA>"
        ' Every new instance writes the same string to this global, which other functions read.
        gStringConexaoAzureMobile = mStringDeConexao

    End Sub

    '-------------------------------------------------------------------------
    '	Descrição:
    '	Função responsável por abrir uma conexão com o banco de dados
    '-------------------------------------------------------------------------
    '	Parâmetros:
    '	Nome			Tipo		Descrição
    '	-------------------------------------------------------------------------
    '	Retorno:
    '	Boolean - Retorna um valor booleano 
    '	Implementado:
    '	23/10/04	
    '-------------------------------------------------------------------------
    Public Function AbreConexao() As Boolean
        Dim t_retorno As Boolean
        t_retorno = False

        ' This is True only when OpenGConnAzureMobile reports success.
        If OpenGConnAzureMobile() Then
            t_retorno = True
        End If

        Return (t_retorno)
    End Function
    '-------------------------------------------------------------------------
    '	Descrição:
    '	Função responsável por fechar uma conexão com o banco de dados
    '-------------------------------------------------------------------------
    '	Parâmetros:
    '	Nome			Tipo		Descrição
    '	-------------------------------------------------------------------------
    '	Retorno:
    '	Boolean - Retorna um valor booleano 
    '	Implementado:
    '	23/10/04	
    '-------------------------------------------------------------------------
    Public Function FechaConexao() As Boolean
        Dim t_retorno As Boolean
        t_retorno = False

        If CloseGConnAzureMobile() Then
            t_retorno = True
        End If

        Return (t_retorno)
    End Function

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

        Dim t_cmd As SqlClient.SqlCommand
        Dim t_retorno As Boolean
        t_retorno = False

        Try
            ' Commands run on the shared gConnAzureMobile, which must already be open. On a closed
            ' connection ExecuteNonQuery throws, and that error only reaches the message box.
            t_cmd = New SqlClient.SqlCommand(pSQL, gConnAzureMobile)

            ' The value is in seconds and 0 means no limit. A negative value throws inside the Try
            ' and ends in the message box.
            t_cmd.CommandTimeout = pTempo

            t_cmd.ExecuteNonQuery()
            t_retorno = True

        Catch
            MessageBox.Show(Err.Description, "Erro: ExecutaComandoSemRetorno", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            t_cmd.Dispose()
        End Try

        Return t_retorno

    End Function

    '-------------------------------------------------------------------------
    '	Descrição:
    '	Função responsável por auxiliar na execução de comandos SQL
    '-------------------------------------------------------------------------
    '	Parâmetros:
    '	Nome			Tipo		Descrição
    '   pSQL            String      Comando SQL a ser utilizado
    '   pTempo          short       Quantidade de Segundos Máximo para obter
    '                               retorno. Se o retorno não acontecer antes
    '                               disto, ocorerá um erro.
    '	-------------------------------------------------------------------------
    '	Retorno:
    '	Integer - Quantidade de registros afetados
    '	Implementado:
    '	2/03/04	
    '	Alterado:
    '   Abril/2007
    '-------------------------------------------------------------------------
    Public Function ExecutaComandoSQL(ByVal pSQL As String, ByVal pTempo As Short) As Integer

        Dim t_cmd As SqlClient.SqlCommand
        Dim t_retorno As Integer
        t_retorno = 0

        Try
            t_cmd = New SqlClient.SqlCommand(pSQL, gConnAzureMobile)

            t_cmd.CommandTimeout = pTempo

            ' ExecuteNonQuery returns the rows affected, or -1 for statements other than INSERT,
            ' UPDATE and DELETE. The 0 left after a failure therefore looks the same as an update
            ' that matched no rows.
            t_retorno = t_cmd.ExecuteNonQuery()

        Catch
            MessageBox.Show(Err.Description, "Erro: ExecutaComandoSQL", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            t_cmd.Dispose()
        End Try

        Return t_retorno

    End Function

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
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim t_adapter As SqlDataAdapter
        Dim t_retorno As New DataSet

        Try
            t_adapter = New SqlDataAdapter(pSQL, gConnAzureMobile)
            ' Fill opens the connection itself when it is closed and closes it again afterwards,
            ' so this method works without AbreConexao. Extra result sets become tables Table1,
            ' Table2 and so on.
            t_adapter.Fill(t_retorno)
            Return t_retorno

        Catch
            ' No Return follows the Catch, so after the message box the function returns Nothing
            ' and callers must test for it.
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

End Class
