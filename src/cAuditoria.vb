' Reads, writes and steps through rows of the Auditoria table over the shared connection gConn,
' keeping one row's eight columns in the fields behind the properties. Six of those columns act as
' the row key in every WHERE clause: user code, Data, Hora, Sequencia, program name and Operacao.
' Each method builds its SQL text in the shared global gSQL, so no two steps may build SQL at
' once. Lookups go through PreparaSQL and then Localizar, which limits the query with Top and
' loads the found row into the properties, so the next and previous searches step from whatever
' row was loaded last. Failures are shown in a message box, and the method returns False instead
' of raising.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Public Class cAuditoria

    ''' <summary>
    ''' The fields from here through mOperacao form the key. Computador and Observacao are plain
    ''' data and never appear in a WHERE clause.
    ''' </summary>
    Dim mCodigoUsuario As Short
    Dim mData As Date
    Dim mHora As Date
    Dim mSequencia As Short
    Dim mNomeInternoPrograma As String
    Dim mOperacao As Short
    Dim mComputador As String
    Dim mObservacao As String


    ''' <summary>
    ''' Shared by the methods below. Localizar leaves drTabela and cmd open when asked, so a caller
    ''' can still read the row afterwards.
    ''' </summary>
    Dim daTabela As OleDbDataAdapter
    Dim drTabela As OleDbDataReader
    Dim cmd As OleDbCommand

#Region "Propriedades"
    Public Property CodigoUsuario() As Short
        Get
            CodigoUsuario = mCodigoUsuario
        End Get
        Set(ByVal Value As Short)
            mCodigoUsuario = Value
        End Set
    End Property

    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    Public Property Hora() As Date
        Get
            Hora = mHora
        End Get
        Set(ByVal Value As Date)
            mHora = Value
        End Set
    End Property

    Public Property Sequencia() As Short
        Get
            Sequencia = mSequencia
        End Get
        Set(ByVal Value As Short)
            mSequencia = Value
        End Set
    End Property

    Public Property NomeInternoPrograma() As String
        Get
            NomeInternoPrograma = mNomeInternoPrograma
        End Get
        Set(ByVal Value As String)
            mNomeInternoPrograma = Value
        End Set
    End Property

    Public Property Operacao() As Short
        Get
            Operacao = mOperacao
        End Get
        Set(ByVal Value As Short)
            mOperacao = Value
        End Set
    End Property

    Public Property Computador() As String
        Get
            Computador = mComputador
        End Get
        Set(ByVal Value As String)
            mComputador = Value
        End Set
    End Property

    Public Property Observacao() As String
        Get
            Observacao = mObservacao
        End Get
        Set(ByVal Value As String)
            mObservacao = Value
        End Set
    End Property

#End Region

