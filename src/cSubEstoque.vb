Imports System.Windows.Forms, System.Data.OleDb


''' <summary>
''' Holds one SubEstoque row in its properties, identified by company, product code and
''' sub-stock type. The Localizar methods load a found row into these properties, and Incluir
''' and Alterar write them out. Every method overwrites gSQL before running it, so only one
''' query is built and run at a time.
''' </summary>
Public Class cSubEstoque

    Private mEmpresa As Int16
    Private mCodigoProduto As Int32
    Private mCodigoTipoSubEstoque As Int16
    Private mQuantidade As Decimal

    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
    ''' <summary>
    ''' Set only by LocalizarNome and cleared as soon as it is bound, so a later query never
    ''' gets a leftover parameter.
    ''' </summary>
    Private mNomePesquisa As String


    'DADOS DA CLASSE
    Public Property Empresa() As Int16
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Int16)
            mEmpresa = Value
        End Set
    End Property

    Public Property CodigoProduto() As Int32
        Get
            CodigoProduto = mCodigoProduto
        End Get
        Set(ByVal Value As Int32)
            mCodigoProduto = Value
        End Set
    End Property

    Public Property CodigoTipoSubEstoque() As Int16
        Get
            CodigoTipoSubEstoque = mCodigoTipoSubEstoque
        End Get
        Set(ByVal Value As Int16)
            mCodigoTipoSubEstoque = Value
        End Set
    End Property
    Public Property Quantidade() As Decimal
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal Value As Decimal)
            mQuantidade = Value
        End Set
    End Property

    'EXIBE UM REGISTRO NO RECORDSET
    Private Sub AtribuiValor()
        ' Runs only after Read returned True. A null column cannot convert to these types and
        ' throws here.
        Empresa = drTabela("Empresa")
        CodigoProduto = drTabela("Codigo do Produto")
        CodigoTipoSubEstoque = drTabela("Codigo do Tipo do SubEstoque")
        Quantidade = drTabela("Quantidade")
    End Sub

    'ATUALIZA RECORDSET MANDANDO DADOS DE ACORDO COM O SQL
    Private Function AtualizaRecordset(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean) As Boolean
        Dim NovaQtd As Int16

        AtualizaRecordset = False

        ' Len returns Integer, so a query longer than 32767 characters does not fit Int16 and
        ' throws here, outside the Try.
        NovaQtd = Len(gSQL)
        ' gSQL must begin with the six letters SELECT. Example: "SELECT Empresa, ... FROM
        ' SubEstoque" with pQtdRegistro 1 becomes "SELECT Top 1 Empresa, ... FROM SubEstoque",
        ' because the second Mid starts at character 7, the space after SELECT.
        If pQtdRegistro > 0 Then
            'limita a quantidade de registros inserindo TOP logo apos o SELECT, assim:
            'SELECT Top 1 Empresa, ... FROM SubEstoque ...
            gSQL = Mid(gSQL, 1, 6) _
                 & " Top " & pQtdRegistro _
                 & Mid(gSQL, 7, NovaQtd - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            If mNomePesquisa IsNot Nothing Then
                ' OLE DB binds parameters by position, not by name, so this value fills the
                ' single ? in the query and "@Nome" is only a label.
                cmd.Parameters.AddWithValue("@Nome", mNomePesquisa)
                mNomePesquisa = Nothing
            End If
            ' The reader is left open here. Callers copy the row through AtribuiValor and then
            ' close drTabela and dispose cmd themselves.
            drTabela = cmd.ExecuteReader

            'aqui está lendo registro, só vai dar TRUE se ler algum
            If pLeRegistro Then
                If drTabela.Read Then
                    AtualizaRecordset = True
                End If
                'aqui está apenas verificando se tem algum registro
            Else
                ' With pLeRegistro False the result is True whenever the query runs, even with
                ' no rows, and the reader stays before the first row.
                AtualizaRecordset = True
            End If
        Catch ex As System.Exception ' capturar erro
            ' On any error a message is shown, the result stays False and nothing is rethrown.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Returns exactly what AtualizaRecordset returns.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean) As Boolean
        Localizar = False
        If AtualizaRecordset(pQtdRegistro, pLeRegistro) Then
            Localizar = True
        End If
    End Function


    'PREPARA STRING SQL PARA PESQUISA
    Private Function PreparaSQL(ByVal pCondicao As String, _
                                ByVal pTipoOrdem As String) As String

        ' Trim drops the trailing space when pTipoOrdem is empty. pCondicao must start with
        ' WHERE, since it goes right after the table name.
        PreparaSQL = Trim("SELECT Empresa, [Codigo do Produto], [Codigo do Tipo do SubEstoque], Quantidade FROM SubEstoque " _
                         & pCondicao & " " _
                         & pTipoOrdem)

    End Function

    '------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------


    'EXCLUI REGISTRO ATUAL
    Public Function Excluir(ByVal pEmpresa As Int16, _
                            ByVal pCodigoProduto As Int32, _
                            ByVal pCodigoTipoSubEstoque As Int16) As Boolean
        ' Returns False both on error and when no row has this key.
        Excluir = False
        Try
            gSQL = "DELETE FROM SubEstoque"
            ' - - Atencao - -
            ' remover condicao para apagar TODOS os registros 
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Codigo do Produto] = " & pCodigoProduto
            gSQL = gSQL & " AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery gives the number of rows removed, and zero means nothing
            ' matched.
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch ex As System.Exception ' capturar erro
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    'INCLUI REGISTRO ATUAL
    Public Function Incluir() As Boolean
        ' Writes the current property values as a new row, so all four properties must be set
        ' or loaded first.
        Incluir = False
        Try
            gSQL = "INSERT INTO SubEstoque ( Empresa, [Codigo do Produto], [Codigo do Tipo do SubEstoque], Quantidade ) " _
            & "VALUES ( "
            sqlNumero(1, mEmpresa, ", ")
            sqlNumero(1, mCodigoProduto, ", ")
            sqlNumero(1, mCodigoTipoSubEstoque, ", ")
            sqlValor(1, mQuantidade, " )")
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch ex As System.Exception ' capturar erro
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    'ALTERA REGISTRO ATUAL
    Public Function Alterar(ByVal pEmpresa As Int16, _
                            ByVal pCodigoProduto As Int32, _
                            ByVal pCodigoTipoSubEstoque As Int16) As Boolean

        ' The WHERE uses the parameters while SET uses the properties, so the key itself can
        ' change. Pass the stored key and set the properties to the new values. Example: pass
        ' 1, 10, 2 with CodigoProduto set to 11, and the row moves to product 11.
        Alterar = False
        Try

            gSQL = "UPDATE SubEstoque SET "
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlNumero(2, ", [Codigo do Produto] = ", mCodigoProduto)
            sqlNumero(2, ", [Codigo do Tipo do SubEstoque] = ", mCodigoTipoSubEstoque)
            sqlValor(2, ", Quantidade = ", mQuantidade)

            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Codigo do Produto] = " & pCodigoProduto
            gSQL = gSQL & " AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch ex As System.Exception ' capturar erro
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    'ALTERA QUANTIDADE DE UM PRODUTO EM UM TIPO DE SUBESTOQUE
    Public Function AlterarQuantidade(ByVal pEmpresa As Int16, _
                                      ByVal pCodigoProduto As Int32, _
                                      ByVal pCodigoTipoSubEstoque As Int16, _
                                      ByVal pQuantidade As Decimal, _
                                      ByVal pAdiciona As Boolean) As Boolean

        ' Changes only the stored quantity, relative to its current value in the database. The
        ' properties of this object are neither read nor updated. Example: stored 10,
        ' pQuantidade 3, pAdiciona False gives 7.
        AlterarQuantidade = False
        Dim vSinal As String
        If pAdiciona = True Then
            vSinal = "+"
        Else
            vSinal = "-"
        End If

        Try
            gSQL = "UPDATE SubEstoque SET "
            sqlValor(2, "Quantidade = Quantidade " & vSinal & " ", pQuantidade)

            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Codigo do Produto] = " & pCodigoProduto
            gSQL = gSQL & " AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
            cmd = New OleDbCommand(gSQL, gConn)
            ' Zero rows affected means no record has this key. No record is created and the
            ' result is False.
            If cmd.ExecuteNonQuery > 0 Then
                AlterarQuantidade = True
            End If
        Catch ex As System.Exception ' capturar erro
            MessageBox.Show("Erro ao Alterar Quantidade.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    'LOCALIZA REGISTRO ANTERIOR
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False
        Dim vCondicao As String
        vCondicao = " WHERE Empresa = " & mEmpresa
        vCondicao = vCondicao & " AND ([Codigo do Produto] < " & mCodigoProduto
        vCondicao = vCondicao & " OR ([Codigo do Produto] = " & mCodigoProduto & " AND [Codigo do Tipo do SubEstoque] < " & mCodigoTipoSubEstoque & "))"
        ' Descending order with Top 1 returns the highest record that meets the condition.
        gSQL = PreparaSQL(vCondicao, "ORDER BY Empresa DESC, [Codigo do Produto] DESC, [Codigo do Tipo do SubEstoque] DESC")
        If Localizar(1, True) Then
            LocalizarAnterior = True
            ' Properties change only when a row was found; otherwise they keep the current
            ' record.
            AtribuiValor()
        End If

        'encerra acesso com o banco de dados e libera o componente "cmd"

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    'LOCALIZA REGISTRO ATUAL
    Public Function LocalizarCodigo(ByVal pEmpresa As Int16, _
                                    ByVal pCodigoProduto As Int32, _
                                    ByVal pCodigoTipoSubEstoque As Int16) As Boolean
        LocalizarCodigo = False
        Dim vCondicao As String
        vCondicao = " WHERE Empresa = " & pEmpresa
        vCondicao = vCondicao & " AND [Codigo do Produto] = " & pCodigoProduto
        vCondicao = vCondicao & " AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
        gSQL = PreparaSQL(vCondicao, "")
        If Localizar(1, True) Then
            LocalizarCodigo = True
            AtribuiValor()
        End If

        'encerra acesso com o banco de dados e libera o componente "cmd"

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    Public Function LocalizarNome(ByVal pNome As String) As Boolean
        LocalizarNome = False
        ' A Nothing name is searched as an empty string, so AtualizaRecordset always has a
        ' value to bind.
        mNomePesquisa = If(pNome, String.Empty)
        ' The ? is filled from mNomePesquisa inside AtualizaRecordset.
        gSQL = PreparaSQL(" WHERE Nome = ?", "")
        If Localizar(1, True) Then
            LocalizarNome = True
            AtribuiValor()
        End If

        'encerra acesso com o banco de dados e libera o componente "cmd"

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    'LOCALIZA PRIMEIRO REGISTRO
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False
        Dim vCondicao As String
        vCondicao = " WHERE Empresa = " & mEmpresa
        ' Ascending order with Top 1 returns the lowest record that meets the condition.
        gSQL = PreparaSQL(vCondicao, "ORDER BY Empresa ASC, [Codigo do Produto] ASC, [Codigo do Tipo do SubEstoque] ASC")
        If Localizar(1, True) Then
            LocalizarPrimeiro = True
            AtribuiValor()
        End If

        'encerra acesso com o banco de dados e libera o componente "cmd"

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    'LOCALIZA PROXIMO REGISTRO
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False
        Dim vCondicao As String
        vCondicao = " WHERE Empresa = " & mEmpresa
        vCondicao = vCondicao & " AND ([Codigo do Produto] > " & mCodigoProduto
        vCondicao = vCondicao & " OR ([Codigo do Produto] = " & mCodigoProduto & " AND [Codigo do Tipo do SubEstoque] > " & mCodigoTipoSubEstoque & "))"
        ' Ascending order with Top 1 returns the lowest record that meets the condition. When
        ' none does, the result is False and the properties stay as they were.
        gSQL = PreparaSQL(vCondicao, "ORDER BY Empresa ASC, [Codigo do Produto] ASC, [Codigo do Tipo do SubEstoque] ASC")
        If Localizar(1, True) Then
            LocalizarProximo = True
            AtribuiValor()
        End If

        'encerra acesso com o banco de dados e libera o componente "cmd"

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    'LOCALIZA ULTIMO REGISTRO
    Public Function LocalizarUltimo(ByVal pEmpresa As Int16, _
                                    ByVal pCodigoProduto As Int32, _
                                    ByVal pCodigoTipoSubEstoque As Int16) As Boolean
        LocalizarUltimo = False
        Dim vCondicao As String
        vCondicao = " WHERE Empresa = " & pEmpresa
        ' Descending order with Top 1 returns the company's last record; the product and type
        ' passed in do not narrow it.
        gSQL = PreparaSQL(vCondicao, "ORDER BY Empresa DESC, [Codigo do Produto] DESC, [Codigo do Tipo do SubEstoque] DESC")
        If Localizar(1, True) Then
            LocalizarUltimo = True
            AtribuiValor()
        End If

        'encerra acesso com o banco de dados e libera o componente "cmd"

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    'MONTA OBJETO DATASET PARA O ACESSO DA TABELA
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        ' The dataset table is always named SubEstoque, whatever pSQL selects. If Fill fails,
        ' a message is shown and the function returns Nothing, since MontaDS is never
        ' assigned.
        Dim vDataSet As New DataSet
        Try
            'CRIA UM NOVO OBJETO de DATAADAPTER
            '        que executa o SQL em 
            '        gConn (conexao com arquivo de dados)
            '        e permite acesso FISICO a tabela SubEstoque

            daTabela = New OleDbDataAdapter(pSQL, gConn)

            'permite acesso LOGICO a tabela SubEstoque,
            'possibilitando mostra-la na tela
            'com comando SQL

            daTabela.Fill(vDataSet, "SubEstoque")

            'atribui objeto DataSet exportando tabela logica para
            'outros programas (formularios, relatorios, etc...)

            MontaDS = vDataSet

        Catch ex As System.Exception ' capturar erro
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try

    End Function
End Class
