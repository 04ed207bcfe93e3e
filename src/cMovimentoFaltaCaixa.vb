''' <summary>
''' Maps one row of the Movimento_Falta_Caixa table onto private fields exposed as properties, and
''' reads and writes that row through SQL text built in the shared gSQL string and run on the shared
''' gConn connection. Rows are identified by the composite key Empresa, Codigo do Funcionario, Data,
''' Periodo, Tipo de Movimento and Ordem, which the update, delete and exact lookup put in their
''' WHERE clauses. Lookups build their SELECT with PreparaSQL and run it through Localizar, which
''' can add Top n, read the first row and copy it into the fields through AtribuiValor. The next and
''' previous moves scan an ordered reader for the row matching the current fields, so a record must
''' already be loaded before they are called. Errors caught by the Try blocks are logged through
''' CriaLogRN and turned into a False or Nothing result.
''' </summary>
Public Class cMovimentoFaltaCaixa
    'local variable(s) to hold property value(s)
    Private mEmpresa As Short 'local copy
    Private mData As Date 'local copy
    Private mPeriodo As String 'local copy
    Private mCodigoFuncionario As Short 'local copy
    Private mValor As Decimal 'local copy
    Private mObservacao As String 'local copy
    Private mNumeroMovimentoCaixa As Integer 'local copy
    Private mTipoMovimento As String 'local copy
    Private mValePista As Boolean 'local copy
    Private mNumeroRegistroBaixa As Integer 'local copy
    Private mNumeroIlha As Short 'local copy
    Private mOrdem As Short 'local copy

    ''' <summary>
    ''' Adapter kept as a field only so MontaDS can fill a DataSet; it is replaced on every MontaDS
    ''' call.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Reader shared between Localizar and its callers: when Localizar is called with pFecha False
    ''' it stays open, and the caller must read from it and close it.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    ''' <summary>
    ''' Command shared by all methods; each method creates a new one and disposes it, either itself
    ''' or through Localizar when pFecha is True.
    ''' </summary>
    Private cmd As OleDb.OleDbCommand

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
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

    Public Property Periodo() As String
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As String)
            mPeriodo = Value
        End Set
    End Property
    Public Property CodigoFuncionario() As Short
        Get
            CodigoFuncionario = mCodigoFuncionario
        End Get
        Set(ByVal Value As Short)
            mCodigoFuncionario = Value
        End Set
    End Property
    Public Property Valor() As Decimal
        Get
            Valor = mValor
        End Get
        Set(ByVal Value As Decimal)
            mValor = Value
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
    Public Property NumeroMovimentoCaixa() As Integer
        Get
            NumeroMovimentoCaixa = mNumeroMovimentoCaixa
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoCaixa = Value
        End Set
    End Property

    Public Property TipoMovimento() As String
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As String)
            mTipoMovimento = Value
        End Set
    End Property

    Public Property ValePista() As Boolean
        Get
            ValePista = mValePista
        End Get
        Set(ByVal Value As Boolean)
            mValePista = Value
        End Set
    End Property

    Public Property NumeroRegistroBaixa() As Integer
        Get
            NumeroRegistroBaixa = mNumeroRegistroBaixa
        End Get
        Set(ByVal Value As Integer)
            mNumeroRegistroBaixa = Value
        End Set
    End Property

    Public Property NumeroIlha() As Short
        Get
            NumeroIlha = mNumeroIlha
        End Get
        Set(ByVal Value As Short)
            mNumeroIlha = Value
        End Set
    End Property

    Public Property Ordem() As Short
        Get
            Ordem = mOrdem
        End Get
        Set(ByVal Value As Short)
            mOrdem = Value
        End Set
    End Property

    ''' <summary>
    ''' The parameters hold the key the row has in the table now, and the SET list writes every
    ''' field, key columns included, so a record can be re-keyed by changing its fields and passing
    ''' its old key here.
    ''' </summary>
    Public Function Alterar(pEmpresa As Short, pCodigoFuncionario As Short, pData As Date, pPeriodo As String, pTipoMovimento As String, pOrdem As Short) As Boolean
        Dim Resultado As Boolean = False
        ' ---------------------------------------------------------------------
        ' Atualiza as alterações realizadas no objeto na tabela do banco de dados
        ' ---------------------------------------------------------------------
        Try
            ' The calls below receive the column text and the field in order; each prefix after
            ' the first starts with a comma so the SET list stays a comma-separated series of
            ' assignments.
            gSQL = "UPDATE Movimento_Falta_Caixa SET "
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlTexto(2, ", Periodo = ", mPeriodo)
            sqlNumero(2, ", [Codigo do Funcionario] = ", mCodigoFuncionario)
            sqlValor(2, ", Valor = ", mValor)
            sqlTexto(2, ", Observacao = ", mObservacao)
            sqlNumero(2, ", [Numero do Movimento do Caixa] = ", mNumeroMovimentoCaixa)
            sqlTexto(2, ", [Tipo de Movimento] = ", mTipoMovimento)
            sqlBoolean(2, ", [Vale da Pista] = ", mValePista)
            sqlNumero(2, ", [Numero do Registro da Baixa] = ", mNumeroRegistroBaixa)
            sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha)
            sqlNumero(2, ", Ordem = ", mOrdem)
            ' The WHERE uses the parameters, not the fields, so it still finds the row when the
            ' fields already carry new key values.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND [Codigo do Funcionario] = " & pCodigoFuncionario
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND Periodo = " & PreparaTexto(pPeriodo)
            gSQL = gSQL & "   AND [Tipo de Movimento] = " & PreparaTexto(pTipoMovimento)
            gSQL = gSQL & "   AND Ordem = " & pOrdem

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            ' ExecuteNonQuery returns the number of affected rows; zero means no row matched the
            ' old key, which is logged and reported as False.
            If cmd.ExecuteNonQuery > 0 Then
                Resultado = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", "", gSQL)
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

        Return Resultado
        ' ----------------------------------------------------------------------
    End Function

    ''' <summary>
    ''' Deletes by the full composite key passed in; the object's fields are not read or changed.
    ''' </summary>
    Public Function Excluir(pEmpresa As Short, pCodigoFuncionario As Short, pData As Date, pPeriodo As String, pTipoMovimento As String, pOrdem As Short) As Boolean
        Dim Resultado As Boolean = False
        ' -------------------------------
        ' Exclui registros na tabela do banco de dados pela chave primária
        ' -------------------------------
        Try
            gSQL = "DELETE FROM Movimento_Falta_Caixa"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND [Codigo do Funcionario] = " & pCodigoFuncionario
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND Periodo = " & PreparaTexto(pPeriodo)
            gSQL = gSQL & "   AND [Tipo de Movimento] = " & PreparaTexto(pTipoMovimento)
            gSQL = gSQL & "   AND Ordem = " & pOrdem

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            ' A delete that matches no row returns 0 and is logged as a failure rather than
            ' ignored.
            If cmd.ExecuteNonQuery > 0 Then
                Resultado = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", "", gSQL)
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

        Return Resultado
        ' -------------------------------
    End Function

    ''' <summary>
    ''' Inserts the current field values; a duplicate composite key would make the database reject
    ''' the row, which the Catch logs and reports as False.
    ''' </summary>
    Public Function Incluir() As Boolean
        Dim Resultado As Boolean = False
        ' -------------------------------
        ' Insere um novo registro na tabela do banco de dados
        ' -------------------------------
        Try
            ' The column list order must match the order of the value calls below, or values land
            ' in the wrong columns.
            gSQL = "INSERT INTO Movimento_Falta_Caixa ( Empresa, Data, Periodo, [Codigo do Funcionario], Valor, "
            gSQL &= "Observacao, [Numero do Movimento do Caixa], [Tipo de Movimento], [Vale da Pista], [Numero do Registro da Baixa], "
            gSQL &= "[Numero da Ilha], Ordem ) VALUES ( "
            ' Mode 1 passes the value first and the trailing separator second; every value but the
            ' last is followed by a comma.
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlTexto(1, mPeriodo, ", ")
            sqlNumero(1, mCodigoFuncionario, ", ")
            sqlValor(1, mValor, ", ")
            sqlTexto(1, mObservacao, ", ")
            sqlNumero(1, mNumeroMovimentoCaixa, ", ")
            sqlTexto(1, mTipoMovimento, ", ")
            sqlBoolean(1, mValePista, ", ")
            sqlNumero(1, mNumeroRegistroBaixa, ", ")
            sqlNumero(1, mNumeroIlha, ", ")
            ' The last value closes the VALUES list with " )" instead of a comma.
            sqlNumero(1, mOrdem, " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Resultado = True 'Certifica que pelo menos 1 registro foi incluido
            Else
                Call CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "", gSQL)
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

        Return Resultado
        ' -------------------------------
    End Function

    ''' <summary>
    ''' Needs the current record's key already in the fields; returns False and leaves the fields
    ''' unchanged when that record is the first one or cannot be found in the result.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim Resultado As Boolean = False
        Dim Sair As Boolean = False
        Dim Condicao As String
        ' -------------------------------------------------------
        ' Localiza o registro anterior ao atual.
        ' -------------------------------------------------------
        Condicao = " WHERE Empresa = " & mEmpresa
        ' Keeps only employees with a code up to the current one; with the descending order the
        ' current row is reached first and the row after it in the reader is the previous record.
        Condicao = Condicao & "  AND [Codigo do Funcionario] <= " & mCodigoFuncionario
        gSQL = PreparaSQL(Condicao, "ORDER BY [Codigo do Funcionario] DESC, Data DESC, Periodo DESC, [Tipo de Movimento] DESC, Ordem DESC")

        '-- Localiza pelo indice atual, do mais alto para o mais baixo, para achar o anterior
        If Localizar(0, False, False, False) Then
            ' Localizar was called with pLeRegistro False, so it has not consumed a row and this
            ' loop reads from the first one.
            Do While drTabela.Read
                ' Two phases: rows are skipped until the current key is found, then the very next
                ' row is the answer.
                If Not Sair Then
                    '-- Procura o registro atual.
                    If (drTabela.Item("Codigo do Funcionario") = mCodigoFuncionario) And
                       (drTabela.Item("Data") = mData) And
                       (drTabela.Item("Periodo") = mPeriodo) And
                       (drTabela.Item("Tipo de Movimento") = mTipoMovimento) And
                       (drTabela.Item("Ordem") = mOrdem) Then
                        ' Empresa is not compared because the WHERE already restricts the rows to
                        ' mEmpresa.
                        Sair = True 'Muda a executa para, da proxima vez, atribuir o valor
                    End If
                Else
                    '-- Assim que pegar o valor da próxima linha, atribui e Sai do Loop
                    Resultado = True
                    ' Overwrites every field with the neighbouring row, making it the new current
                    ' record for the next call.
                    Call AtribuiValor()
                    Exit Do
                End If
            Loop
        End If

        ' Localizar left the reader and command open (pFecha False), so they are closed here; this
        ' also runs when the loop ended with no match.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return Resultado
    End Function

    ''' <summary>
    ''' Exact lookup by full key; on success the fields hold the found row, on failure they keep
    ''' their previous values.
    ''' </summary>
    Public Function LocalizarCodigo(pEmpresa As Short, pCodigoFuncionario As Short, pData As Date, pPeriodo As String, pTipoMovimento As String, pOrdem As Short) As Boolean
        Dim Resultado As Boolean = False
        ' ------------------------------
        ' Localiza um registro na tabela do banco de dados pela chave primária
        ' ------------------------------
        Dim Condicao As String = " WHERE Empresa = " & pEmpresa
        Condicao = Condicao & "  AND [Codigo do Funcionario] = " & pCodigoFuncionario
        Condicao = Condicao & "  AND Data = " & PreparaData(pData)
        Condicao = Condicao & "  AND Periodo = " & PreparaTexto(pPeriodo)
        Condicao = Condicao & "  AND [Tipo de Movimento] = " & PreparaTexto(pTipoMovimento)
        Condicao = Condicao & "  AND Ordem = " & pOrdem
        gSQL = PreparaSQL(Condicao, "")

        ' Top 1, read one row, copy it into the fields and close the reader.
        Resultado = Localizar(1, True, True, True)

        Return Resultado
        ' ------------------------------

    End Function

    ''' <summary>
    ''' Filters on the mEmpresa field, not a parameter, so Empresa must be set before calling.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim Resultado As Boolean = False
        ' -------------------------------
        ' Localiza o primeiro registro da tabela
        ' -------------------------------
        Dim Condicao As String = " WHERE Empresa = " & mEmpresa
        ' The ascending order over all key columns after Empresa gives the same sequence
        ' LocalizarProximo walks, so this row is where forward navigation starts.
        gSQL = PreparaSQL(Condicao, "ORDER BY [Codigo do Funcionario] ASC, Data ASC, Periodo ASC, [Tipo de Movimento] ASC, Ordem ASC")

        Resultado = Localizar(1, True, True, True)

        Return Resultado
        ' -------------------------------
    End Function

    ''' <summary>
    ''' Loads the employee's earliest row by Data then Periodo; rows sharing both values come in no
    ''' guaranteed order, so which of them is loaded is not fixed.
    ''' </summary>
    Public Function LocalizarPrimeiroFuncionario(pEmpresa As Short, pCodigoFuncionario As Short) As Boolean
        Dim Resultado As Boolean = False
        ' -------------------------------
        ' Localiza o primeiro registro do funcionário
        ' -------------------------------
        Dim Condicao As String = " WHERE Empresa = " & pEmpresa
        Condicao = Condicao & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
        gSQL = PreparaSQL(Condicao, "ORDER BY Data ASC, Periodo ASC")

        ' Returns False and leaves the fields unchanged when the employee has no rows.
        Resultado = Localizar(1, True, True, True)

        Return Resultado
        ' -------------------------------
    End Function

    ''' <summary>
    ''' Example: employee 7 has rows A, B and C in key order and B is loaded; the scan reads A (no
    ''' match), B (match, Sair becomes True), then C, which is loaded and returns True. If C was
    ''' loaded and no higher employee exists, the loop ends and False is returned.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim Resultado As Boolean = False
        Dim Sair As Boolean = False
        Dim Condicao As String
        ' -------------------------------------------------------
        ' Localiza o próximo registro da tabela
        ' -------------------------------------------------------
        Condicao = " WHERE Empresa = " & mEmpresa
        ' Starting at the current employee code skips earlier employees while still including that
        ' employee's rows before the current one, which the scan then passes over.
        Condicao = Condicao & "  AND [Codigo do Funcionario] >= " & mCodigoFuncionario
        gSQL = PreparaSQL(Condicao, "ORDER BY [Codigo do Funcionario] ASC, Data ASC, Periodo ASC, [Tipo de Movimento] ASC, Ordem ASC")

        '-- Localiza pelo indice atual, do mais baixo para o mais alto, para achar o próximo
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If Not Sair Then
                    '-- Procura o registro atual.
                    If (drTabela.Item("Codigo do Funcionario") = mCodigoFuncionario) And
                       (drTabela.Item("Data") = mData) And
                       (drTabela.Item("Periodo") = mPeriodo) And
                       (drTabela.Item("Tipo de Movimento") = mTipoMovimento) And
                       (drTabela.Item("Ordem") = mOrdem) Then
                        ' Only a match on all five compared columns switches the loop to the
                        ' loading phase.
                        Sair = True 'Muda a executa para, da proxima vez, atribuir o valor
                    End If
                Else
                    '-- Assim que pegar o valor da próxima linha, atribui e Sai do Loop
                    Resultado = True
                    Call AtribuiValor()
                    Exit Do
                End If
            Loop
        End If

        '-- fecha conexações abertas
        If drTabela IsNot Nothing Then drTabela.Close()
        ' Closing here is required because Localizar was told not to close; a later Localizar call
        ' replaces drTabela and cmd.
        cmd.Dispose()

        Return Resultado
    End Function

    ''' <summary>
    ''' Unlike LocalizarPrimeiro, the company comes in as a parameter, so the fields need not be
    ''' loaded first.
    ''' </summary>
    Public Function LocalizarUltimo(pEmpresa As Short) As Boolean
        Dim Resultado As Boolean = False
        ' -------------------------------
        ' Localiza o último registro da tabela
        ' -------------------------------
        Dim Condicao As String = " WHERE Empresa = " & pEmpresa
        ' The fully descending order makes the Top 1 row the last record that LocalizarProximo
        ' would reach.
        gSQL = PreparaSQL(Condicao, "ORDER BY [Codigo do Funcionario] DESC, Data DESC, Periodo DESC, [Tipo de Movimento] DESC, Ordem DESC")

        Resultado = Localizar(1, True, True, True)

        Return Resultado
        ' -------------------------------
    End Function

    ''' <summary>
    ''' Mirror of LocalizarPrimeiroFuncionario with descending Data and Periodo, loading the
    ''' employee's latest row.
    ''' </summary>
    Public Function LocalizarUltimoFuncionario(pEmpresa As Short, pCodigoFuncionario As Short) As Boolean
        Dim Resultado As Boolean = False
        ' -------------------------------
        ' Localiza o último registro do funcionário
        ' -------------------------------
        Dim Condicao As String = " WHERE Empresa = " & pEmpresa
        Condicao = Condicao & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
        gSQL = PreparaSQL(Condicao, "ORDER BY Data DESC, Periodo DESC")

        Resultado = Localizar(1, True, True, True)

        Return Resultado
        ' -------------------------------
    End Function

    ''' <summary>
    ''' Runs any SQL text on gConn and returns it as a DataSet; callers must check for Nothing,
    ''' which is returned when the query fails.
    ''' </summary>
    Public Function MontaDS(pSQL As String) As DataSet
        Dim ds As New DataSet
        ' -------------------------------
        ' Retorna o resultado de uma instrução SQL através de um DataSet
        ' -------------------------------
        Try
            'parâmetros:= SQL, conexão
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)

            ' The result is stored in a DataTable named Movimento_Falta_Caixa regardless of what
            ' pSQL selects.
            daTabela.Fill(ds, "Movimento_Falta_Caixa")

            Return ds

        Catch
            Call CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
        Finally
        End Try

        ' Reached only after the Catch, since a successful fill returns from inside the Try.
        Return Nothing
        ' -------------------------------
    End Function

    ''' <summary>
    ''' Sums Valor for one employee over the calendar month of pData; the day part of pData is
    ''' ignored.
    ''' </summary>
    Public Function TotalFuncionario(pEmpresa As Short, pCodigoFuncionario As Short, pData As Date) As Decimal
        Dim Resultado As Decimal = 0
        ' -------------------------------
        ' Retorna a soma dos valores de faltas ou avarias de um funcionário no mês indicado
        ' -------------------------------
        gSQL = "SELECT SUM(Valor) as Total FROM Movimento_Falta_Caixa"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
        ' Example: any date in March of a year gives YEAR(Data) equal to that year and MONTH(Data)
        ' = 3, so every row in that month is counted.
        gSQL = gSQL & " AND YEAR(Data) = " & Year(pData)
        gSQL = gSQL & " AND MONTH(Data) = " & Month(pData)

        ' No Top prefix is used because the aggregate returns one row; the row is read but not
        ' copied into the fields, and the reader is left open so Total can be read below.
        If Localizar(0, True, False, False) Then
            ' SUM returns NULL when no row matches, so an employee with no entries in the month
            ' totals 0.
            If Not IsDBNull(drTabela.Item("Total")) Then
                Resultado = drTabela.Item("Total")
            End If
        End If

        ' Closes what Localizar left open; with pFecha False this is the only place it is
        ' released.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return Resultado
        ' -------------------------------
    End Function

    ''' <summary>
    ''' Copies the current row of drTabela into the properties; the caller must have a reader
    ''' positioned on a row.
    ''' </summary>
    Private Sub AtribuiValor()
        ' -------------------------------
        ' Atribui o valor encontrado em um SQLDataReader ao objeto
        ' -------------------------------
        Dim pLocal As Short '-- Serve para indicar onde parou caso o programa gere erro.

        Try
            ' pLocal records the last step reached, so the log shows which column failed; fields
            ' before that step are already updated and the rest keep their old values.
            pLocal = 1
            ' Key columns are assigned without a null check and are expected to always hold
            ' values.
            Empresa = drTabela.Item("Empresa")

            pLocal = 2
            Data = drTabela.Item("Data")

            pLocal = 3
            Periodo = drTabela.Item("Periodo")

            pLocal = 4
            CodigoFuncionario = drTabela.Item("Codigo do Funcionario")

            pLocal = 5
            ' Nullable non-key columns fall back to 0, an empty string or False so the typed
            ' properties never receive DBNull.
            Valor = If(IsDBNull(drTabela.Item("Valor")), 0D, drTabela.Item("Valor"))

            pLocal = 6
            Observacao = If(IsDBNull(drTabela.Item("Observacao")), "", drTabela.Item("Observacao"))

            pLocal = 7
            NumeroMovimentoCaixa = If(IsDBNull(drTabela.Item("Numero do Movimento do Caixa")), 0, drTabela.Item("Numero do Movimento do Caixa"))

            pLocal = 8
            ' Tipo de Movimento has no null check even though its neighbours do; a null here
            ' raises an error at step 8.
            TipoMovimento = drTabela.Item("Tipo de Movimento")

            pLocal = 9
            ValePista = If(IsDBNull(drTabela.Item("Vale da Pista")), False, drTabela.Item("Vale da Pista"))

            pLocal = 10
            NumeroRegistroBaixa = If(IsDBNull(drTabela.Item("Numero do Registro da Baixa")), 0, drTabela.Item("Numero do Registro da Baixa"))

            pLocal = 11
            NumeroIlha = If(IsDBNull(drTabela.Item("Numero da Ilha")), 0, drTabela.Item("Numero da Ilha"))

            pLocal = 12
            Ordem = drTabela.Item("Ordem")

        Catch ex As Exception
            ' The logged text carries the step number instead of SQL, since no SQL is built here.
            Call CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & pLocal)
        End Try
        ' -------------------------------
    End Sub

    ''' <summary>
    ''' Runs the SELECT in gSQL. pQtdRegistro above 0 adds Top n; pLeRegistro reads the first row;
    ''' pAtribuiValor copies it into the fields; pFecha closes the reader and command at the end,
    ''' otherwise the caller must do it.
    ''' </summary>
    Private Function Localizar(pQtdRegistro As Short, pLeRegistro As Boolean, pAtribuiValor As Boolean, pFecha As Boolean) As Boolean
        Dim Resultado As Boolean = False
        Dim xTamCampo As Short
        ' -------------------------------
        ' Efetua a consulta na tabela do banco de dados de acordo com o gSQL formado
        ' Parâmetros:
        '   - Top n Registro, antes do primeiro campo
        '   - Se deve apenas abrir a conexão ou também ler o registro
        '   - Se, ao localizar o registro, também atribui os valores ao objeto
        '   - Se fecha a consulta ao terminar
        ' -------------------------------
        xTamCampo = Len(gSQL)

        ' Zero leaves the SQL as given, used when every row must be scanned or the query already
        ' returns a single row.
        If pQtdRegistro > 0 Then
            ' Assumes gSQL starts with the six letters of SELECT: for "SELECT Empresa, ..." and n
            ' = 1, the first six characters plus " Top 1" plus the text from character 7 give
            ' "SELECT Top 1 Empresa, ...". gSQL is changed in place, so it holds the final text
            ' when logged.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, xTamCampo - 6)
        End If

        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            ' When reading, True means at least one row came back; an empty result returns False
            ' without touching the fields.
            If pLeRegistro Then
                '-- Se leu registro, certifica se pelo menos um registro foi lido
                If drTabela.Read Then
                    Resultado = True
                    If pAtribuiValor Then '-- Se deve mover os valores para o objeto
                        Call AtribuiValor()
                    End If
                End If
            Else
                ' Without reading, True only means the query ran, and the caller reads the rows
                ' itself.
                Resultado = True
            End If

        Catch
            Call CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' With pFecha True the reader is closed before returning, so callers that need to read
            ' rows must pass False.
            If pFecha Then
                '-- Fecha conexões abertas
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

        Return Resultado
        ' -------------------------------
    End Function

    ''' <summary>
    ''' Builds the shared SELECT used by the lookups, listing every column AtribuiValor reads so the
    ''' reader always has them.
    ''' </summary>
    Private Function PreparaSQL(pCondicao As String, pTipoOrdem As String) As String
        Dim Resultado As String
        ' -------------------------------
        ' Monta o comando SQL para a busca de registros no banco de dados
        ' Parâmetros: primeira condição( WHERE..), segunda condição (ORDER BY...)
        ' -------------------------------
        Resultado = Trim("SELECT Empresa, Data, Periodo, [Codigo do Funcionario], Valor, Observacao, [Numero do Movimento do Caixa], [Tipo de Movimento], [Vale da Pista], [Numero do Registro da Baixa], [Numero da Ilha], Ordem FROM Movimento_Falta_Caixa " & pCondicao & " " & pTipoOrdem)

        ' Trim drops the trailing space left when pTipoOrdem is empty, as in LocalizarCodigo, so
        ' the text ends at the WHERE condition.
        Return Resultado
        ' -------------------------------
    End Function
End Class