#Region "Funções"
    ''' <summary>
    ''' The new values come from the current properties, while the parameters give the old key that
    ''' picks the row. This lets a caller change key columns, such as Sequencia, in place. Returns
    ''' True only when at least one row was updated.
    ''' </summary>
    Public Function Alterar(ByVal pCodigoUsuario As Short, ByVal pData As Date, ByVal pHora As Date, ByVal pSequencia As Short, ByVal pNomeInternoPrograma As String, ByVal pOperacao As Short) As Boolean

        Dim blnOk As Boolean = False
        Try
            gSQL = "UPDATE Auditoria SET "
            ' Mode 2 takes the SQL text before the value as its label, while Incluir uses mode 1
            ' with the value first and then a separator.
            sqlNumero(2, "[Codigo do Usuario] = ", CStr(mCodigoUsuario))
            sqlData(2, ", Data = ", CStr(mData))
            gSQL = gSQL & ", Hora = " & PreparaHora(mHora)
            sqlNumero(2, ", Sequencia = ", CStr(mSequencia))
            sqlTexto(2, ", [Nome Interno do Programa] = ", mNomeInternoPrograma)
            sqlNumero(2, ", Operacao = ", CStr(mOperacao))
            sqlTexto(2, ", Computador = ", mComputador)
            sqlTexto(2, ", Observacao = ", mObservacao)

            ' The WHERE values come from the parameters, not the fields, so the row is matched on
            ' its key as it was before the edit.
            gSQL = gSQL & " WHERE [Codigo do Usuario] = " & pCodigoUsuario
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Hora = " & PreparaHora(pHora)
            gSQL = gSQL & " AND Sequencia = " & pSequencia
            gSQL = gSQL & " AND [Nome Interno do Programa] = " & PreparaTexto(pNomeInternoPrograma)
            gSQL = gSQL & " AND Operacao = " & pOperacao

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then blnOk = True
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Alterar = blnOk
    End Function

    ''' <summary>
    ''' Deletes by the full six-column key. Returns True when one or more rows went, and False for
    ''' no match or an error.
    ''' </summary>
    Public Function Excluir(ByVal pCodigoUsuario As Short, ByVal pData As Date, ByVal pHora As Date, ByVal pSequencia As Short, ByVal pNomeInternoPrograma As String, ByVal pOperacao As Short) As Boolean

        Dim blnOk As Boolean = False
        Try
            gSQL = "DELETE FROM Auditoria"
            gSQL = gSQL & " WHERE [Codigo do Usuario] = " & pCodigoUsuario
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Hora = " & PreparaHora(pHora)
            gSQL = gSQL & " AND Sequencia = " & pSequencia
            gSQL = gSQL & " AND [Nome Interno do Programa] = " & PreparaTexto(pNomeInternoPrograma)
            gSQL = gSQL & " AND Operacao = " & pOperacao

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then blnOk = True
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Excluir = blnOk
    End Function

    ''' <summary>
    ''' Inserts the current properties as a new row. Sequencia is overwritten with the next free
    ''' number, and the caller can read it back from the property.
    ''' </summary>
    Public Function Incluir() As Boolean

        Dim blnOk As Boolean = False
        Try
            '' Pesquisa a próxima sequencia disponível.
            mSequencia = ProximaSequencia(mCodigoUsuario, mData, mHora, mNomeInternoPrograma, mOperacao)

            gSQL = "INSERT INTO Auditoria ( [Codigo do Usuario], Data, Hora, Sequencia, [Nome Interno do Programa], "
            gSQL = gSQL & "Operacao, Computador, Observacao ) VALUES ( "
            sqlNumero(1, CStr(mCodigoUsuario), ", ")
            sqlData(1, CStr(mData), ", ")
            gSQL = gSQL & PreparaHora(mHora) & ", "
            sqlNumero(1, CStr(mSequencia), ", ")
            sqlTexto(1, mNomeInternoPrograma, ", ")
            sqlNumero(1, CStr(mOperacao), ", ")
            sqlTexto(1, mComputador, ", ")
            ' Only the first 80 characters of the observation are stored. Mid returns a shorter
            ' text whole.
            sqlTexto(1, Mid(mObservacao, 1, 80), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                blnOk = True
            Else
                ' Reached when the statement runs but reports zero rows. The SQL text is logged
                ' with the message.
                CriaLogRN(Me.GetType().Name & ":Incluir - Não foi possível incluir.", Err.Description, gSQL)
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro (Auditoria).", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            CriaLogRN(Me.GetType().Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

        Incluir = blnOk
    End Function

    ''' <summary>
    ''' Loads the row just before the current one in key order. Returns False and leaves the
    ''' properties unchanged when the current row is the first.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim blnOk As Boolean = False
        Dim pCondicao As String

        ' The rows before the current one in the order of the six key columns. The descending
        ' order plus Top 1 then picks the highest such row.
        pCondicao = " WHERE ([Codigo do Usuario] < " & mCodigoUsuario & " OR ([Codigo do Usuario] = " & mCodigoUsuario
        ' Worked example: if the current key is (5, d, h, 2, 'X', 3), then (4, ...) passes at the
        ' first test, (5, d, h, 1, ...) passes at Sequencia, and (5, d, h, 2, 'X', 2) passes at
        ' the innermost Operacao test.
        pCondicao = pCondicao & " AND (Data < " & PreparaData(mData) & " OR (Data = " & PreparaData(mData)
        pCondicao = pCondicao & " AND (Hora < " & PreparaHora(mHora) & " OR (Hora = " & PreparaHora(mHora)
        pCondicao = pCondicao & " AND (Sequencia < " & mSequencia & " OR (Sequencia = " & mSequencia
        pCondicao = pCondicao & " AND ([Nome Interno do Programa] < " & PreparaTexto(mNomeInternoPrograma) & " OR ([Nome Interno do Programa] = " & PreparaTexto(mNomeInternoPrograma)
        ' The strict < on Operacao keeps the current row itself out. The ten closing parentheses
        ' close every group opened above.
        pCondicao = pCondicao & " AND Operacao < " & mOperacao & "))))))))))"

        gSQL = PreparaSQL(pCondicao, "ORDER BY [Codigo do Usuario] DESC, Data DESC, Hora DESC, " & _
                          "Sequencia DESC, [Nome Interno do Programa] DESC, Operacao DESC")

        ' Passing 1 makes Localizar insert Top 1 after SELECT, so only the nearest row in the
        ' descending order comes back.
        blnOk = Localizar(1, True, True, True)

        LocalizarAnterior = blnOk
    End Function

    ''' <summary>
    ''' Exact lookup on all six key columns. On a hit the row is copied into the properties; on a
    ''' miss they keep their old values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pCodigoUsuario As Short, ByVal pData As Date, ByVal pHora As Date, ByVal pSequencia As Short, ByVal pNomeInternoPrograma As String, ByVal pOperacao As Short) As Boolean

        Dim blnOk As Boolean = False
        Dim pCondicao As String

        pCondicao = " WHERE [Codigo do Usuario] = " & pCodigoUsuario
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)
        pCondicao = pCondicao & " AND Hora = " & PreparaHora(pHora)
        pCondicao = pCondicao & " AND Sequencia = " & pSequencia
        pCondicao = pCondicao & " AND [Nome Interno do Programa] = " & PreparaTexto(pNomeInternoPrograma)
        pCondicao = pCondicao & " AND Operacao = " & pOperacao

        gSQL = PreparaSQL(pCondicao, "")

        blnOk = Localizar(1, True, True, True)

        LocalizarCodigo = blnOk

    End Function

    Public Function LocalizarNome(ByVal pNome As String) As Boolean

        Dim blnOk As Boolean = False

        ' There is no ORDER BY, so when several rows share the name, the query does not fix which
        ' one is loaded.
        gSQL = PreparaSQL(" WHERE [Nome Interno do Programa] = " & PreparaTexto(pNome), "")
        blnOk = Localizar(1, True, True, True)

        LocalizarNome = blnOk
    End Function

    ''' <summary>
    ''' An empty condition with ascending order on the key means Top 1 returns the lowest row in the
    ''' whole table.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim blnOk As Boolean = False
        Dim pCondicao As String

        pCondicao = ""

        gSQL = PreparaSQL(pCondicao, "ORDER BY [Codigo do Usuario] ASC, Data ASC, Hora ASC, " & _
                          "Sequencia ASC, [Nome Interno do Programa] ASC, Operacao ASC")

        blnOk = Localizar(1, True, True, True)

        LocalizarPrimeiro = blnOk
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior. For current key (5, d, h, 2, 'X', 3), a row (5, d, h, 2, 'X',
    ''' 4) qualifies through the innermost Operacao &gt; test, and the current row itself never
    ''' does.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim blnOk As Boolean = False
        Dim pCondicao As String

        ' The rows after the current one in the order of the six key columns. The ascending
        ' order plus Top 1 then picks the lowest such row.
        pCondicao = " WHERE ([Codigo do Usuario] > " & mCodigoUsuario & " OR ([Codigo do Usuario] = " & mCodigoUsuario
        pCondicao = pCondicao & " AND (Data > " & PreparaData(mData) & " OR (Data = " & PreparaData(mData)
        pCondicao = pCondicao & " AND (Hora > " & PreparaHora(mHora) & " OR (Hora = " & PreparaHora(mHora)
        pCondicao = pCondicao & " AND (Sequencia > " & mSequencia & " OR (Sequencia = " & mSequencia
        pCondicao = pCondicao & " AND ([Nome Interno do Programa] > " & PreparaTexto(mNomeInternoPrograma) & " OR ([Nome Interno do Programa] = " & PreparaTexto(mNomeInternoPrograma)
        pCondicao = pCondicao & " AND Operacao > " & mOperacao & "))))))))))"

        gSQL = PreparaSQL(pCondicao, "ORDER BY [Codigo do Usuario] ASC, Data ASC, Hora ASC, " & _
                          "Sequencia ASC, [Nome Interno do Programa] ASC, Operacao ASC")

        blnOk = Localizar(1, True, True, True)

        LocalizarProximo = blnOk
    End Function

    Public Function LocalizarUltimo(ByVal pCodigoUsuario As Short, ByVal pData As Date, ByVal pHora As Date,
            ByVal pSequencia As Short, ByVal pNomeInternoPrograma As String, ByVal pOperacao As Short) As Boolean

        Dim blnOk As Boolean = False
        Dim pCondicao As String

        ' As in LocalizarPrimeiro, the whole table is read, so the last entry is found; the key
        ' passed in does not narrow it.
        pCondicao = ""

        ' Descending order with Top 1 returns the highest key in the table.
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Codigo do Usuario] DESC, Data DESC, Hora DESC, " & _
                          "Sequencia DESC, [Nome Interno do Programa] DESC, Operacao DESC")

        blnOk = Localizar(1, True, True, True)

        LocalizarUltimo = blnOk
    End Function

    ''' <summary>
    ''' Fills a DataSet table named Auditoria from any SELECT text. If Fill throws, the message is
    ''' shown and the function returns Nothing, because its result is assigned only after a
    ''' successful fill.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As DataSet = New DataSet

        Try   '---- Recupera os Registros
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Auditoria")
            MontaDS = ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

