Option Compare Binary
Option Explicit On 

Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cCapacidadeTanque

    Private mCapacidadeArmazenamento As Decimal                         ' Capacidade de Armazenamento do Tanque

    'Banco de Dados
    Private daTabela As OleDbDataAdapter            'Data Adapter usado no carregamento do DataSet com dados do SQL (classe ADO.NET)
    Private drTabela As OleDbDataReader             'Recordset para montagem dos dados
    Private cmd As OleDb.OleDbCommand

#Region "Propriedades"


    Public Property CapacidadeArmazenamento() As Decimal            ' Propriedade Capacidade de armazenamento
        Get
            CapacidadeArmazenamento = mCapacidadeArmazenamento
        End Get
        Set(ByVal Value As Decimal)
            mCapacidadeArmazenamento = Value
        End Set
    End Property


#End Region

    ' Localiza um registro
    ' Entrada: codigo
    ' Saida: True se localizado, false caso contrario, carrega os atributos com o registro encontrada
    Public Function LocalizarCodigo(ByVal nCapacidadeArmazenamento As Decimal) As Boolean

        'Inicializa o retorno
        LocalizarCodigo = False

        'Prepara a instrucao de SQL
        Dim vCondicao As String
        vCondicao = " WHERE [Capacidade de Armazenamento] = " & nCapacidadeArmazenamento.ToString(System.Globalization.CultureInfo.InvariantCulture)
        gSQL = PreparaSQL(vCondicao, "")

        ' Confirma a existencia do registro
        LocalizarCodigo = Localizar()
    End Function

    ' Localiza o registro anterior em relacao ao que esta carregado, se houver
    ' Entrada: nenhuma
    ' Saida: true se localizado, false caso contrario, carrega os atributos com o registro encontrado
    Public Function LocalizarAnterior() As Boolean

        ' Inicializa o retorno
        LocalizarAnterior = False

        ' Prepara a instrucao se SQL
        Dim vCondicao As String
        vCondicao = " WHERE [Capacidade de Armazenamento] < " & mCapacidadeArmazenamento.ToString(System.Globalization.CultureInfo.InvariantCulture)
        gSQL = PreparaSQL(vCondicao, "ORDER BY [Capacidade de Armazenamento] DESC")

        ' Confirma a existencia do registro
        LocalizarAnterior = Localizar()
    End Function

    ' Localiza o primeiro registro da tabela
    ' carrega os atributos com o registro encontrado
    ' Entrada: nenhuma
    ' Saida: True se localizar registro, false caso contrario
    Public Function LocalizarPrimeiro() As Boolean

        ' Inicializa o retorno
        LocalizarPrimeiro = False

        ' Prepara a instrucao se SQL
        Dim vCondicao As String
        vCondicao = " WHERE [Capacidade de Armazenamento] > 0"
        gSQL = PreparaSQL(vCondicao, "ORDER BY [Capacidade de Armazenamento] ASC")

        ' Confirma a existencia do registro
        LocalizarPrimeiro = Localizar()
    End Function

    ' Localiza o proximo registro em relacao ao que esta carregado, se houver
    ' Entrada: nenhuma
    ' Saida: true se localizado, false caso contrario, carrega os atributos com o registro encontrado
    Public Function LocalizarProximo() As Boolean

        ' Inicializa o retorno
        LocalizarProximo = False

        ' Prepara a instrucao se SQL
        Dim vCondicao As String
        vCondicao = " WHERE [Capacidade de Armazenamento] > " & mCapacidadeArmazenamento.ToString(System.Globalization.CultureInfo.InvariantCulture)
        gSQL = PreparaSQL(vCondicao, "ORDER BY [Capacidade de Armazenamento] ASC")

        ' Confirma a existencia do registro
        LocalizarProximo = Localizar()
    End Function

    ' Localiza o ultimo registro da tabela
    ' carrega os atributos com o registro encontrado
    ' Entrada: nenhuma
    ' Saida: True se localizar registro, false caso contrario
    Public Function LocalizarUltimo() As Boolean

        ' Inicializa o retorno
        LocalizarUltimo = False

        ' Prepara a instrucao se SQL
        Dim vCondicao As String
        vCondicao = " WHERE [Capacidade de Armazenamento] < " & 99999999
        gSQL = PreparaSQL(vCondicao, "ORDER BY [Capacidade de Armazenamento] DESC")

        ' Confirma a existencia do registro
        LocalizarUltimo = Localizar()
    End Function

    'Inclui um registro no banco de dados
    'Entrada: atributos sa classe cliente com os devidos valores
    'Saida: True se incluido com sucesso, false caso contrario
    Public Function Incluir() As Boolean

        'Inicializa o retorno
        Incluir = False

        Try
            gSQL = "INSERT INTO Capacidade_Tanque ( [Capacidade de Armazenamento] ) VALUES ( "
            sqlValor(1, CapacidadeArmazenamento, " )")

            'Instancia os objetos
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ' Atualiza Capacidade do Tanque
    ' Entrada: codigo do tanque a ser localizado e atributos da classe com os devidos valores
    ' Saida: True se registro alterado com sucesso false caso contrario
    Public Function Alterar(ByVal nCapacidadeArmazenamento As Decimal) As Boolean

        ' Inicializa o retorno
        Alterar = False

        Try
            gSQL = "UPDATE Capacidade_Tanque SET "
            sqlValor(2, "[Capacidade de Armazenamento] = ", mCapacidadeArmazenamento)

            gSQL = gSQL & " WHERE [Capacidade de Armazenamento] = " & nCapacidadeArmazenamento.ToString(System.Globalization.CultureInfo.InvariantCulture)
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ' Exclui um registro
    ' Entrada: codigo tanque
    ' Saida: True se excluido , false caso contrario
    Public Function Excluir(ByVal nCapacidadeArmazenamento As Decimal) As Boolean

        'Inicializa o retorno
        Excluir = False

        Try  'Excluindo registro
            gSQL = "DELETE FROM Capacidade_Tanque"

            gSQL = gSQL & " WHERE [Capacidade de Armazenamento] = " & nCapacidadeArmazenamento.ToString(System.Globalization.CultureInfo.InvariantCulture)
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ' MontaDs
    ' Entrada: sql
    ' Saida: dataset preenchido com o resultado do banco de dados atraves da sql
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        ' Prepara os objetos
        Dim rDS As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)

            ' Carrega o dataset com resultado da sql
            daTabela.Fill(rDS, "Capacidade_Tanque")

            ' Retorno da funcao
            MontaDS = rDS

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    ' Prepara o sql
    ' Entrada: condicao e o tipo de resultado da ordenacao
    'Saida: sql preparado
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String

        ' Permite parametros opcionais
        PreparaSQL = Trim("SELECT [Capacidade de Armazenamento] FROM Capacidade_Tanque " & xCondicao & " " & xTipoOrdem)

    End Function

    'Atualiza recordset
    'Entrada: quantidade de registros a serem pesquisados
    'Saida: True se o registro foi lido, false caso contrario
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean

        Dim xInteiro As Short

        'Inicializa o retorno
        AtualizaRecordset = False

        'Retorna a qtd de caracteres da string
        xInteiro = CShort(Len(gSQL))

        ' Monta SQL para numero de registros indicado (Sql server)
        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, xInteiro - 6)
        End If

        Try
            'Inicializa o recordset
            cmd = New OleDbCommand(gSQL, gConn)

            'Executa a consulta
            drTabela = cmd.ExecuteReader

            If drTabela.Read Then
                AtualizaRecordset = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    'Atribui Valor
    ' Entrada: nenhuma
    ' Saida: nenhuma
    Private Sub AtribuiValor()

        ' Retorna os dados para as propriedades do objeto
        Me.CapacidadeArmazenamento = CDec(drTabela.Item("Capacidade de Armazenamento"))

    End Sub

    ' Localiza um registro
    ' Entrada: nenhuma
    ' Saida: true se localizado, false caso contrario, carrega os atributos com o registro encontrado
    Private Function Localizar() As Boolean

        'Inicializa o Retorno
        Localizar = False

        'Atualiza recordset e testa se existem registros
        If AtualizaRecordset(1) Then
            Localizar = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

End Class
