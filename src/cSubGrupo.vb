Imports System.Windows.Forms, System.Data.OleDb


''' <summary>
''' Holds one Sub_Grupo row, code and name. Unlike cSubEstoque, Localizar here copies the row
''' and closes the reader itself.
''' </summary>
Public Class cSubGrupo

    Private mCodigo As Int16
    Private mNome As String

    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
    ''' <summary>
    ''' Set only by LocalizarNome and cleared once bound, so later queries get no leftover
    ''' parameter.
    ''' </summary>
    Private mNomePesquisa As String

    'DADOS DA CLASSE
    Public Property Codigo() As Int16
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Int16)
            mCodigo = Value
        End Set
    End Property
    Public Property Nome() As String
        Get
            Nome = mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property

    'EXIBE UM REGISTRO NO RECORDSET
    Private Sub AtribuiValor()
        ' Runs only after a successful Read. A null column in the row cannot convert and
        ' throws here.
        Nome = drTabela("Nome")
        Codigo = drTabela("Codigo")
    End Sub

    'ATUALIZA RECORDSET MANDANDO DADOS DE ACORDO COM O SQL
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, _
                               ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim NovaQtd As Int16

        Localizar = False

        ' gSQL must begin with SELECT. Example: "SELECT Codigo, Nome FROM Sub_Grupo ORDER BY
        ' Codigo ASC" with 1 becomes "SELECT Top 1 Codigo, Nome FROM Sub_Grupo ORDER BY Codigo
        ' ASC". Queries over 32767 characters overflow Int16 here.
        NovaQtd = Len(gSQL)
        If pQtdRegistro > 0 Then
            'limita a quantidade de registros inserindo TOP logo apos o SELECT, assim:
            'SELECT Top 1 Codigo, Nome FROM Sub_Grupo ...
            gSQL = Mid(gSQL, 1, 6) _
                 & " Top " & pQtdRegistro _
                 & Mid(gSQL, 7, NovaQtd - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            If mNomePesquisa IsNot Nothing Then
                ' Bound by position to the single ?, and the name is ignored by OLE DB.
                cmd.Parameters.AddWithValue("@Nome", mNomePesquisa)
                mNomePesquisa = Nothing
            End If
            drTabela = cmd.ExecuteReader

            'aqui está lendo registro, só vai dar TRUE se ler algum
            If pLeRegistro Then
                If drTabela.Read Then
                    ' Copying has to happen before the Finally closes the reader, because a
                    ' closed reader cannot be read.
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                    Localizar = True
                End If
                'aqui está apenas verificando se tem algum registro
            Else
                Localizar = True
            End If
        Catch ex As System.Exception ' capturar erro
            ' On error the message is shown and the result stays False.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Every caller in this class passes True, so no reader stays open after a search.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    'PREPARA STRING SQL PARA PESQUISA
    Private Function PreparaSQL(ByVal pCondicao As String, _
                                ByVal pTipoOrdem As String) As String

        ' pCondicao must begin with WHERE. The space after the table name separates it.
        PreparaSQL = Trim("SELECT Codigo, Nome FROM Sub_Grupo " _
                         & pCondicao & " " _
                         & pTipoOrdem)

    End Function

    '------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------


    'EXCLUI REGISTRO ATUAL
    Public Function Excluir(ByVal pCodigo As Int16) As Boolean
        ' False on error or when no row has this code.
        Excluir = False
        Try
            gSQL = "DELETE FROM Sub_Grupo"
            ' - - Atencao - -
            ' remover condicao para apagar TODOS os registros 
            gSQL = gSQL & " WHERE Codigo = " & pCodigo
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch ex As System.Exception ' capturar erro
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    'INCLUI REGISTRO ATUAL
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO Sub_Grupo ( Codigo, Nome ) " _
            & "VALUES ( "
            sqlNumero(1, mCodigo, ", ")
            ' The name is bound as the only ? parameter, by position.
            gSQL = gSQL & "? )"
            cmd = New OleDbCommand(gSQL, gConn)
            ' A Nothing name is stored as an empty string, so the parameter always has a
            ' value.
            cmd.Parameters.AddWithValue("@Nome", If(mNome, String.Empty))
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch ex As System.Exception ' capturar erro
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    'ALTERA REGISTRO ATUAL
    Public Function Alterar(ByVal pCodigo As Int16) As Boolean
        ' Only Nome is changed. Codigo stays as the key and is not updated.
        Alterar = False
        Try
            gSQL = "UPDATE Sub_Grupo SET "
            gSQL = gSQL & "Nome = ?"

            gSQL = gSQL & " WHERE Codigo = " & pCodigo
            cmd = New OleDbCommand(gSQL, gConn)
            cmd.Parameters.AddWithValue("@Nome", If(mNome, String.Empty))
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch ex As System.Exception ' capturar erro
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    'LOCALIZA REGISTRO ANTERIOR
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False
        ' Works from the current Codigo. When none is lower, the result is False and the
        ' properties keep the current record.
        gSQL = PreparaSQL("WHERE Codigo < " & mCodigo, "ORDER BY Codigo DESC")
        LocalizarAnterior = Localizar(1, True, True, True)
    End Function

    'LOCALIZA REGISTRO ATUAL
    Public Function LocalizarCodigo(ByVal pCodigo As Int16) As Boolean
        LocalizarCodigo = False
        gSQL = PreparaSQL("WHERE Codigo = " & pCodigo, "")
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    Public Function LocalizarNome(ByVal pNome As String) As Boolean
        LocalizarNome = False
        mNomePesquisa = If(pNome, String.Empty)
        gSQL = PreparaSQL("WHERE Nome = ?", "")
        LocalizarNome = Localizar(1, True, True, True)
    End Function

    'LOCALIZA PRIMEIRO REGISTRO
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False
        ' No filter, so Top 1 in ascending order gives the lowest Codigo. An empty table gives
        ' False.
        gSQL = PreparaSQL("", "ORDER BY Codigo ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)
    End Function

    'LOCALIZA PROXIMO REGISTRO
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False
        ' When no Codigo is higher, the result is False and the current record stays loaded.
        gSQL = PreparaSQL("WHERE Codigo > " & mCodigo, "ORDER BY Codigo ASC")
        LocalizarProximo = Localizar(1, True, True, True)
    End Function

    'LOCALIZA ULTIMO REGISTRO
    Public Function LocalizarUltimo() As Boolean
        LocalizarUltimo = False
        ' Top 1 in descending order gives the highest Codigo. An empty table gives False.
        gSQL = PreparaSQL("", "ORDER BY Codigo DESC")
        LocalizarUltimo = Localizar(1, True, True, True)
    End Function

    'MONTA OBJETO DATASET PARA O ACESSO DA TABELA
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        ' The dataset table is always named Sub_Grupo. On error a message is shown and Nothing
        ' is returned.
        Dim vDataSet As New DataSet
        Try
            'CRIA UM NOVO OBJETO de DATAADAPTER
            '        que executa o SQL em 
            '        gConn (conexao com arquivo de dados)
            '        e permite acesso FISICO a tabela Sub_Grupo

            daTabela = New OleDbDataAdapter(pSQL, gConn)

            'permite acesso LOGICO a tabela Sub_Grupo,
            'possibilitando mostra-la na tela
            'com comando SQL

            daTabela.Fill(vDataSet, "Sub_Grupo")

            'atribui objeto DataSet exportando tabela logica para
            'outros programas (formularios, relatorios, etc...)

            MontaDS = vDataSet

        Catch ex As System.Exception ' capturar erro
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

End Class