#End Region

#Region "Funções Privadas"
    ''' <summary>
    ''' Copies the current reader row into the properties. It is valid only after drTabela.Read has
    ''' returned True.
    ''' </summary>
    Private Sub AtribuiValor()
        CodigoUsuario = drTabela("Codigo do Usuario")
        Data = drTabela("Data")
        Hora = drTabela("Hora")
        Sequencia = drTabela("Sequencia")
        NomeInternoPrograma = drTabela("Nome Interno do Programa")
        Operacao = drTabela("Operacao")
        Computador = drTabela("Computador")
        Observacao = drTabela("Observacao")
    End Sub

    ''' <summary>
    ''' Runs the SELECT in gSQL. pQtdRegistro above zero adds Top n. pLeRegistro reads the first
    ''' row, and the result is True only if a row exists. pAtribuiValor loads that row into the
    ''' properties. pFecha closes the reader and the command afterwards.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Dim blnOk As Boolean = False
        Dim iTamanho As Short
        Dim msg As String

        iTamanho = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' This requires gSQL to start with a six-character keyword. For example, "SELECT
            ' [Codigo..." becomes "SELECT" & " Top 1" & " [Codigo...". The piece taken from
            ' position 7 starts with the space after SELECT. The rewritten text stays in gSQL.
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, iTamanho - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If pLeRegistro = True Then
                If drTabela.Read Then
                    blnOk = True
                    If pAtribuiValor = True Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' Without a read, the result is True as soon as the reader opens, and the caller
                ' then owns drTabela.
                blnOk = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' When pFecha is False, the reader and the command stay open for the caller, and that
            ' caller must close them, as ProximaSequencia does.
            If pFecha = True Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

        Localizar = blnOk

    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        '' Gera o SQL/padrão que será utilizado nas pesquisas.

        Dim psSQl As String

        psSQl = "SELECT [Codigo do Usuario], Data, Hora, Sequencia, [Nome Interno do Programa], "
        psSQl = psSQl & "Operacao, Computador, Observacao "
        psSQl = psSQl & "FROM Auditoria " & pCondicao & " " & pTipoOrdem
        ' Trim drops the trailing space left when no order clause is given. The text always begins
        ' with SELECT, which is what Localizar needs to insert Top.
        PreparaSQL = Trim(psSQl)
    End Function

    ''' <summary>
    ''' Finds the highest Sequencia among rows that match the other five key columns. For example,
    ''' with existing sequences 1 and 2, the descending order with Top 1 reads 2 and the function
    ''' returns 3. With no match it returns 1.
    ''' </summary>
    Private Function ProximaSequencia(ByVal pCodigoUsuario As Short, ByVal pData As Date, ByVal pHora As Date,
                    ByVal pNomeInternoPrograma As String, ByVal pOperacao As Short) As Short
        '' Retorna a próxima Sequencia para o registro.

        Try
            ' Set first, so an error later in the method still returns 1.
            ProximaSequencia = 1

            gSQL = "SELECT Sequencia FROM Auditoria"
            gSQL = gSQL & " WHERE [Codigo do Usuario] = " & pCodigoUsuario
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Hora = " & PreparaHora(pHora)
            gSQL = gSQL & " AND [Nome Interno do Programa] = " & PreparaTexto(pNomeInternoPrograma)
            gSQL = gSQL & " AND Operacao = " & pOperacao
            gSQL = gSQL & " ORDER BY Sequencia DESC"

            ' pFecha is False here so that drTabela still holds the row when it is read on the
            ' next line. The reader and the command are closed just below.
            If Localizar(1, True, False, False) = True Then
                ProximaSequencia = drTabela("Sequencia") + 1
            End If

            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
        Catch
            MessageBox.Show(ErrorToString(), "Erro: ProximaSequencia.", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
        End Try
    End Function

#End Region

End Class
