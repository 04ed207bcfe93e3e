Imports System.Windows.Forms

Public Class cMovimentoNFeXml

    ' *** Definição dos atributos para cada uma das colunas da tabela principal.
    ' *** Campos --> Empresa , Serie , Numero , NomeArquivo , Imagem , Data

    Private mEmpresa As Integer
    Private mSerie As String                                        ' *** ATENCAO
    Private mNumero As Integer
    Private mNomeArquivo As String
    Private mImagem As System.Byte()
    Private mData As Date

    Private daTabela As OleDb.OleDbDataAdapter
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand


    ' *** Definição de PROPRIEDADES para cada um dos atributos acima.

    Property Empresa() As Integer
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal pEmpresa As Integer)
            mEmpresa = pEmpresa
        End Set
    End Property

    Property Serie() As String
        Get
            Serie = mSerie
        End Get
        Set(ByVal pSerie As String)
            mSerie = pSerie
        End Set
    End Property

    Property Numero() As Integer
        Get
            Numero = mNumero
        End Get
        Set(ByVal pNumero As Integer)
            mNumero = pNumero
        End Set
    End Property

    Property NomeArquivo() As String
        Get
            NomeArquivo = mNomeArquivo
        End Get
        Set(ByVal pNomeArquivo As String)
            mNomeArquivo = pNomeArquivo
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object, but the setter casts to Byte(), so any other type raises
    ''' InvalidCastException.
    ''' </summary>
    Property Imagem() As Object
        Get
            Imagem = mImagem
        End Get
        Set(ByVal pImagem As Object)
            mImagem = CType(pImagem, Byte())
        End Set
    End Property

    Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal pData As Date)
            mData = pData
        End Set
    End Property


    ' *** Neste item, implementa os métodos que embasam nossa Classe de Acesso a Dados ( DLL ), conforme segue abaixo:
    ' *** - Alterar, Excluir, GravaArquivoNoHD, Incluir, LocalizarCodigo, MontaDS, AtribuiValor & Localizar.

    Public Function Alterar(ByVal pEmpresa As Integer, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean

        Alterar = False

        Try

            gSQL = "UPDATE MovimentoNFeXml SET "
            sqlNumero(2, "Empresa = ", Me.mEmpresa.ToString)
            sqlTexto(2, ", Serie = ", Me.mSerie)
            sqlNumero(2, ", Numero = ", Me.mNumero.ToString)
            sqlTexto(2, ", [Nome do Arquivo] = ", Me.mNomeArquivo)
            sqlData(2, ", Data = ", Me.mData.ToString)

            ' The WHERE uses the key passed in, while SET writes the key from the properties, so
            ' this call can also move a record to a new key.
            gSQL &= " WHERE Empresa = " & pEmpresa
            gSQL &= " AND Serie = " & PreparaTexto(pSerie)
            gSQL &= " AND Numero = " & pNumero

            ' Runs on the shared gConn, which must already be open.
            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            ' Returns True only when at least one row changed. Zero rows is logged as an error.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", "Err.Description", gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Always returns False and never touches the table.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Integer, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
        ' *** Por enquanto não será implementada uma rotina para Excluir dados da tabela MovimentoNFeXml
        Excluir = False
    End Function

    Public Function GravaArquivoNoHD(ByVal pEmpresa As Integer, ByVal pSerie As String, ByVal pNumero As Integer, ByVal pDiretorio As String) As Boolean
        'Declara Variável de Retorno
        Dim Retorno As Boolean

        'Declara Variáveis de Objeto
        Dim ConexaoBd As OleDb.OleDbConnection
        Dim ComandoBd As OleDb.OleDbCommand
        Dim LeitorDataReader As OleDb.OleDbDataReader

        Dim Arquivo As System.IO.FileStream
        Dim ImagemArquivo() As Byte
        Dim StringConexao As String
        Dim NomeArquivo As String


        'Atribui valores para as variáveis
        Retorno = False
        StringConexao = gStringConexao

        gSQL = "SELECT [Nome do Arquivo], Imagem"
        gSQL &= " FROM MovimentoNFeXml"
        gSQL &= " WHERE Empresa = " & pEmpresa
        gSQL &= " AND Serie = " & PreparaTexto(pSerie)
        gSQL &= " AND Numero = " & pNumero


        'Cria conexao e executa instrução SQL
        Try
            ' Uses its own connection built from gStringConexao rather than the shared gConn.
            ConexaoBd = New OleDb.OleDbConnection(StringConexao)
            ComandoBd = New OleDb.OleDbCommand(gSQL, ConexaoBd)

            ConexaoBd.Open()
            LeitorDataReader = ComandoBd.ExecuteReader

            'Verifica se retonou registro
            If LeitorDataReader.Read = False Then
                Exit Try
            End If

            'Lê retorno
            ImagemArquivo = CType(LeitorDataReader.Item("Imagem"), System.Byte())
            NomeArquivo = System.IO.Path.Combine(pDiretorio, System.IO.Path.GetFileName(CType(LeitorDataReader.Item("Nome do Arquivo"), String)))

            'Se o arquivo já existir, apaga o arquivo antigo
            If gArqTxt.FileExists(NomeArquivo) = True Then
                gArqTxt.DeleteFile(NomeArquivo, True)
            End If

            'Cria o arquivo xml no hd
            Arquivo = New System.IO.FileStream(NomeArquivo, IO.FileMode.OpenOrCreate, System.IO.FileAccess.Write)
            Arquivo.Write(ImagemArquivo, 0, ImagemArquivo.Length)
            Arquivo.Close()

            Retorno = True
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":GravaArquivoNoHD - Erro não identificado.", Err.Description, gSQL)
            MessageBox.Show("Não foi possível gravar o arquivo em anexo no disco!", "Erro de Gravação.", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            If Not LeitorDataReader Is Nothing Then LeitorDataReader.Close()
            If Not ConexaoBd Is Nothing Then ConexaoBd.Close()
        End Try

        GravaArquivoNoHD = Retorno
    End Function

    Public Function Incluir() As Boolean
        ' *** Variáveis
        Dim ficheiro As System.IO.FileStream
        Dim leitor As System.IO.StreamReader
        Dim stringConexao As String

        Dim cn As OleDb.OleDbConnection
        Dim cmd As OleDb.OleDbCommand

        ' Imagem must already hold the file bytes, because its length sizes the LongVarBinary
        ' parameter below.
        Dim bytes() As Byte = CType(Imagem, Byte())

        ' ******************************************************************************************************************************************************
        ' *** Inicializando a variável de retorno.
        Incluir = False

        ' *** Um teste para verificar se já foi passado o endereço do arquivo (diretório e nome), se não foi, então registrar o erro no log
        ' *** e retornar.
        If Len(NomeArquivo) > 0 Then
            Try
                ficheiro = New System.IO.FileStream(NomeArquivo, IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            Catch
                CriaLogRN(Me.GetType.Name & ":Incluir - Arquivo não identificado.", Err.Description, NomeArquivo)
                Exit Function
            End Try
            leitor = New System.IO.StreamReader(ficheiro)
        Else
            CriaLogRN(Me.GetType.Name & ":Incluir - Arquivo não identificado.", "Não foi passado o Nome do Arquivo.", "")
            Exit Function
        End If

        ' *** Captura da Stringconexão, informando QUAL banco que vai ser lido.
        stringConexao = gStringConexao

        ' *** Instrução SQL de INSERT...
        gSQL = "INSERT INTO MovimentoNFeXml ( Empresa, Serie, Numero, [Nome do Arquivo], Data, Imagem )" & " VALUES " & "(?,?,?,?,?,?)"

        ' *** Inicia os objetos CONEXAO e COMANDO.
        cn = New OleDb.OleDbConnection(stringConexao)
        cmd = New OleDb.OleDbCommand(gSQL, cn)

        Try

            Dim bytesImagem(CInt(ficheiro.Length - 1)) As Byte

            ficheiro.Read(bytesImagem, 0, CInt(ficheiro.Length))

            ' OLE DB parameters are bound by position, not by name. The Add calls must follow the
            ' order of the ? marks in the INSERT.
            With cmd
                .Parameters.Add("@Empresa", System.Data.OleDb.OleDbType.Integer, 5).Value = Empresa
                .Parameters.Add("@Serie", System.Data.OleDb.OleDbType.VarChar, 2).Value = Serie
                .Parameters.Add("@Numero", System.Data.OleDb.OleDbType.Integer, 5).Value = Numero
                .Parameters.Add("@[Nome do Arquivo]", System.Data.OleDb.OleDbType.VarChar, 100).Value = NomeArquivo
                .Parameters.Add("@Data", System.Data.OleDb.OleDbType.Date, 10).Value = Data
                .Parameters.Add("@Imagem", System.Data.OleDb.OleDbType.LongVarBinary, bytes.Length).Value = Imagem
            End With

            cn.Open()

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "Err.Description", gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cn.Close()
            cn.Dispose()
            ficheiro.Flush()
            ficheiro.Close()
        End Try

    End Function

    Public Function LocalizarCodigo(ByVal pEmpresa As Integer, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
        ' *****************************
        ' *** Inicio da Rotina
        ' *****************************

        ' *** Inicializa variável de retorno.
        LocalizarCodigo = False

        ' *** Monta a Condição...
        Dim Condicao As String = " WHERE Empresa = " & pEmpresa
        Condicao &= " AND Serie = " & PreparaTexto(pSerie)
        Condicao &= " AND Numero = " & pNumero

        ' *** Prepara a instrução SQL para a leitura do registro.
        gSQL = PreparaSQL(Condicao, "")

        ' *** Efetua a leitura do registro......
        LocalizarCodigo = Localizar(1, True, True, True)

    End Function
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        ' *** Variável para Retorno da Função....
        Dim ds As DataSet = New DataSet

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "MovimentoNFeXml")
            MontaDS = ds
        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
            ds = New DataSet
            MontaDS = ds

        Finally
            ' ************************************************
            ' *** Por enquanto a rotina não usa nenhum objeto
            ' *** que precisa ser fechado/destruido.
            ' ************************************************

        End Try
    End Function

    Private Sub AtribuiValor()
        ' *** Variáveis
        Dim xLocal As Int16

        ' *****************************
        ' *** Inicio da Rotina
        ' *****************************

        Try
            ' *** os métodos devem ser chamados na ordem em que
            ' *** os itens de dados aparecem na instrução SELECT.

            ' ************************************************************************************
            ' *** Nesta parte, cada módulo é tratado a parte para que possa ser identificado
            ' *** em que parte (linha aproximada) eventuais mensagens de erro foram geradas.
            xLocal = 1
            Empresa = CType(drTabela.Item("Empresa"), Integer)

            xLocal = 2
            Serie = CType(drTabela.Item("Serie"), String)

            xLocal = 3
            Numero = CType(drTabela.Item("Numero"), Integer)

            xLocal = 4
            NomeArquivo = CType(drTabela.Item("Nome do Arquivo"), String)

            xLocal = 5
            ' A null Data becomes a time-only value instead of failing the cast from DBNull.
            If IsDBNull(drTabela.Item("Data")) = True Then
                Data = CType("00:00:00", Date)
            Else
                Data = CType(drTabela.Item("Data"), Date)
            End If

            xLocal = 6
            Imagem = drTabela.Item("Imagem")

        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
        End Try
    End Sub

    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim TamSQL As Int16

        ' *** Inclusão desta linha para que o Código abaixo não dê erro
        ' *** de definição de variável.
        Localizar = False

        ' *** Determinando valor inicial do tamanho da sql
        TamSQL = Len(gSQL)

        'monta o numero de registros a serem lidos.
        If pQtdRegistro > 0 Then
            ' Inserts the row limit right after the first six characters, so gSQL must start with
            ' SELECT. With pQtdRegistro = 1, "SELECT Empresa, ..." becomes "SELECT Top 1 Empresa,
            ' ...". TamSQL is Int16, so the statement must stay under 32768 characters.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, TamSQL - 6)
        End If

        'Le registro(s) do banco
        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            ' With pLeRegistro = False the result is True as soon as the query runs, even when no
            ' row comes back.
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True

                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' With pFecha = False, drTabela stays open on the shared gConn and the caller must
            ' close it before that connection runs another command.
            If pFecha = True Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Trim drops the trailing space left when pTipoOrdem is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        ' *** Definindo o SELECT que será buscado...
        PreparaSQL = Trim("SELECT Empresa, Serie, Numero, [Nome do Arquivo], Imagem, Data" & " FROM MovimentoNFeXml " & pCondicao & " " & pTipoOrdem)

    End Function

End Class
