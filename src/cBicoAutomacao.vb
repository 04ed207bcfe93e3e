Option Compare Binary
Option Explicit On 

Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cBicoAutomacao

    'Propriedades utilizadas internamente
    Private mCodigoBico As Short
    Private mCodigoAutomacao As String

    'Manipula a tabela fisica de dados
    Private daTabela As OleDbDataAdapter            'Data Adapter usado no carregamento do DataSet com dados do SQL (classe ADO.NET)
    Private drTabela As OleDbDataReader             'Recordset para montagem dos dados

    ' Objeto Command
    Private cmd As OleDbCommand

#Region "Propriedades"

    Public Property CodigoBico() As Short                           ' Codigo do Bico
        Get
            CodigoBico = mCodigoBico
        End Get
        Set(ByVal Value As Short)
            mCodigoBico = Value
        End Set
    End Property

    Public Property CodigoAutomacao() As String                        ' Codigo de Automacao
        Get
            CodigoAutomacao = mCodigoAutomacao
        End Get
        Set(ByVal Value As String)
            mCodigoAutomacao = Value
        End Set
    End Property

#End Region


    'Metodo responsavel por localizar um registro identificado como ID pelo Codigo do Bico
    'Entrada: codigo do Bico
    'Saida: True se localizado, false caso contrario, carrega os atributos com o registro encontrado
    Public Function LocalizarCodigo(ByVal pCodigoBico As Short) As Boolean

        ' Inicializa o retorno
        LocalizarCodigo = False

        ' Prepara a instrucao se SQL
        Dim vCondicao As String
        vCondicao = " WHERE [Codigo do Bico] = " & pCodigoBico
        gSQL = PreparaSQL(vCondicao, "")

        ' Confirma a existencia do registro
        If Localizar(1, True) Then
            LocalizarCodigo = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then
            drTabela.Close()
        End If
        cmd.Dispose()

    End Function

    'Inclui
    'Entrada: atributos sa classe com os devidos valores
    'Saida: True se registro incluido com sucessoe false caso contrario
    Public Function Incluir() As Boolean

        'Inicializa o retorno
        Incluir = False

        Try
            gSQL = "INSERT INTO BicoAutomacao ( [Codigo do Bico], [Codigo da Automacao] ) VALUES ( "
            sqlNumero(1, mCodigoBico, ", ")
            sqlTexto(1, mCodigoAutomacao, " )")

            'Instancia os objetos
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ' Atualiza BicoAutomacao
    ' Entrada: codigo do Bico para localizar registro
    ' Saida: True se registro alterado com sucesso false caso contrario
    Public Function Alterar(ByVal pCodigoBico As Short) As Boolean

        ' Inicializa o retorno
        Alterar = False

        Try
            gSQL = "UPDATE BicoAutomacao SET "
            sqlNumero(2, "[Codigo do Bico] = ", mCodigoBico)
            sqlTexto(2, ", [Codigo da Automacao] = ", mCodigoAutomacao)

            gSQL = gSQL & " WHERE [Codigo do Bico] = " & pCodigoBico
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ' Exclui um registro
    ' Entrada: codigo do Bico
    ' Saida: True se excluido , false caso contrario
    Public Function Excluir(ByVal pCodigoBico As Short) As Boolean

        'inicializa o retorno
        Excluir = False

        Try  'Excluindo registro
            gSQL = "DELETE FROM BicoAutomacao"

            gSQL = gSQL & " WHERE [Codigo do Bico] = " & pCodigoBico
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ' Monta ds
    ' Entrada: sql
    ' Saida: dataset preenchido com o resultado do banco de dados atraves da sql
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        ' Prepara os objetos
        Dim rDS As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)

            ' Carrega o dataset com resultado da sql
            daTabela.Fill(rDS, "BicoAutomacao")

            ' Retorno da funcao
            MontaDS = rDS

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    'Prepara o SQL
    'Entrada: condicao e o tipo de resultado da ordenacao
    'Saida: Retorno de SQL a ser utilizado
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        'Permite parametros opcionais
        PreparaSQL = Trim("SELECT [Codigo do Bico], [Codigo da Automacao] FROM BicoAutomacao " & pCondicao & " " & pTipoOrdem)

    End Function

    'Atualiza recordset
    'Entrada: quantidade de registros a serem pesquisados e se deve ler o registro ou nao
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        Dim xInteiro As Short

        'Inicializa o retorno
        AtualizaRecordset = False

        xInteiro = CShort(Len(gSQL))  'Retorna a qtd de caracteres da string "gSQL"

        ' Monta SQL para numero de registros indicado (Sql server)
        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & xQtdRegistro & Mid(gSQL, 7, xInteiro - 6)
        End If

        Try
            'Inicializa o recordset
            cmd = New OleDbCommand(gSQL, gConn)

            'Executa a consulta
            drTabela = cmd.ExecuteReader

            If xLeRegistro Then
                If drTabela.Read Then
                    AtualizaRecordset = True
                End If
            Else
                AtualizaRecordset = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ' Atribui valor
    ' Entrada: nenhuma
    ' Saida: nenhuma
    Private Sub AtribuiValor()
        ' Retorna os dados para as propriedades do objeto
        CodigoBico = CShort(drTabela.Item("Codigo do Bico"))
        CodigoAutomacao = CStr(drTabela.Item("Codigo da Automacao"))
    End Sub

    ' Localiza um registro
    ' Entrada: codigo
    ' Saida: true se localizado, false caso contrario, carrega os atributos com o registro encontrado
    Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        'Inicializa o Retorno
        Localizar = False

        'Atualiza recordset e testa se existem registros
        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
            Localizar = True
        End If

    End Function

End Class
