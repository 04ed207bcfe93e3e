''' <summary>
''' Keeps one bank movement row from the MovimentoBancario table, with its key of company, carrier
''' code, date and movement number, and keeps the running balances in Saldo_Conta in step with it.
''' Incluir, Alterar and Excluir each open a transaction on gConn and store it in lTransaction. The
''' balance helpers IncluiSaldo and ExcluiSaldo run their commands inside that transaction, and the
''' caller commits only if both the movement statement and the balance step succeed. Every statement
''' is built as text in the shared gSQL string and run through the Localizar or LocalizarSaldo
''' readers. The navigation methods load the row they find into the properties through AtribuiValor.
''' </summary>
Public Class cMovimentoBancario
    Private mEmpresa As Short
    Private mCodigoPortador As Short
    Private mData As Date
    Private mNumeroMovimento As Integer
    Private mValor As Decimal
    Private mDebitoouCredito As String
    Private mNumeroDocumento As String
    Private mCodigoHistorico As Short
    Private mComplemento As String
    Private mCodigoPortadorOrigem As Short
    Private mNumeroMovimentoFinanceiro As Integer

    ''' <summary>
    ''' Filled by MontaDS and kept after the call, so each MontaDS call replaces the adapter from
    ''' the previous one.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Shared reader for every Localizar call. When Localizar is called with pFecha False, the
    ''' reader is left open and the calling method must close it.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    Private drTabela2 As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand
    ''' <summary>
    ''' Separate reader used only by LocalizarSaldo, for the balance lookups done while
    ''' RecalculaSaldo rebuilds the balances.
    ''' </summary>
    Private drSaldo As OleDb.OleDbDataReader
    ''' <summary>
    ''' Set by Incluir, Alterar and Excluir. IncluiSaldo, ExcluiSaldo and AlteraSaldoRecalcula build
    ''' their commands with it, so they rely on a transaction already started by this instance.
    ''' </summary>
    Private lTransaction As OleDb.OleDbTransaction

    Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Property CodigoPortador() As Short
        Get
            CodigoPortador = mCodigoPortador
        End Get
        Set(ByVal Value As Short)
            mCodigoPortador = Value
        End Set
    End Property

    Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    Property NumeroMovimento() As Integer
        Get
            NumeroMovimento = mNumeroMovimento
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimento = Value
        End Set
    End Property

    Property Valor() As Decimal
        Get
            Valor = mValor
        End Get
        Set(ByVal Value As Decimal)
            mValor = Value
        End Set
    End Property

    Property DebitoouCredito() As String
        Get
            DebitoouCredito = mDebitoouCredito
        End Get
        Set(ByVal Value As String)
            mDebitoouCredito = Value
        End Set
    End Property

    Property NumeroDocumento() As String
        Get
            NumeroDocumento = mNumeroDocumento
        End Get
        Set(ByVal Value As String)
            mNumeroDocumento = Value
        End Set
    End Property

    Property CodigoHistorico() As Short
        Get
            CodigoHistorico = mCodigoHistorico
        End Get
        Set(ByVal Value As Short)
            mCodigoHistorico = Value
        End Set
    End Property

    Property Complemento() As String
        Get
            Complemento = mComplemento
        End Get
        Set(ByVal Value As String)
            mComplemento = Value
        End Set
    End Property

    Property CodigoPortadorOrigem() As Short
        Get
            CodigoPortadorOrigem = mCodigoPortadorOrigem
        End Get
        Set(ByVal Value As Short)
            mCodigoPortadorOrigem = Value
        End Set
    End Property

    Property NumeroMovimentoFinanceiro() As Integer
        Get
            NumeroMovimentoFinanceiro = mNumeroMovimentoFinanceiro
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoFinanceiro = Value
        End Set
    End Property

    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigoPortador As Short, ByVal pData As Date, ByVal pNumeroMovimento As Integer) As Boolean
        'Rotina que atualiza registro no arquivo 
        Alterar = False

        Try
            '   Inicio transacao com o Banco de Dados     
            '-----------------------------------------
            lTransaction = gConn.BeginTransaction

            '   Prepara instrucao SQL
            '-----------------------------------------
            gSQL = "UPDATE MovimentoBancario SET "
            ' With mode 2, the sql helpers append "column = value" pairs to gSQL. The SET list
            ' takes the current property values, while the WHERE clause below uses the parameters,
            ' so this can move a row to a new key.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlNumero(2, ", [Codigo do Portador] = ", mCodigoPortador)
            sqlData(2, ", Data = ", mData)
            sqlNumero(2, ", [Numero do Movimento] = ", mNumeroMovimento)
            sqlValor(2, ", Valor = ", mValor)
            sqlTexto(2, ", [Debito ou Credito] = ", mDebitoouCredito)
            sqlTexto(2, ", [Numero do Documento] = ", mNumeroDocumento)
            sqlNumero(2, ", [Codigo do Historico] = ", mCodigoHistorico)
            sqlTexto(2, ", Complemento = ", mComplemento)
            sqlNumero(2, ", [Codigo do Portador de Origem] = ", mCodigoPortadorOrigem)
            sqlNumero(2, ", [Numero Movimento Financeiro] = ", mNumeroMovimentoFinanceiro)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Codigo do Portador] = " & pCodigoPortador
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Numero do Movimento] = " & pNumeroMovimento

            '   Executa instrucao SQL
            '-----------------------------------------                   
            cmd = New OleDb.OleDbCommand(gSQL, gConn, lTransaction)
            ' The balances are only adjusted when at least one row was updated. IncluiSaldo
            ' applies the current property values (value, debit or credit, date) to Saldo_Conta.
            If cmd.ExecuteNonQuery() > 0 Then
                If IncluiSaldo() Then
                    Alterar = True
                    ' The commit happens only after both the update and the balance step succeed.
                    ' Every other path leaves Alterar False, and the Finally block rolls back.
                    lTransaction.Commit()
                Else
                    CriaLogRN(Me.GetType.Name & ":Alterar - Erro na atualização do saldo.", "", gSQL)
                End If
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - condição inconsistente", "", gSQL)
            End If

        Catch
            '   Erro de inclusao
            '-----------------------------------------                   
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao Alterar", Err.Description, gSQL)

        Finally
            ' This single rollback covers three cases: zero rows updated, a failed balance step,
            ' and an exception.
            If Alterar = False Then
                lTransaction.Rollback()
            End If
            cmd.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Used only by RecalculaSaldo while it replays movements in date order. It adds pValor to the
    ''' balance row for pData, or creates that row from the last earlier balance. Later dates are
    ''' not touched because the replay reaches them afterward.
    ''' </summary>
    Public Function AlteraSaldoRecalcula(ByVal pEmpresa As Short, ByVal pCodigoPortador As Short, ByVal pData As Date, ByVal pValor As Decimal) As Boolean
        'Rotina que atualiza registro no arquivo 
        Dim vSaldo As Decimal
        AlteraSaldoRecalcula = False

        ' If no earlier balance row exists, the new row starts from zero.
        vSaldo = 0

        '   Verifica ultima data de saldo anterior ao registro posicionado
        '-----------------------------------------
        gSQL = ""
        gSQL = gSQL & "SELECT Saldo"
        gSQL = gSQL & "  FROM Saldo_Conta"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND [Codigo da Conta] = " & pCodigoPortador
        gSQL = gSQL & "   AND Data < " & PreparaData(pData)
        gSQL = gSQL & " ORDER BY Data DESC"

        ' LocalizarSaldo adds "Top 1", so with the DESC order the reader holds the most recent
        ' balance dated before pData.
        If LocalizarSaldo(1, True) Then
            vSaldo = drSaldo.Item("Saldo")
        End If
        ' The reader must be closed before the next lookup reuses drSaldo and before the write
        ' command runs.
        If Not drSaldo Is Nothing Then drSaldo.Close()

        '   Localiza saldo existente
        '-----------------------------------------                   
        gSQL = ""
        gSQL = gSQL & "SELECT Saldo"
        gSQL = gSQL & "  FROM Saldo_Conta"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND [Codigo da Conta] = " & pCodigoPortador
        gSQL = gSQL & "   AND Data = " & PreparaData(pData)
        gSQL = gSQL & " ORDER BY Data DESC"
        ' If a row already exists for this exact date, the value is added to it. Otherwise a new
        ' row is inserted holding the earlier balance plus the value.
        If LocalizarSaldo(1, True) Then
            '   Prepara instrucao de atualizacao do saldo
            '-----------------------------------------
            gSQL = "UPDATE Saldo_Conta SET "
            sqlValor(2, "Saldo = Saldo + ", pValor)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Codigo da Conta] = " & PreparaTexto(pCodigoPortador)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
        Else
            '   Se nao exitir saldo, inclui registro
            '-----------------------------------------
            vSaldo = vSaldo + pValor
            '   Prepara instrucao de inclusao do saldo
            '-----------------------------------------
            gSQL = "INSERT INTO Saldo_Conta ( Empresa, [Codigo da Conta], Data, Saldo ) VALUES ( "

            ' With mode 1, the helpers append the value followed by the given separator, which
            ' builds the VALUES list in column order.
            sqlNumero(1, pEmpresa, ", ")
            sqlTexto(1, pCodigoPortador, ", ")
            sqlData(1, pData, ", ")
            sqlValor(1, vSaldo, " )")

        End If
        If Not drSaldo Is Nothing Then drSaldo.Close()

        '   Executa instrucao SQL
        '-----------------------------------------             
        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn, lTransaction)
            ' The result is True only when the insert or update touches at least one row. Errors
            ' are logged and leave the result False.
            If cmd.ExecuteNonQuery() > 0 Then
                AlteraSaldoRecalcula = True
            End If
        Catch
            '   Erro de inclusao
            '-----------------------------------------             
            CriaLogRN(Me.GetType.Name & ":AlteraSaldoRecalcula - Erro ao atualizar", Err.Description, gSQL)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Returns the most recent Saldo_Conta balance dated strictly before pData for the company and
    ''' account, or 0 when there is none.
    ''' </summary>
    Public Function BuscaSaldoAnterior(ByVal pEmpresa As Short, ByVal pCodigoPortador As Short, ByVal pData As Date) As Decimal

        '   Verifica saldo anterior a data informada
        '-----------------------------------------
        BuscaSaldoAnterior = 0
        gSQL = ""
        gSQL = gSQL & "SELECT Saldo"
        gSQL = gSQL & "  FROM Saldo_Conta"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(pCodigoPortador)
        gSQL = gSQL & "   AND Data < " & PreparaData(pData)
        gSQL = gSQL & " ORDER BY Data DESC"
        ' Localizar is called with pFecha False so the reader stays open for reading Saldo below.
        ' It is closed right after.
        If Localizar(1, True, False, False) Then
            BuscaSaldoAnterior = drTabela.Item("Saldo")
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function


    ''' <summary>
    ''' Deletes one movement and reverses its effect on the balances inside a single transaction.
    ''' The balance reversal has to happen first, because ExcluiSaldo reads the movement row to
    ''' learn its value and sign.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigoPortador As Short, ByVal pData As Date, ByVal pNumeroMovimento As Integer) As Boolean
        'Rotina que exclui registro no arquivo
        'Inserido metodo ExcluiSaldo 26.10.2002
        Excluir = False
        '   Inicio transacao com o Banco de Dados     
        '-----------------------------------------
        lTransaction = gConn.BeginTransaction
        ' ExcluiSaldo runs its commands inside the transaction just opened, so a failure there is
        ' undone by the rollback in the Else branch.
        If ExcluiSaldo(pEmpresa, pCodigoPortador, pData, pNumeroMovimento) Then
            Try
                '   Prepara instrucao SQL
                '-----------------------------------------
                gSQL = "DELETE FROM MovimentoBancario"
                gSQL = gSQL & " WHERE Empresa = " & pEmpresa
                gSQL = gSQL & " AND [Codigo do Portador] = " & pCodigoPortador
                gSQL = gSQL & " AND Data = " & PreparaData(pData)
                gSQL = gSQL & " AND [Numero do Movimento] = " & pNumeroMovimento

                '   Executa instrucao SQL
                '-----------------------------------------
                cmd = New OleDb.OleDbCommand(gSQL, gConn, lTransaction)
                ' No deleted row counts as a failure. The Finally block then rolls back the
                ' balance change ExcluiSaldo already made.
                If cmd.ExecuteNonQuery() = 0 Then
                    CriaLogRN(Me.GetType.Name & ":Excluir - condição inconsistente", "", gSQL)
                Else
                    Excluir = True
                    lTransaction.Commit()
                End If

            Catch
                '   Erro de exclusao
                '-----------------------------------------             
                CriaLogRN(Me.GetType.Name & ":Excluir - Erro Inesperado.", Err.Description, gSQL)

            Finally
                If Excluir = False Then
                    lTransaction.Rollback()
                End If
                cmd.Dispose()
            End Try
        Else
            lTransaction.Rollback()
        End If
    End Function


    ''' <summary>
    ''' Subtracts the signed value of the stored movement from every balance row of the account
    ''' dated on or after the movement date. It runs inside the caller's transaction and returns
    ''' True only if at least one balance row changed.
    ''' </summary>
    Public Function ExcluiSaldo(ByVal pEmpresa As Short, ByVal pCodigoPortador As Short, ByVal pData As Date, ByVal pNumeroMovimento As Integer) As Boolean
        'Rotina que atualiza registro
        'Atualiza saldo 26/10/2002
        Dim vValor As Decimal

        vValor = 0
        ExcluiSaldo = False
        gSQL = ""
        gSQL = gSQL & "SELECT Data, Valor, [Debito ou Credito]"
        gSQL = gSQL & "  FROM MovimentoBancario"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND [Codigo do Portador] = " & pCodigoPortador
        gSQL = gSQL & "   AND Data = " & PreparaData(pData)
        gSQL = gSQL & "   AND [Numero do Movimento] = " & pNumeroMovimento

        ' Value "C" is taken as positive and any other value as negative. If the movement is not
        ' found, vValor stays 0 and the update below subtracts nothing.
        If Localizar(1, True, False, False) Then
            If drTabela.Item("Debito ou Credito") = "C" Then
                vValor = drTabela.Item("Valor")
            Else
                vValor = -drTabela.Item("Valor")
            End If
        End If
        drTabela.Close()
        cmd.Dispose()

        '   Prepara instrucao SQL
        '-----------------------------------------
        Try
            gSQL = "UPDATE Saldo_Conta SET "
            ' Example: a movement that is not "C" with Valor 40 gives vValor -40, so each balance
            ' from that date onward becomes Saldo - (-40), which is 40 higher.
            sqlValor(2, "Saldo = Saldo - ", vValor)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Codigo da Conta] = " & PreparaTexto(pCodigoPortador)
            ' The >= means the balance of the movement's own day is corrected as well as every
            ' later day's.
            gSQL = gSQL & " AND Data >= " & PreparaData(pData)

            '   Executa instrucao SQL
            '-----------------------------------------             
            cmd = New OleDb.OleDbCommand(gSQL, gConn, lTransaction)
            If cmd.ExecuteNonQuery() > 0 Then
                ExcluiSaldo = True
            Else
                CriaLogRN(Me.GetType.Name & ":ExcluiSaldo - Erro na atualização do saldo.", "", gSQL)
            End If

        Catch
            '   Erro de inclusao
            '-----------------------------------------             
            CriaLogRN(Me.GetType.Name & ":ExcluiSaldo - Erro ao atualizar", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Inserts the current property values as a new movement, with a movement number chosen below,
    ''' and updates the balances through IncluiSaldo. Both steps share one transaction.
    ''' </summary>
    Public Function Incluir() As Boolean
        'Rotina que inclui registro no arquivo
        'Incluido IncluiSaldo
        Incluir = False

        '   Atribui numero do movimento
        '-----------------------------------------
        NumeroMovimento = 1

        '   Busca ultimo movimento
        '-----------------------------------------
        gSQL = ""
        gSQL = gSQL & "SELECT [Numero do Movimento]"
        gSQL = gSQL & "  FROM MovimentoBancario"
        gSQL = gSQL & " WHERE Empresa = " & mEmpresa
        gSQL = gSQL & "   AND [Codigo do Portador] = " & PreparaTexto(mCodigoPortador)
        gSQL = gSQL & "   AND Data = " & PreparaData(mData)
        gSQL = gSQL & " ORDER BY [Numero do Movimento] DESC"
        ' "Top 1" with the DESC order returns the highest number. Example: with movements 1, 2 and
        ' 5 that day, the new movement gets 6.
        If Localizar(1, True, False, False) Then
            NumeroMovimento = (drTabela.Item("Numero do Movimento") + 1)
        End If
        ' The number is read outside the transaction before it starts, and the reader and command
        ' are released first because Localizar leaves them open here.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        '   Prepara instrucao SQL
        '-----------------------------------------
        Try
            '   Inicio transacao com o Banco de Dados     
            '-----------------------------------------
            lTransaction = gConn.BeginTransaction
            gSQL = "INSERT INTO MovimentoBancario ( Empresa, [Codigo do Portador], Data, [Numero do Movimento], Valor, "
            gSQL = gSQL & "[Debito ou Credito], [Numero do Documento], [Codigo do Historico], Complemento, "
            gSQL = gSQL & "[Codigo do Portador de Origem], [Numero Movimento Financeiro] ) VALUES ( "

            sqlNumero(1, mEmpresa, ", ")
            sqlNumero(1, mCodigoPortador, ", ")
            sqlData(1, mData, ", ")
            sqlNumero(1, mNumeroMovimento, ", ")
            sqlValor(1, mValor, ", ")
            sqlTexto(1, mDebitoouCredito, ", ")
            sqlTexto(1, mNumeroDocumento, ", ")
            sqlNumero(1, mCodigoHistorico, ", ")
            sqlTexto(1, mComplemento, ", ")
            sqlNumero(1, mCodigoPortadorOrigem, ", ")
            sqlNumero(1, mNumeroMovimentoFinanceiro, " )")

            '   Executa instrucao SQL
            '-----------------------------------------             
            cmd = New OleDb.OleDbCommand(gSQL, gConn, lTransaction)
            ' A failed IncluiSaldo leaves Incluir False without logging here. IncluiSaldo logs its
            ' own errors, and the Finally block rolls back the inserted row.
            If cmd.ExecuteNonQuery() > 0 Then
                If IncluiSaldo() Then
                    Incluir = True
                    lTransaction.Commit()
                End If
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Erro na atualização do saldo.", "", gSQL)
            End If

        Catch
            '   Erro de inclusao
            '-----------------------------------------             
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro Inesperado.", Err.Description, gSQL)

        Finally
            If Incluir = False Then
                lTransaction.Rollback()
            End If
            cmd.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Adds the signed value of the current movement to the balances of the account from the
    ''' movement date onward. It runs inside the transaction opened by Incluir or Alterar and uses
    ''' the current property values, not a stored row.
    ''' </summary>
    Public Function IncluiSaldo() As Boolean
        'Rotina que inclui/atualiza registro 
        'Atualiza a partir da data de inclusao, ou seja, entre em manutencao retroativa verificar saldos

        Dim vOperador As String
        Dim vSaldo As Decimal
        Dim vValor As Decimal

        IncluiSaldo = False

        ' "C" adds the value and any other value subtracts it, which matches the sign rule in
        ' ExcluiSaldo and RecalculaSaldo so the two operations cancel out.
        If mDebitoouCredito = "C" Then
            vValor = mValor
        Else
            vValor = -mValor
        End If

        vSaldo = 0

        '   Verifica ultima data de saldo anterior ao registro posicionado
        '-----------------------------------------
        gSQL = ""
        gSQL = gSQL & "SELECT Saldo"
        gSQL = gSQL & "  FROM Saldo_Conta"
        gSQL = gSQL & " WHERE Empresa = " & mEmpresa
        gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(mCodigoPortador)
        gSQL = gSQL & "   AND Data < " & PreparaData(mData)
        gSQL = gSQL & " ORDER BY Data DESC"
        ' The last balance dated before mData is the starting point if a new row for mData has to
        ' be created. It stays 0 when there is none.
        If Localizar(1, True, False, False) Then
            vSaldo = drTabela.Item("Saldo")
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        '   Localiza saldo existente
        '-----------------------------------------                   
        gSQL = ""
        gSQL = gSQL & "SELECT Saldo"
        gSQL = gSQL & "  FROM Saldo_Conta"
        gSQL = gSQL & " WHERE Empresa = " & mEmpresa
        gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(mCodigoPortador)
        gSQL = gSQL & "   AND Data = " & PreparaData(mData)
        gSQL = gSQL & " ORDER BY Data DESC"
        ' If a balance row already exists for mData, the update below uses ">=" and adds the value
        ' to that day and to all later days.
        If Localizar(1, True, False, False) Then
            '   Prepara instrucao SQL
            '-----------------------------------------
            vOperador = ">="
            drTabela.Close()
            cmd.Dispose()
        Else
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()

            '   Se nao exitir saldo, inclui registro
            '-----------------------------------------
            Try
                ' When no row exists for mData, one is inserted with the earlier balance already
                ' including the value. The later update then uses ">" so that day is not counted
                ' twice.
                vOperador = ">"
                vSaldo = vSaldo + vValor
                '   Prepara instrucao de inclusao do saldo
                '-----------------------------------------
                gSQL = "INSERT INTO Saldo_Conta ( Empresa, [Codigo da Conta], Data, Saldo ) VALUES ( "

                sqlNumero(1, mEmpresa, ", ")
                sqlTexto(1, mCodigoPortador, ", ")
                sqlData(1, mData, ", ")
                ' Example: the earlier balance is 100 and a "C" movement of 30 is added on a day
                ' with no row. That day is inserted as 130, and each later row is raised by 30.
                sqlValor(1, vSaldo, " )")

                '   Executa instrucao SQL
                '-----------------------------------------             
                cmd = New OleDb.OleDbCommand(gSQL, gConn, lTransaction)
                ' A successful insert already sets the result to True, so when there are no later
                ' balance rows the zero-row update below still leaves IncluiSaldo True.
                If cmd.ExecuteNonQuery() > 0 Then
                    IncluiSaldo = True
                Else
                    Exit Function
                End If

            Catch
                '   Erro de inclusao
                '-----------------------------------------             
                CriaLogRN(Me.GetType.Name & ":IncluiSaldo - Erro ao Incluir", Err.Description, gSQL)
                Exit Function

            Finally
                cmd.Dispose()
            End Try
        End If
        '********** Atualiza saldo a partir da data no de alteracao 

        '   Prepara instrucao SQL
        '-----------------------------------------
        Try
            gSQL = "UPDATE Saldo_Conta SET "
            sqlValor(2, "Saldo = Saldo + ", vValor)
            gSQL = gSQL & " WHERE Empresa = " & mEmpresa
            gSQL = gSQL & " AND [Codigo da Conta] = " & PreparaTexto(mCodigoPortador)
            ' vOperador is ">=" or ">" depending on whether the day's row already existed or was
            ' just inserted.
            gSQL = gSQL & " AND Data " & vOperador & " " & PreparaData(mData)

            '   Executa instrucao SQL
            '-----------------------------------------             
            cmd = New OleDb.OleDbCommand(gSQL, gConn, lTransaction)
            ' On the existing-row path, this update is the only source of True. Zero matched rows
            ' leave the method False.
            If cmd.ExecuteNonQuery() > 0 Then
                IncluiSaldo = True
            End If

        Catch
            '   Erro de inclusao
            '-----------------------------------------             
            CriaLogRN(Me.GetType.Name & ":IncluiSaldo - Erro ao Alterar", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Moves to the movement just before the current one (the current mData and mNumeroMovimento)
    ''' in order of date and then number. It loads that row into the properties and returns True. If
    ''' the current row is the first or is not found, it returns False and the properties are left
    ''' unchanged.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        'Rotina de leitura do registro anterior a data/sequencia
        LocalizarAnterior = False
        Dim vAchei As Boolean
        Dim vCondicao As String
        Dim vTipoOrdem As String

        vAchei = False

        vCondicao = " WHERE Empresa = " & mEmpresa
        vCondicao = vCondicao & " AND [Codigo do Portador] = " & PreparaTexto(mCodigoPortador)
        ' Rows on the same date are included so that earlier numbers on the current day can be
        ' found. The reader is scanned in descending order until the current row appears, and the
        ' next row read is the answer.
        vCondicao = vCondicao & " AND Data <= " & PreparaData(mData)
        vTipoOrdem = "ORDER BY Data DESC, [Numero do Movimento] DESC"
        gSQL = PreparaSQL(vCondicao, vTipoOrdem)
        ' Called with no Top limit and no initial read, so the loop below controls every Read and
        ' the reader stays open until the end of the method.
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If vAchei = False Then
                    ' Both the date and the number must match. Matching the date alone would stop
                    ' at the wrong movement when a day has several.
                    If drTabela.Item("Data") = mData And drTabela.Item("Numero do Movimento") = mNumeroMovimento Then
                        vAchei = True
                    End If
                Else
                    LocalizarAnterior = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function


    ''' <summary>
    ''' Loads the earliest movement of the company and carrier, ordered by date and then number, and
    ''' returns False if there is none.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal pEmpresa As Short, ByVal pCodigoPortador As Short) As Boolean
        'Rotina de leitura do registro atraves da chave
        LocalizarPrimeiro = False
        Dim vCondicao As String
        Dim vTipoOrdem As String

        vCondicao = " WHERE Empresa = " & pEmpresa
        vCondicao = vCondicao & " AND [Codigo do Portador] = " & pCodigoPortador
        vTipoOrdem = "ORDER BY Data ASC, [Numero do Movimento] ASC"
        gSQL = PreparaSQL(vCondicao, vTipoOrdem)
        LocalizarPrimeiro = Localizar(1, True, True, True)
    End Function


    ''' <summary>
    ''' Mirror of LocalizarAnterior. It scans forward from the current date in ascending order and
    ''' loads the row that follows the current movement.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        'Rotina de leitura do registro posterior a data/sequencia
        '-----------------------------------------

        LocalizarProximo = False
        Dim vAchei As Boolean
        Dim vCondicao As String
        Dim vTipoOrdem As String

        vAchei = False
        vCondicao = " WHERE Empresa = " & mEmpresa
        vCondicao = vCondicao & " AND [Codigo do Portador] = " & PreparaTexto(mCodigoPortador)
        vCondicao = vCondicao & " AND Data >= " & PreparaData(mData)
        vTipoOrdem = "ORDER BY Data ASC, [Numero do Movimento] ASC"
        gSQL = PreparaSQL(vCondicao, vTipoOrdem)
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If vAchei = False Then
                    If drTabela.Item("Data") = mData And drTabela.Item("Numero do Movimento") = mNumeroMovimento Then
                        vAchei = True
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
    ''' Loads the movement with this exact key into the properties. Localizar closes the reader
    ''' afterward, so there is nothing to close here.
    ''' </summary>
    Public Function LocalizarRegistro(ByVal pEmpresa As Short, ByVal pCodigoPortador As Short, ByVal pData As Date, ByVal pNumeroMovimento As Integer) As Boolean
        'Rotina de leitura do registro atraves da chave
        LocalizarRegistro = False
        Dim vCondicao As String
        Dim vTipoOrdem As String

        vCondicao = " WHERE Empresa = " & pEmpresa
        vCondicao = vCondicao & " AND [Codigo do Portador] = " & pCodigoPortador
        vCondicao = vCondicao & " AND Data = " & PreparaData(pData)
        vCondicao = vCondicao & " AND [Numero do Movimento] = " & pNumeroMovimento
        vTipoOrdem = ""
        gSQL = PreparaSQL(vCondicao, vTipoOrdem)
        LocalizarRegistro = Localizar(1, True, True, True)
    End Function


    ''' <summary>
    ''' Rebuilds all balances of the account from scratch. It deletes its Saldo_Conta rows, then
    ''' replays every movement in date and number order through AlteraSaldoRecalcula. The result is
    ''' the outcome of the last replayed movement, and False when the account has no movements.
    ''' </summary>
    Public Function RecalculaSaldo(ByVal pEmpresa As Short, ByVal pCodigoPortador As Short) As Boolean
        'Rotina que recaulcula os saldos
        Dim vTabela As DataView
        Dim i As Integer
        Dim vSQL As String
        Dim vValor As Decimal
        RecalculaSaldo = False

        vValor = 0
        Try

            '   Prepara instrucao SQL
            '-----------------------------------------
            gSQL = "DELETE FROM Saldo_Conta"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Codigo da Conta] = " & PreparaTexto(pCodigoPortador)

            '   Executa instrucao SQL
            '-----------------------------------------
            cmd = New OleDb.OleDbCommand(gSQL, gConn, lTransaction)
            cmd.ExecuteNonQuery()

        Catch
            '   Erro de exclusao
            '-----------------------------------------             
            CriaLogRN(Me.GetType.Name & ":RecalculaSaldo - Erro ao Excluir", Err.Description, gSQL)
            ' If the delete fails, the method stops before replaying, so the existing balances are
            ' not added to a second time.
            Exit Function

        Finally
            cmd.Dispose()
        End Try

        vSQL = " WHERE Empresa = " & pEmpresa
        vSQL = vSQL & " AND [Codigo do Portador] = " & pCodigoPortador

        ' Replay order matters: each day's first movement reads the balance of the previous day
        ' already written in this loop.
        gSQL = PreparaSQL(vSQL, "ORDER BY Data, [Numero do Movimento]")
        vTabela = MontaDS(gSQL).Tables(0).DefaultView
        If vTabela.Count > 0 Then
            For i = 0 To vTabela.Count - 1
                If vTabela(i).Item("Debito ou Credito") = "C" Then
                    vValor = vTabela(i).Item("Valor")
                Else
                    vValor = -vTabela(i).Item("Valor")
                End If
                ' Example: "C" 100 and then a non-"C" 30 on day 1, then "C" 50 on day 2. Day 1 is
                ' inserted as 100 and updated to 70, and day 2 is inserted as 70 + 50 = 120.
                RecalculaSaldo = AlteraSaldoRecalcula(pEmpresa, pCodigoPortador, vTabela(i).Item("Data"), vValor)
            Next
        End If
        vTabela.Dispose()
    End Function


    ''' <summary>
    ''' Loads the latest movement of the company and carrier, ordered by date and then number,
    ''' descending.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short, ByVal pCodigoPortador As Short) As Boolean
        'Rotina de leitura do registro atraves da chave
        LocalizarUltimo = False
        Dim vCondicao As String
        Dim vTipoOrdem As String

        vCondicao = " WHERE Empresa = " & pEmpresa
        vCondicao = vCondicao & " AND [Codigo do Portador] = " & pCodigoPortador
        vTipoOrdem = "ORDER BY Data DESC, [Numero do Movimento] DESC"
        gSQL = PreparaSQL(vCondicao, vTipoOrdem)
        LocalizarUltimo = Localizar(1, True, True, True)
    End Function

    '30/11/2000 - Coloquei por enquanto para poder verificar se há algum movimento
    '             quando o usuário tentar fazer a abertura da próxima contabilidade.
    Public Function LocalizarUltimoGeral(ByVal pEmpresa As Short) As Boolean
        'Rotina de leitura do registro atraves da chave
        Dim vCondicao As String
        ' The order is by carrier code and then movement number, not by date. The row loaded is
        ' the highest-numbered movement of the highest carrier code that has any movement.
        LocalizarUltimoGeral = False

        vCondicao = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(vCondicao, "ORDER BY [Codigo do Portador] DESC, [Numero do Movimento] DESC")
        LocalizarUltimoGeral = Localizar(1, True, True, True)
    End Function



    ''' <summary>
    ''' Fills a new DataSet with the result of pSQL into a table named "MovimentoBancario" and
    ''' returns it. On error it logs and returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim dsTabela As DataSet
        '-----------------------------------------
        dsTabela = New DataSet

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "MovimentoBancario")

            MontaDS = dsTabela

        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro inesperado", Err.Description, pSQL)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Expects drTabela to be positioned on a row that has all eleven columns selected by
    ''' PreparaSQL. It copies the columns into the properties through their setters.
    ''' </summary>
    Private Sub AtribuiValor()
        'Rotina que alimenta propriedade da classe a partir de consulta SQL
        '-----------------------------------------
        Empresa = drTabela.Item("Empresa")
        CodigoPortador = drTabela.Item("Codigo do Portador")
        Data = drTabela.Item("Data")
        NumeroMovimento = drTabela.Item("Numero do Movimento")
        Valor = drTabela.Item("Valor")
        DebitoouCredito = drTabela.Item("Debito ou Credito")
        NumeroDocumento = drTabela.Item("Numero do Documento")
        CodigoHistorico = drTabela.Item("Codigo do Historico")
        Complemento = drTabela.Item("Complemento")
        CodigoPortadorOrigem = drTabela.Item("Codigo do Portador de Origem")
        NumeroMovimentoFinanceiro = drTabela.Item("Numero Movimento Financeiro")
    End Sub

    ''' <summary>
    ''' Runs gSQL on the shared drTabela reader inside lTransaction. pQtdRegistro above 0 limits the
    ''' rows. pLeRegistro reads the first row and reports whether one exists. pAtribuiValor loads
    ''' that row into the properties. pFecha closes the reader and disposes the command when
    ''' finished.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        'Rotina de leitura do cadastro
        Dim vQtd As Short
        Dim i As Short
        Localizar = False
        vQtd = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' This assumes gSQL starts with the six letters of SELECT. Example: "SELECT Saldo
            ' FROM..." with a limit of 1 becomes "SELECT Top 1 Saldo FROM...".
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, vQtd - 6)
        End If
        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn, lTransaction)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' Without an initial read, success only means the query ran. The caller then walks
                ' drTabela itself.
                Localizar = True
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro ao localizar", Err.Description, gSQL)
        Finally
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same Top insertion as Localizar, but it reads into drSaldo and builds its command without
    ''' the transaction. It never closes the reader, so AlteraSaldoRecalcula closes drSaldo after
    ''' each use.
    ''' </summary>
    Private Function LocalizarSaldo(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
        'Rotina de leitura do cadastro
        Dim vQtd As Short
        Dim i As Short
        LocalizarSaldo = False
        vQtd = Len(gSQL)
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, vQtd - 6)
        End If
        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drSaldo = cmd.ExecuteReader
            If pLeRegistro Then
                If drSaldo.Read Then
                    LocalizarSaldo = True
                End If
            Else
                LocalizarSaldo = True
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":LocalizarSaldo - Erro ao localizar", Err.Description, gSQL)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Returns the standard SELECT of all eleven movement columns with the given WHERE and ORDER BY
    ''' clauses appended. AtribuiValor depends on these column names.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        '   Prepara instrucao SQL padrao de leitura 
        '   Modificado em 25/10/2004
        '-----------------------------------------
        Dim vStr As String
        ' Trim drops the trailing space left when pTipoOrdem is empty, as in LocalizarRegistro.
        vStr = Trim("SELECT Empresa, [Codigo do Portador], Data, [Numero do Movimento], Valor, [Debito ou Credito], " _
        & "[Numero do Documento], [Codigo do Historico], Complemento, [Codigo do Portador de Origem], [Numero Movimento Financeiro]" _
        & " FROM MovimentoBancario " _
        & pCondicao & " " & pTipoOrdem)
        PreparaSQL = vStr
    End Function
End Class
