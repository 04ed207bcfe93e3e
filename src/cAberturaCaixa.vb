Imports System.Data
Imports System.Data.OleDb

Public Class cAberturaCaixa
    ''' <summary>
    ''' mEmpresa, mDataAbertura, mTipoCaixa, mPeriodo, mNumeroIlha, mCodigoFuncionario and
    ''' mTipoMovimento together locate one row: Alterar's SET list and Incluir write all seven, and
    ''' LocalizarAnterior and LocalizarProximo compare all seven to find the current record. The
    ''' other fields are per-row data.
    ''' </summary>
    Private mEmpresa As Short
    Private mDataAbertura As Date
    Private mTipoCaixa As String
    Private mPeriodo As Short
    Private mNumeroIlha As Short
    Private mCodigoFuncionario As Short
    Private mHoraAbertura As Date
    Private mDataFechamento As Date
    Private mHoraFechamento As Date
    Private mTipoMovimento As Short
    Private mFechadoPeloNivel As Short
    Private mRecebidoPeloFinanceiro As Boolean
    Private mDataConferencia As Date
    Private mConferidoPeloNivel As Short

    ''' <summary>
    ''' drTabela and cmd are shared by every query method. An instance can therefore run only one
    ''' query at a time, and each call overwrites the previous reader and command.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDbCommand

    ''' <summary>
    ''' Writes every field of the instance back to the table. The SET values come from the fields,
    ''' while the row is found by the parameters. Setting the properties to new key values and
    ''' passing the old key as parameters therefore changes a row's key. Returns True only when at
    ''' least one row was updated.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pDataAbertura As Date, ByVal pTipoCaixa As String, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoFuncionario As Short, ByVal pTipoMovimento As Short) As Boolean

        Alterar = False
        Try
            gSQL = "UPDATE AberturaCaixa SET "
            ' Every SET item uses mode 2 with a fragment that carries its own column name. All
            ' fragments except the first start with a comma, so the order of these calls matches
            ' the comma placement.
            sqlNumero(2, "Empresa = ", mEmpresa.ToString)
            sqlData(2, ", [Data da Abertura] = ", mDataAbertura.ToString)
            sqlTexto(2, ", [Tipo de Caixa] = ", mTipoCaixa)
            sqlNumero(2, ", Periodo = ", mPeriodo.ToString)
            sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha.ToString)
            sqlNumero(2, ", [Codigo do Funcionario] = ", mCodigoFuncionario.ToString)
            sqlHora(2, ", [Hora da Abertura] = ", mHoraAbertura.ToString)
            sqlData(2, ", [Data do Fechamento] = ", mDataFechamento.ToString)
            sqlHora(2, ", [Hora do Fechamento] = ", mHoraFechamento.ToString)
            sqlNumero(2, ", [Tipo do Movimento] = ", mTipoMovimento.ToString)
            sqlNumero(2, ", [Fechado pelo Nivel] = ", mFechadoPeloNivel.ToString)
            sqlBoolean(2, ", [Recebido Pelo Financeiro] = ", mRecebidoPeloFinanceiro.ToString)
            sqlData(2, ", [Data da Conferencia] = ", mDataConferencia.ToString)
            sqlNumero(2, ", [Conferido pelo Nivel] = ", mConferidoPeloNivel.ToString)
            ' The WHERE clause repeats the seven key columns. ConfereCaixa, Excluir, FechaCaixa,
            ' ReabreCaixa and RecebeCaixaFinanceiro use the same clause, so a change to the key
            ' must be made in all of them.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data da Abertura] = " & PreparaData(pDataAbertura)
            gSQL = gSQL & " AND [Tipo de Caixa] = " & PreparaTexto(pTipoCaixa)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
            gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the number of affected rows. Zero means no row matched the
            ' key, and that case is logged rather than thrown.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar.", Err.Description, gSQL)
            End If
        Catch ex As Exception
            ' Any exception, such as a bad date literal or a lost connection, is logged with the
            ' SQL text and the method returns False instead of raising.
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
        Finally
            ' The command is disposed on every path, success, zero rows or exception.
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Updates only the two conference columns of the row identified by the key parameters. The
    ''' fields of the instance are neither read nor changed, so an instance loaded earlier keeps its
    ''' old DataConferencia and ConferidoPeloNivel until it is searched again.
    ''' </summary>
    Public Function ConfereCaixa(ByVal pEmpresa As Short, ByVal pDataAbertura As Date, ByVal pTipoCaixa As String, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoFuncionario As Short, ByVal pTipoMovimento As Short, ByVal pDataConferencia As Date, ByVal pConferidoPeloNivel As Short) As Boolean

        ConfereCaixa = False
        Try
            gSQL = "UPDATE AberturaCaixa SET "
            ' This is the first item of the SET list, so the fragment starts with a space and no
            ' comma.
            sqlData(2, " [Data da Conferencia] = ", pDataConferencia.ToString)
            sqlNumero(2, ", [Conferido pelo Nivel] = ", pConferidoPeloNivel.ToString)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data da Abertura] = " & PreparaData(pDataAbertura)
            gSQL = gSQL & " AND [Tipo de Caixa] = " & PreparaTexto(pTipoCaixa)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
            gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ConfereCaixa = True
            Else
                CriaLogRN(Me.GetType.Name & ":ConfereCaixa - Não foi possível alterar.", Err.Description, gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":ConfereCaixa - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the rows matching the full seven-column key. Returns False and writes a log entry
    ''' when nothing was deleted.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pDataAbertura As Date, ByVal pTipoCaixa As String, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoFuncionario As Short, ByVal pTipoMovimento As Short) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM AberturaCaixa"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data da Abertura] = " & PreparaData(pDataAbertura)
            gSQL = gSQL & " AND [Tipo de Caixa] = " & PreparaTexto(pTipoCaixa)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
            gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Não foi possível excluir.", Err.Description, gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Records the closing date, time and level for the row identified by the parameters. Like
    ''' ConfereCaixa, it leaves the fields of the instance untouched.
    ''' </summary>
    Public Function FechaCaixa(ByVal pEmpresa As Short, ByVal pDataAbertura As Date, ByVal pTipoCaixa As String, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoFuncionario As Short, ByVal pTipoMovimento As Short, ByVal pDataFechamento As Date, ByVal pHoraFechamento As Date, ByVal pFechadoPeloNivel As Short) As Boolean

        FechaCaixa = False
        Try
            gSQL = "UPDATE AberturaCaixa SET "
            sqlData(2, " [Data do Fechamento] = ", pDataFechamento.ToString)
            sqlHora(2, ", [Hora do Fechamento] = ", pHoraFechamento.ToString)
            sqlNumero(2, ", [Fechado pelo Nivel] = ", pFechadoPeloNivel.ToString)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data da Abertura] = " & PreparaData(pDataAbertura)
            gSQL = gSQL & " AND [Tipo de Caixa] = " & PreparaTexto(pTipoCaixa)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
            gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                FechaCaixa = True
            Else
                CriaLogRN(Me.GetType.Name & ":FechaCaixa - Não foi possível alterar.", Err.Description, gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":FechaCaixa - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row built entirely from the current field values. The caller sets the properties
    ''' first, then calls this method; a key that already exists ends in the exception branch or the
    ''' zero-row branch, depending on the database.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO AberturaCaixa ( Empresa, [Data da Abertura], [Tipo de Caixa], Periodo, [Numero da Ilha], "
            gsql = gsql & "[Codigo do Funcionario], [Hora da Abertura], [Data do Fechamento], [Hora do Fechamento], [Tipo do Movimento], "
            gsql = gsql & "[Fechado pelo Nivel], [Recebido Pelo Financeiro], [Data da Conferencia], [Conferido pelo Nivel] ) VALUES ( "
            ' In mode 1 the value comes second and the separator third. Each value is followed by
            ' ", " except the last, whose " )" closes the VALUES list opened above.
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mDataAbertura, ", ")
            sqlTexto(1, mTipoCaixa, ", ")
            sqlNumero(1, mPeriodo, ", ")
            sqlNumero(1, mNumeroIlha, ", ")
            sqlNumero(1, mCodigoFuncionario, ", ")
            sqlHora(1, mHoraAbertura, ", ")
            sqlData(1, mDataFechamento, ", ")
            sqlHora(1, mHoraFechamento, ", ")
            sqlNumero(1, mTipoMovimento, ", ")
            sqlNumero(1, mFechadoPeloNivel, ", ")
            sqlBoolean(1, mRecebidoPeloFinanceiro, ", ")
            ' These two values are read through their properties as strings. The properties return
            ' the same fields used by the other calls.
            sqlData(1, DataConferencia.ToString, ", ")
            sqlNumero(1, ConferidoPeloNivel.ToString, " )")
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir.", Err.Description, gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Moves the instance to the record just before the current one in descending key order. It
    ''' reads rows from the current date backwards, skips rows until it meets the current record,
    ''' then loads the next row read. Example: rows opened on days 10, 11 and 12 with the current
    ''' record on day 11 are read as 11, 10 (day 12 is excluded), so day 10 is loaded.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim lAchou As Boolean = False
        Dim sSql As String

        LocalizarAnterior = False
        'Prepara SQL
        sSql = " WHERE Empresa = " & mEmpresa
        ' Using <= on the opening date keeps the current record in the result, so the loop can
        ' find it before taking the row that follows.
        sSql = sSql & " AND [Data da Abertura] <= " & PreparaData(mDataAbertura)
        gSQL = PreparaSQL(sSql, "ORDER BY Empresa DESC, [Data da Abertura] DESC, [Tipo de Caixa] DESC, Periodo DESC, [Numero da Ilha] DESC, [Codigo do Funcionario] DESC, [Tipo do Movimento] DESC")
        ' Zero means no TOP clause is added. With False for reading, assigning and closing, the
        ' reader stays open before the first row so the loop below can walk it.
        If Localizar(0, False, False, False) Then
            'Passa por todos os Registros
            Do While drTabela.Read
                If Not lAchou Then
                    ' The company is already fixed by the WHERE clause, so only the other six key
                    ' columns are compared. The comparison uses late binding on the reader's
                    ' Object values.
                    If drTabela("Data da Abertura") = mDataAbertura And _
                       drTabela("Tipo de Caixa") = mTipoCaixa And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("Numero da Ilha") = mNumeroIlha And _
                       drTabela("Codigo do Funcionario") = mCodigoFuncionario And _
                       drTabela("Tipo do Movimento") = mTipoMovimento Then

                        lAchou = True
                    End If
                Else
                    ' Once the current record has been passed, the first row read afterwards is
                    ' the previous record. It is copied into the fields and the loop stops. If the
                    ' current record is not found, or is the last row, the method returns False
                    ' and the fields are unchanged.
                    LocalizarAnterior = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        ' The reader was left open by Localizar, so it is closed here together with the command.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Loads the single row with the exact seven-column key into the fields and returns True, or
    ''' returns False and leaves the fields as they were.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pDataAbertura As Date, ByVal pTipoCaixa As String, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoFuncionario As Short, ByVal pTipoMovimento As Short) As Boolean
        Dim sSql As String

        LocalizarCodigo = False
        'Prepara SQL
        sSql = " WHERE Empresa = " & pEmpresa
        sSql = sSql & " AND [Data da Abertura] = " & PreparaData(pDataAbertura)
        sSql = sSql & " AND [Tipo de Caixa] = " & PreparaTexto(pTipoCaixa)
        sSql = sSql & " AND Periodo = " & pPeriodo
        sSql = sSql & " AND [Numero da Ilha] = " & pNumeroIlha
        sSql = sSql & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
        sSql = sSql & " AND [Tipo do Movimento] = " & pTipoMovimento
        gSQL = PreparaSQL(sSql, "")
        ' With the default arguments, Localizar reads the first row, assigns it to the fields and
        ' closes the reader.
        If Localizar(1) Then
            LocalizarCodigo = True
        End If
    End Function

    ''' <summary>
    ''' Same search as LocalizarCodigo but without the employee code. When several employees match,
    ''' no ORDER BY is given, so which row is loaded depends on the database.
    ''' </summary>
    Public Function LocalizarDataTipoPer(ByVal pEmpresa As Short, ByVal pDataAbertura As Date, ByVal pTipoCaixa As String, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pTipoMovimento As Short) As Boolean
        Dim sSql As String

        LocalizarDataTipoPer = False
        'Prepara SQL
        sSql = " WHERE Empresa = " & pEmpresa
        sSql = sSql & " AND [Data da Abertura] = " & PreparaData(pDataAbertura)
        sSql = sSql & " AND [Tipo de Caixa] = " & PreparaTexto(pTipoCaixa)
        sSql = sSql & " AND Periodo = " & pPeriodo
        sSql = sSql & " AND [Numero da Ilha] = " & pNumeroIlha
        sSql = sSql & " AND [Tipo do Movimento] = " & pTipoMovimento
        gSQL = PreparaSQL(sSql, "")
        LocalizarDataTipoPer = Localizar(1)
    End Function

    ''' <summary>
    ''' Returns a status string for the cash register that matches the key without the employee
    ''' code. It returns "CAIXA ABERTO|@|name|@|" when an open row exists, otherwise "CAIXA
    ''' FECHADO|@|name|@|" for a closed one, and an empty string when neither exists. The name comes
    ''' from the Funcionario table.
    ''' </summary>
    Public Function LocalizarDataPeriodo(ByVal pEmpresa As Short, ByVal pDataAbertura As Date, ByVal pTipoCaixa As String, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pTipoMovimento As Short) As String
        Dim sSql As String

        LocalizarDataPeriodo = ""

        'Com Abertura e Fechamento
        sSql = "SELECT Nome FROM Funcionario, AberturaCaixa"
        ' Funcionario and AberturaCaixa are joined in the WHERE clause, through the same company
        ' and the employee code.
        sSql = sSql & " WHERE AberturaCaixa.Empresa = " & pEmpresa
        sSql = sSql & "   AND AberturaCaixa.[Data da Abertura] = " & PreparaData(pDataAbertura)
        sSql = sSql & "   AND AberturaCaixa.[Tipo de Caixa] = " & PreparaTexto(pTipoCaixa)
        sSql = sSql & "   AND AberturaCaixa.Periodo = " & pPeriodo
        sSql = sSql & "   AND AberturaCaixa.[Numero da Ilha] = " & pNumeroIlha
        sSql = sSql & "   AND AberturaCaixa.[Tipo do Movimento] = " & pTipoMovimento
        sSql = sSql & "   AND Funcionario.Empresa = " & pEmpresa
        sSql = sSql & "   AND Funcionario.Codigo = AberturaCaixa.[Codigo do Funcionario]"

        ' sSql is kept without the closing-date condition so it can be reused for the second
        ' query.
        gSQL = sSql
        ' Access and SQL Server need different syntax for the null test. When neither flag is set,
        ' no closing-date condition is added.
        If bdAccess Then
            gSQL = gSQL & "   AND ISNULL(AberturaCaixa.[Data do Fechamento])"
        ElseIf bdSqlServer Then
            gSQL = gSQL & "   AND AberturaCaixa.[Data do Fechamento] IS NULL"
        End If
        ' Newest opening time first, so TOP 1 returns the most recent shift of that register.
        gSQL = gSQL & " ORDER BY [Hora da Abertura] DESC"
        Try
            ' Localizar reads the first row but neither copies it into the fields nor closes the
            ' reader, which keeps "Nome" readable on the next line.
            If Localizar(1, True, False, False) Then
                LocalizarDataPeriodo = "CAIXA ABERTO|@|" & drTabela("Nome") & "|@|"
            Else
                ' Fecha o Dataset
                If Not drTabela Is Nothing Then drTabela.Close()
                ' The reader left open by the first query must be closed before the second query
                ' reuses drTabela and cmd.
                cmd.Dispose()

                ' The second query takes the closed rows of the same register. It runs only when
                ' no open row was found.
                gSQL = sSql
                If bdAccess Then
                    gSQL = gSQL & "   AND NOT ISNULL(AberturaCaixa.[Data do Fechamento])"
                ElseIf bdSqlServer Then
                    gSQL = gSQL & "   AND NOT AberturaCaixa.[Data do Fechamento] IS NULL"
                End If
                gSQL = gSQL & " ORDER BY [Hora da Abertura] DESC"
                If Localizar(1, True, False, False) Then
                    LocalizarDataPeriodo = "CAIXA FECHADO|@|" & drTabela("Nome") & "|@|"
                End If
            End If
            ' Closes whichever reader is still open from the last query that ran.
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
        Catch ex As Exception
            ' Errors are shown to the user and the function returns the value it held at that
            ' point, usually an empty string.
            MessageBox.Show(Err.Description, "Erro: LocalizarDataPeriodo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Loads the lowest-keyed row of the company held in the Empresa property, so that property
    ''' must be set before the call.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim sSql As String

        LocalizarPrimeiro = False

        'Prepara SQL
        sSql = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(sSql, "ORDER BY [Data da Abertura] ASC, [Tipo de Caixa] ASC, Periodo ASC, [Numero da Ilha] ASC, [Codigo do Funcionario] ASC, [Tipo do Movimento] ASC")
        If Localizar(1) Then
            LocalizarPrimeiro = True
        End If
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior in ascending order. Rows from the current opening date onward
    ''' are walked until the current record is met, and the row after it is loaded. Returns False
    ''' when the current record is the last one or is not found.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim lAchou As Boolean = False
        Dim sSql As String

        LocalizarProximo = False
        'Prepara SQL
        sSql = " WHERE Empresa = " & mEmpresa
        ' Using >= keeps the current record in the result, so the loop can locate it before
        ' advancing.
        sSql = sSql & " AND [Data da Abertura] >= " & PreparaData(mDataAbertura)
        gSQL = PreparaSQL(sSql, "ORDER BY Empresa ASC, [Data da Abertura] ASC, [Tipo de Caixa] ASC, Periodo ASC, [Numero da Ilha] ASC, [Codigo do Funcionario] ASC, [Tipo do Movimento] ASC")
        If Localizar(0, False, False, False) Then
            'Passa por todos os Registros
            Do While drTabela.Read
                If Not lAchou Then
                    If drTabela("Data da Abertura") = mDataAbertura And _
                       drTabela("Tipo de Caixa") = mTipoCaixa And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("Numero da Ilha") = mNumeroIlha And _
                       drTabela("Codigo do Funcionario") = mCodigoFuncionario And _
                       drTabela("Tipo do Movimento") = mTipoMovimento Then

                        lAchou = True
                    End If
                Else
                    LocalizarProximo = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Loads the highest-keyed row of the company passed as a parameter. Unlike LocalizarPrimeiro,
    ''' the Empresa field is not read before the query.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean

        Dim sSql As String

        LocalizarUltimo = False
        'Prepara SQL
        sSql = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(sSql, "ORDER BY [Data da Abertura] DESC, [Tipo de Caixa] DESC, Periodo DESC, [Numero da Ilha] DESC, [Codigo do Funcionario] DESC, [Tipo do Movimento] DESC")
        If Localizar(1) Then
            LocalizarUltimo = True
        End If
    End Function

    ''' <summary>
    ''' Runs any SELECT given by the caller and returns its rows in a DataSet table named
    ''' "AberturaCaixa". On an error it shows a message and returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim dsTabela As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "AberturaCaixa")
            MontaDS = dsTabela
        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Clears the closing data of the row identified by the parameters. The closing date and time
    ''' are set from the string "00:00:00" and the closing level is set to 0. Errors go to a message
    ''' box instead of the log, and a row not found just returns False.
    ''' </summary>
    Public Function ReabreCaixa(ByVal pEmpresa As Short, ByVal pDataAbertura As Date, ByVal pTipoCaixa As String, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoFuncionario As Short, ByVal pTipoMovimento As Short) As Boolean

        ReabreCaixa = False
        Try
            gSQL = "UPDATE AberturaCaixa SET "
            ' The same "00:00:00" value is passed to both the date helper and the time helper.
            sqlData(2, " [Data do Fechamento] = ", "00:00:00")
            sqlHora(2, ", [Hora do Fechamento] = ", "00:00:00")
            sqlNumero(2, ", [Fechado pelo Nivel] = ", "0")
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data da Abertura] = " & PreparaData(pDataAbertura)
            gSQL = gSQL & " AND [Tipo de Caixa] = " & PreparaTexto(pTipoCaixa)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
            gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ReabreCaixa = True
            End If
        Catch ex As Exception
            ' No log entry is written here; the user only sees a fixed message, not the error
            ' text.
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sets the received-by-finance flag of one row identified by the full key. A missing row
    ''' returns False without a message or log entry.
    ''' </summary>
    Public Function RecebeCaixaFinanceiro(ByVal pEmpresa As Short, ByVal pDataAbertura As Date, ByVal pTipoCaixa As String, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoFuncionario As Short, ByVal pTipoMovimento As Short, ByVal pRecebidoPeloFinanceiro As Boolean) As Boolean

        RecebeCaixaFinanceiro = False
        Try
            ' The base text has no trailing space, so the fragment below supplies the space before
            ' the column name.
            gSQL = "UPDATE AberturaCaixa SET"
            sqlBoolean(2, " [Recebido Pelo Financeiro] = ", pRecebidoPeloFinanceiro)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data da Abertura] = " & PreparaData(pDataAbertura)
            gSQL = gSQL & " AND [Tipo de Caixa] = " & PreparaTexto(pTipoCaixa)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
            gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                RecebeCaixaFinanceiro = True
            End If
        Catch ex As Exception
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Copies the current reader row into the fields through the properties. Callers must have a
    ''' row positioned with Read before calling.
    ''' </summary>
    Private Sub AtribuiValor()
        Dim nLocal As Short

        Try
            ' nLocal records which column was being copied, so a failure log can name the step.
            nLocal = 1
            Empresa = drTabela("Empresa")
            nLocal = 2
            DataAbertura = drTabela("Data da Abertura")
            nLocal = 3
            TipoCaixa = drTabela("Tipo de Caixa")
            nLocal = 4
            Periodo = drTabela("Periodo")
            nLocal = 5
            NumeroIlha = drTabela("Numero da Ilha")
            nLocal = 6
            CodigoFuncionario = drTabela("Codigo do Funcionario")
            nLocal = 7
            ' Null date and time columns are stored as the value of CDate("00:00:00"), because
            ' Date fields cannot hold DBNull.
            If IsDBNull(drTabela("Hora da Abertura")) Then
                HoraAbertura = CDate("00:00:00")
            Else
                HoraAbertura = drTabela("Hora da Abertura")
            End If
            nLocal = 8
            If IsDBNull(drTabela("Data do Fechamento")) Then
                DataFechamento = CDate("00:00:00")
            Else
                DataFechamento = drTabela("Data do Fechamento")
            End If
            nLocal = 9
            If IsDBNull(drTabela("Hora do Fechamento")) Then
                HoraFechamento = CDate("00:00:00")
            Else
                HoraFechamento = drTabela("Hora do Fechamento")
            End If
            nLocal = 10
            TipoMovimento = drTabela("Tipo do Movimento")
            nLocal = 11
            FechadoPeloNivel = drTabela("Fechado pelo Nivel")
            nLocal = 12
            ' Columns without a DBNull test, such as this one and the level columns, throw when
            ' null. Fields assigned before that step keep their new values, later ones keep their
            ' old values.
            RecebidoPeloFinanceiro = drTabela("Recebido Pelo Financeiro")
            nLocal = 13
            If IsDBNull(drTabela("Data da Conferencia")) Then
                DataConferencia = CDate("00:00:00")
            Else
                DataConferencia = drTabela("Data da Conferencia")
            End If
            nLocal = 14
            ConferidoPeloNivel = drTabela("Conferido pelo Nivel")
        Catch ex As Exception
            ' The log entry carries the step number. Example: a null "Fechado pelo Nivel" stops
            ' the copy at step 11, so the log shows xLocal=11.
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & nLocal)
        End Try
    End Sub

    ''' <summary>
    ''' Runs gSQL as a reader and, by default, reads the first row into the fields and closes
    ''' everything. pLeRegistro False returns True without reading. pFecha False leaves drTabela and
    ''' cmd open, and the caller must close them.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, Optional ByVal pLeRegistro As Boolean = True, Optional ByVal pAtribuiValor As Boolean = True, Optional ByVal pFecha As Boolean = True) As Boolean
        Dim nTamanho As Short

        Localizar = False
        ' The TOP clause is spliced in right after the first six characters, which must be
        ' "SELECT". Example: "SELECT Empresa, ..." with a count of 1 becomes "SELECT Top 1
        ' Empresa, ...", because the kept remainder starts with the original space.
        nTamanho = Len(gSQL)
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, nTamanho - 6)
        End If
        Try
            ' Executa instrução SQL e recupera conteúdo da tabela
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            ' When reading is requested, True means a row exists. With an empty result, the method
            ' returns False and the fields stay untouched.
            If pLeRegistro Then
                If drTabela.Read() Then
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' Without a read, success only means the query executed, whether or not it
                ' returned any rows.
                Localizar = True
            End If
        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The reader is kept open only when pFecha is False; the navigation loops and
            ' LocalizarDataPeriodo rely on this.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the standard SELECT used by every search except LocalizarDataPeriodo. AtribuiValor
    ''' reads these columns by name, so any column added there must also appear in this list.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        ' Trim drops the trailing space left when no ORDER BY is passed. The text always starts
        ' with "SELECT", which the TOP insertion in Localizar relies on.
        Dim lRetorno As String = Trim("SELECT Empresa, [Data da Abertura], [Tipo de Caixa], Periodo, [Numero da Ilha], [Codigo do Funcionario], [Hora da Abertura], [Data do Fechamento], [Hora do Fechamento], [Tipo do Movimento], [Fechado pelo Nivel], [Recebido Pelo Financeiro], [Data da Conferencia], [Conferido pelo Nivel] FROM AberturaCaixa " & pCondicao & " " & pTipoOrdem)
        Return (lRetorno)
    End Function

    ''' <summary>
    ''' The properties are plain wrappers over the fields. AtribuiValor fills the record through
    ''' them, and Incluir and Alterar read the fields they expose.
    ''' </summary>
    Public Property Empresa() As Short
        Get
            Return (mEmpresa)
        End Get
        Set(ByVal vNewValue As Short)
            mEmpresa = vNewValue
        End Set
    End Property

    Public Property DataAbertura() As Date
        Get
            Return (mDataAbertura)
        End Get
        Set(ByVal vNewValue As Date)
            mDataAbertura = vNewValue
        End Set
    End Property

    Public Property TipoCaixa() As String
        Get
            Return (mTipoCaixa)
        End Get
        Set(ByVal vNewValue As String)
            mTipoCaixa = vNewValue
        End Set
    End Property

    Public Property Periodo() As Short
        Get
            Return (mPeriodo)
        End Get
        Set(ByVal vNewValue As Short)
            mPeriodo = vNewValue
        End Set
    End Property

    Public Property NumeroIlha() As Short
        Get
            Return (mNumeroIlha)
        End Get
        Set(ByVal vNewValue As Short)
            mNumeroIlha = vNewValue
        End Set
    End Property

    Public Property CodigoFuncionario() As Short
        Get
            Return (mCodigoFuncionario)
        End Get
        Set(ByVal vNewValue As Short)
            mCodigoFuncionario = vNewValue
        End Set
    End Property

    Public Property HoraAbertura() As Date
        Get
            Return (mHoraAbertura)
        End Get
        Set(ByVal vNewValue As Date)
            mHoraAbertura = vNewValue
        End Set
    End Property

    Public Property DataFechamento() As Date
        Get
            Return (mDataFechamento)
        End Get
        Set(ByVal vNewValue As Date)
            mDataFechamento = vNewValue
        End Set
    End Property

    Public Property HoraFechamento() As Date
        Get
            Return (mHoraFechamento)
        End Get
        Set(ByVal vNewValue As Date)
            mHoraFechamento = vNewValue
        End Set
    End Property

    Public Property TipoMovimento() As Short
        Get
            Return (mTipoMovimento)
        End Get
        Set(ByVal vNewValue As Short)
            mTipoMovimento = vNewValue
        End Set
    End Property

    Public Property FechadoPeloNivel() As Short
        Get
            Return (mFechadoPeloNivel)
        End Get
        Set(ByVal vNewValue As Short)
            mFechadoPeloNivel = vNewValue
        End Set
    End Property

    Public Property RecebidoPeloFinanceiro() As Boolean
        Get
            Return (mRecebidoPeloFinanceiro)
        End Get
        Set(ByVal vNewValue As Boolean)
            mRecebidoPeloFinanceiro = vNewValue
        End Set
    End Property

    ''' <summary>
    ''' Holds the value of CDate("00:00:00") when the loaded row had no conference date, and Incluir
    ''' writes it back through its ToString text.
    ''' </summary>
    Public Property DataConferencia() As Date
        Get
            Return (mDataConferencia)
        End Get
        Set(ByVal vNewValue As Date)
            mDataConferencia = vNewValue
        End Set
    End Property

    Public Property ConferidoPeloNivel() As Short
        Get
            Return (mConferidoPeloNivel)
        End Get
        Set(ByVal vNewValue As Short)
            mConferidoPeloNivel = vNewValue
        End Set
    End Property

End Class
