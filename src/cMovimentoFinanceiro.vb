Imports System.Data.OleDb
Imports Microsoft.VisualBasic

''' <summary>
''' Holds one MovimentoFinanceiro row in its fields and keeps the table and the cSaldoFinanceiro
''' balances in step: inserts, updates and deletes also post or reverse the amount on both the
''' credit and the debit account. Queries are built in the shared gSQL string and run by Localizar,
''' which keeps its reader and command in the drTabela and cmd fields.
''' </summary>
Public Class cMovimentoFinanceiro
    Private mEmpresa As Short
    Private mData As Date
    ''' <summary>
    ''' Sequence number of the movement within one company and date; with mEmpresa and mData it
    ''' forms the key that Alterar, Excluir and LocalizarCodigo filter on.
    ''' </summary>
    Private mNumeroMovimento As Short
    Private mValor As Decimal
    Private mNumeroDocumento As String
    Private mCodigoHistorico As Short
    Private mComplemento As String
    Private mNumeroContaDebito As String
    Private mNumeroContaCredito As String
    Private mCodigoPortador As Short
    Private mCodigoUsuario As Short
    Private mPeriodo As Short
    Private mDadosInterno As String
    Private mCodigoLancamentoFinanceiro As Short
    Private mDataDigitacao As Date
    ''' <summary>
    ''' Kept as a Date but stored in its own column apart from mDataDigitacao; sqlHora, not sqlData,
    ''' writes it.
    ''' </summary>
    Private mHoraDigitacao As Date
    Private mDataAlteracao As Date
    Private mHoraAlteracao As Date

    ''' <summary>
    ''' Balance updater used by IncluirSaldo and ExcluirSaldo; one instance lives as long as this
    ''' object.
    ''' </summary>
    Private SaldoFinanceiro As New cSaldoFinanceiro

    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared by the query methods: Localizar stores its reader here. When it is called with pFecha
    ''' False, the caller must close drTabela and dispose cmd itself, as AlterarSaldo,
    ''' ProximoRegistro and the Especial scans do.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Property Empresa() As Short
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Property Data() As Date
        Get
            Return mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    Property NumeroMovimento() As Short
        Get
            Return mNumeroMovimento
        End Get
        Set(ByVal Value As Short)
            mNumeroMovimento = Value
        End Set
    End Property

    Property Valor() As Decimal
        Get
            Return mValor
        End Get
        Set(ByVal Value As Decimal)
            mValor = Value
        End Set
    End Property

    Property NumeroDocumento() As String
        Get
            Return mNumeroDocumento
        End Get
        Set(ByVal Value As String)
            mNumeroDocumento = Value
        End Set
    End Property

    Property CodigoHistorico() As Short
        Get
            Return mCodigoHistorico
        End Get
        Set(ByVal Value As Short)
            mCodigoHistorico = Value
        End Set
    End Property

    Property Complemento() As String
        Get
            Return mComplemento
        End Get
        Set(ByVal Value As String)
            mComplemento = Value
        End Set
    End Property

    Property NumeroContaDebito() As String
        Get
            Return mNumeroContaDebito
        End Get
        Set(ByVal Value As String)
            mNumeroContaDebito = Value
        End Set
    End Property

    Property NumeroContaCredito() As String
        Get
            Return mNumeroContaCredito
        End Get
        Set(ByVal Value As String)
            mNumeroContaCredito = Value
        End Set
    End Property

    Property CodigoPortador() As Short
        Get
            Return mCodigoPortador
        End Get
        Set(ByVal Value As Short)
            mCodigoPortador = Value
        End Set
    End Property

    Property CodigoUsuario() As Short
        Get
            Return mCodigoUsuario
        End Get
        Set(ByVal Value As Short)
            mCodigoUsuario = Value
        End Set
    End Property

    Property Periodo() As Short
        Get
            Return mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
        End Set
    End Property

    Property DadosInterno() As String
        Get
            Return mDadosInterno
        End Get
        Set(ByVal Value As String)
            mDadosInterno = Value
        End Set
    End Property

    Property CodigoLancamentoFinanceiro() As Short
        Get
            Return mCodigoLancamentoFinanceiro
        End Get
        Set(ByVal Value As Short)
            mCodigoLancamentoFinanceiro = Value
        End Set
    End Property

    Property DataDigitacao() As Date
        Get
            Return mDataDigitacao
        End Get
        Set(ByVal Value As Date)
            mDataDigitacao = Value
        End Set
    End Property

    Property HoraDigitacao() As Date
        Get
            Return mHoraDigitacao
        End Get
        Set(ByVal Value As Date)
            mHoraDigitacao = Value
        End Set
    End Property

    Property DataAlteracao() As Date
        Get
            Return mDataAlteracao
        End Get
        Set(ByVal Value As Date)
            mDataAlteracao = Value
        End Set
    End Property

    Property HoraAlteracao() As Date
        Get
            Return mHoraAlteracao
        End Get
        Set(ByVal Value As Date)
            mHoraAlteracao = Value
        End Set
    End Property

    ''' <summary>
    ''' Rewrites the row found by the old key (pEmpresa, pData, pNumeroMovimento) with the values
    ''' now held in the fields, so the key itself may change. Balances are reversed for the stored
    ''' row and reposted for the new values before the UPDATE runs, because AlterarSaldo reads the
    ''' old amounts from the table.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroMovimento As Short) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE MovimentoFinanceiro SET "
            ' Mode 2 passes the column text before the value, the UPDATE form; Incluir uses mode 1
            ' with the value before its separator.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlNumero(2, ", [Numero do Movimento] = ", mNumeroMovimento)
            sqlValor(2, ", Valor = ", mValor)
            sqlTexto(2, ", [Numero do Documento] = ", mNumeroDocumento)
            sqlNumero(2, ", [Codigo do Historico] = ", mCodigoHistorico)
            sqlTexto(2, ", Complemento = ", mComplemento)
            sqlTexto(2, ", [Numero da Conta Debito] = ", mNumeroContaDebito)
            sqlTexto(2, ", [Numero da Conta Credito] = ", mNumeroContaCredito)
            sqlNumero(2, ", [Codigo do Portador] = ", mCodigoPortador)
            sqlNumero(2, ", [Codigo do Usuario] = ", mCodigoUsuario)
            sqlNumero(2, ", Periodo = ", mPeriodo)
            sqlTexto(2, ", [Dados Interno] = ", mDadosInterno)
            sqlNumero(2, ", [Codigo do Lancamento Financeiro] = ", mCodigoLancamentoFinanceiro)
            sqlData(2, ", [Data da Digitacao] = ", mDataDigitacao)
            sqlHora(2, ", [Hora da Digitacao] = ", mHoraDigitacao)
            sqlData(2, ", [Data da Alteracao] = ", mDataAlteracao)
            sqlHora(2, ", [Hora da Alteracao] = ", mHoraAlteracao)

            ' The WHERE uses the parameters, not the fields, so the row is found by its key as it
            ' was before the edit.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Numero do Movimento] = " & pNumeroMovimento
            ' Saved because AlterarSaldo rebuilds gSQL for its own SELECT; running gSQL afterwards
            ' would run that query instead of this UPDATE.
            Dim sAlteracao As String = gSQL

            If AlterarSaldo(pEmpresa, pData, pNumeroMovimento) Then
                cmd = New OleDbCommand(sAlteracao, gConn)
                ' Zero affected rows means no row had the old key; that case is logged and the
                ' result stays False.
                If cmd.ExecuteNonQuery > 0 Then
                    Alterar = True
                Else
                    CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar.", Err.Description, sAlteracao)
                End If
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Erro na atualização do saldo.", Err.Description, gSQL)
            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored accounts, portador and value of the row with the given key and reverses
    ''' their effect through ExcluirSaldo. It then posts the object's current accounts, portador,
    ''' date and value through IncluirSaldo, returning True only when both steps succeed.
    ''' </summary>
    Public Function AlterarSaldo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroMovimento As Short) As Boolean
        AlterarSaldo = False

        gSQL = "SELECT [Numero da Conta Debito], [Numero da Conta Credito], [Codigo do Portador], Valor"
        gSQL = gSQL & "  FROM MovimentoFinanceiro"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND Data = " & PreparaData(pData)
        gSQL = gSQL & "   AND [Numero do Movimento] = " & pNumeroMovimento

        ' Top 1, read one row, no copy into the fields and reader left open, so drTabela still
        ' holds the stored row for the next line while the fields keep the edited values.
        If Localizar(1, True, False, False) Then

            ' The reversal uses pData, the date the row was stored under, while IncluirSaldo below
            ' uses mData, so a changed date moves the amount from the old date to the new one.
            If ExcluirSaldo(pEmpresa, drTabela.Item("Numero da Conta Credito"), drTabela.Item("Numero da Conta Debito"), drTabela.Item("Codigo do Portador"), pData, drTabela.Item("Valor")) Then
                If IncluirSaldo(mEmpresa, mNumeroContaCredito, mNumeroContaDebito, mCodigoPortador, mData, mValor) Then
                    AlterarSaldo = True
                Else
                    CriaLogRN(Me.GetType.Name & ":AlterarSaldo IncluirSaldo - Erro na atualização do saldo.", Err.Description, gSQL)
                End If
            Else
                CriaLogRN(Me.GetType.Name & ":AlterarSaldo ExcluirSaldo - Erro na atualização do saldo.", Err.Description, gSQL)
            End If

        Else
            CriaLogRN(Me.GetType.Name & ":AlterarSaldo - Não foi possível localizar registro MovimentoFinanceiro.", Err.Description, gSQL)
        End If
        ' Closes the reader Localizar left open; this runs on both the found and the not-found
        ' path.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Deletes the row with the given key. Only if a row was removed does it reverse the amounts,
    ''' using the values held in the fields rather than those read from the table, so the fields
    ''' must already describe that row, for instance after LocalizarCodigo with the same key.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroMovimento As Short) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM MovimentoFinanceiro"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Numero do Movimento] = " & pNumeroMovimento

            cmd = New OleDbCommand(gSQL, gConn)
            ' ExcluirSaldo runs only when a row was actually deleted, so deleting a missing key
            ' leaves balances untouched.
            If cmd.ExecuteNonQuery > 0 Then
                If ExcluirSaldo(mEmpresa, mNumeroContaCredito, mNumeroContaDebito, mCodigoPortador, mData, mValor) Then
                    Excluir = True
                Else
                    CriaLogRN(Me.GetType.Name & ":Excluir - Erro na atualização do saldo.", Err.Description, gSQL)
                End If
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Não foi possível excluir.", Err.Description, gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reverses a movement's amount by calling cSaldoFinanceiro.AlterarSaldo once for the credit
    ''' account and then once for the debit account, each with a flag chosen from the account
    ''' numbers. The debit call runs only if the credit call returned True, and a debit failure
    ''' returns False without undoing the credit call.
    ''' </summary>
    Private Function ExcluirSaldo(ByVal pEmpresa As Short, ByVal pCodigoContaCredito As String, ByVal pCodigoContaDebito As String, ByVal pCodigoTipoMovimento As Short, ByVal pData As Date, ByVal pValor As Decimal) As Boolean
        Dim pContaCaixaCredito As Boolean
        Dim pContaCaixaDebito As Boolean

        ExcluirSaldo = False

        ' When either account starts with 111, credit gets True and debit False, the reverse of
        ' the pair IncluirSaldo passes. Example: credit 11102 and debit 31001 give True for 11102
        ' and False for 31001. With no 111 account both flags are True here, while IncluirSaldo
        ' leaves both False. A number shorter than three characters never matches.
        If Mid(pCodigoContaCredito, 1, 3) = "111" Then
            pContaCaixaCredito = True
            pContaCaixaDebito = False
        ElseIf Mid(pCodigoContaDebito, 1, 3) = "111" Then
            pContaCaixaCredito = True
            pContaCaixaDebito = False
        Else
            pContaCaixaCredito = True
            pContaCaixaDebito = True
        End If

        If SaldoFinanceiro.AlterarSaldo(pEmpresa, pCodigoContaCredito, pCodigoTipoMovimento, pData, pValor, pContaCaixaCredito) Then
            If SaldoFinanceiro.AlterarSaldo(pEmpresa, pCodigoContaDebito, pCodigoTipoMovimento, pData, pValor, pContaCaixaDebito) Then
                ExcluirSaldo = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Gives the fields a new movement number and inserts them as a row; only when the insert
    ''' affects a row does it post the amount to both accounts through IncluirSaldo.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        ' Highest number already used for this company and date plus one. ProximoRegistro runs
        ' before the INSERT is built because it overwrites gSQL.
        mNumeroMovimento = ProximoRegistro(mEmpresa, mData)
        Try
            gSQL = "INSERT INTO MovimentoFinanceiro ( Empresa, Data, [Numero do Movimento], Valor, [Numero do Documento], "
            gSQL = gSQL & "[Codigo do Historico], Complemento, [Numero da Conta Debito], [Numero da Conta Credito], [Codigo do Portador], "
            gSQL = gSQL & "[Codigo do Usuario], Periodo, [Dados Interno], [Codigo do Lancamento Financeiro], "
            gSQL = gSQL & "[Data da Digitacao], [Hora da Digitacao], [Data da Alteracao], [Hora da Alteracao] ) VALUES ( "

            ' Values follow the same order as the column list above; each call gets the value and
            ' the text that follows it, and the last one closes the VALUES list.
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlNumero(1, mNumeroMovimento, ", ")
            sqlValor(1, mValor, ", ")
            sqlTexto(1, mNumeroDocumento, ", ")
            sqlNumero(1, mCodigoHistorico, ", ")
            sqlTexto(1, mComplemento, ", ")
            sqlTexto(1, mNumeroContaDebito, ", ")
            sqlTexto(1, mNumeroContaCredito, ", ")
            sqlNumero(1, mCodigoPortador, ", ")
            sqlNumero(1, mCodigoUsuario, ", ")
            sqlNumero(1, mPeriodo, ", ")
            sqlTexto(1, mDadosInterno, ", ")
            sqlNumero(1, mCodigoLancamentoFinanceiro, ", ")
            sqlData(1, mDataDigitacao, ", ")
            sqlHora(1, mHoraDigitacao, ", ")
            sqlData(1, mDataAlteracao, ", ")
            sqlHora(1, mHoraAlteracao, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                If IncluirSaldo(mEmpresa, mNumeroContaCredito, mNumeroContaDebito, mCodigoPortador, mData, mValor) Then
                    Incluir = True
                Else
                    CriaLogRN(Me.GetType.Name & ":Incluir - Erro na atualização do saldo.", Err.Description, gSQL)
                End If
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir.", Err.Description, gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Posts a movement's amount to the credit and then the debit account with two
    ''' cSaldoFinanceiro.AlterarSaldo calls, the second only if the first succeeds. Incluir uses it,
    ''' AlterarSaldo uses it for the new values and RecalculaSaldo for each replayed row.
    ''' </summary>
    Private Function IncluirSaldo(ByVal pEmpresa As Short, ByVal pCodigoContaCredito As String, ByVal pCodigoContaDebito As String, ByVal pCodigoTipoMovimento As Short, ByVal pData As Date, ByVal pValor As Decimal) As Boolean
        Dim pContaCaixaCredito As Boolean
        Dim pContaCaixaDebito As Boolean

        IncluirSaldo = False

        ' Either account starting with 111 gives credit False and debit True. Otherwise neither
        ' flag is assigned and both keep the Boolean default False.
        If Mid(pCodigoContaCredito, 1, 3) = "111" Then
            pContaCaixaCredito = False
            pContaCaixaDebito = True
        ElseIf Mid(pCodigoContaDebito, 1, 3) = "111" Then
            pContaCaixaCredito = False
            pContaCaixaDebito = True
        End If

        If SaldoFinanceiro.AlterarSaldo(pEmpresa, pCodigoContaCredito, pCodigoTipoMovimento, pData, pValor, pContaCaixaCredito) Then
            If SaldoFinanceiro.AlterarSaldo(pEmpresa, pCodigoContaDebito, pCodigoTipoMovimento, pData, pValor, pContaCaixaDebito) Then
                IncluirSaldo = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Moves the object to the movement just before the current one within the same company, date
    ''' and period: the highest number below mNumeroMovimento, loaded into the fields. With no such
    ''' row it returns False and the fields stay as they were.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim pCondicao As String

        LocalizarAnterior = False

        pCondicao = " WHERE Empresa = " & mEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(mData)
        pCondicao = pCondicao & " AND Periodo = " & mPeriodo
        pCondicao = pCondicao & " AND [Numero do Movimento] < " & mNumeroMovimento

        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] DESC")
        LocalizarAnterior = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Steps back through the company's movements whose Dados Interno contains the given text,
    ''' across dates and periods. The query is ordered newest first with no Top limit, so the loop
    ''' skips rows until it meets the current one (same Data and number) and loads the row after it.
    ''' If the current row is the oldest match or is absent from the result, it returns False and
    ''' the fields are unchanged.
    ''' </summary>
    Public Function LocalizarAnteriorEspecial(ByVal pParteDadosInterno As String) As Boolean
        Dim pPosicionoAtual As Boolean
        Dim pCondicao As String

        pPosicionoAtual = False
        LocalizarAnteriorEspecial = False

        pCondicao = " WHERE Empresa = " & mEmpresa
        ' Data <= keeps the current row in the result, since the scan has to find it before it can
        ' step past it.
        pCondicao = pCondicao & " AND Data <= " & PreparaData(mData)
        pCondicao = pCondicao & " AND [Dados Interno] LIKE " & PreparaTexto("%" & pParteDadosInterno & "%")

        gSQL = PreparaSQL(pCondicao, "ORDER BY Data DESC, [Numero do Movimento] DESC")

        ' Count 0 skips the Top clause, and pLeRegistro False returns before any read, so the
        ' While below sees every row from the first.
        If Localizar(0, False, False, False) Then
            While drTabela.Read
                If Not pPosicionoAtual Then
                    ' Example: ordered rows (10th, 3), (10th, 2), (9th, 7) with current (10th, 2):
                    ' the second row sets the flag and the third is loaded.
                    If drTabela.Item("Data") = mData And drTabela.Item("Numero do Movimento") = mNumeroMovimento Then
                        pPosicionoAtual = True
                    End If
                Else
                    AtribuiValor()
                    LocalizarAnteriorEspecial = True
                    Exit While
                End If
            End While
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Loads the single row with the full key into the fields; the empty order text leaves a
    ''' trailing space that PreparaSQL trims.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroMovimento As Short) As Boolean
        Dim pCondicao As String
        LocalizarCodigo = False

        pCondicao = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)
        pCondicao = pCondicao & " AND [Numero do Movimento] = " & pNumeroMovimento

        gSQL = PreparaSQL(pCondicao, "")
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function
    ''' <summary>
    ''' Loads the lowest-numbered movement of the company on the given date.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal pEmpresa As Short, ByVal pData As Date) As Boolean
        Dim pCondicao As String
        LocalizarPrimeiro = False

        pCondicao = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)

        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Loads the oldest movement, by date and then number, whose Dados Interno contains the text.
    ''' The company comes from the Empresa field, so it must be set first, unlike
    ''' LocalizarUltimoEspecial, which takes it as a parameter.
    ''' </summary>
    Public Function LocalizarPrimeiroEspecial(ByVal pParteDadosInterno As String) As Boolean
        Dim pCondicao As String
        LocalizarPrimeiroEspecial = False

        pCondicao = " WHERE Empresa = " & mEmpresa
        pCondicao = pCondicao & " AND [Dados Interno] LIKE " & PreparaTexto("%" & pParteDadosInterno & "%")

        gSQL = PreparaSQL(pCondicao, "ORDER BY Data ASC, [Numero do Movimento] ASC")
        LocalizarPrimeiroEspecial = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: loads the lowest number above mNumeroMovimento for the same
    ''' company, date and period.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim pCondicao As String

        LocalizarProximo = False

        pCondicao = " WHERE Empresa = " & mEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(mData)
        pCondicao = pCondicao & " AND Periodo = " & mPeriodo
        pCondicao = pCondicao & " AND [Numero do Movimento] > " & mNumeroMovimento

        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] ASC")
        LocalizarProximo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Same scan as LocalizarAnteriorEspecial in the other direction: Data &gt;= and ascending
    ''' order, loading the first row after the current one. It returns False when the current row is
    ''' the newest match or is absent from the result.
    ''' </summary>
    Public Function LocalizarProximoEspecial(ByVal pParteDadosInterno As String) As Boolean
        Dim pPosicionoAtual As Boolean
        Dim pCondicao As String

        pPosicionoAtual = False
        LocalizarProximoEspecial = False

        pCondicao = " WHERE Empresa = " & mEmpresa
        pCondicao = pCondicao & " AND Data >= " & PreparaData(mData)
        pCondicao = pCondicao & " AND [Dados Interno] LIKE " & PreparaTexto("%" & pParteDadosInterno & "%")

        gSQL = PreparaSQL(pCondicao, "ORDER BY Data ASC, [Numero do Movimento] ASC")

        If Localizar(0, False, False, False) Then
            While drTabela.Read
                If Not pPosicionoAtual Then
                    If drTabela.Item("Data") = mData And drTabela.Item("Numero do Movimento") = mNumeroMovimento Then
                        pPosicionoAtual = True
                    End If
                Else
                    AtribuiValor()
                    LocalizarProximoEspecial = True
                    Exit While
                End If
            End While
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Loads the first movement, by number, for the given company, date and period whose account,
    ''' Complemento and document number match exactly. pDebitoCredito equal to D checks the debit
    ''' column; any other value, lower-case d included, checks the credit column.
    ''' </summary>
    Public Function LocalizarRegistroEspecial(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pComplemento As String, ByVal pNumeroConta As String, ByVal pDebitoCredito As String, ByVal pDocumento As String) As Boolean
        Dim pCondicao As String
        LocalizarRegistroEspecial = False

        pCondicao = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)
        If pDebitoCredito = "D" Then
            pCondicao = pCondicao & " AND [Numero da Conta Debito] = " & PreparaTexto(pNumeroConta)
        Else
            pCondicao = pCondicao & " AND [Numero da Conta Credito] = " & PreparaTexto(pNumeroConta)
        End If
        pCondicao = pCondicao & " AND Periodo = " & pPeriodo
        pCondicao = pCondicao & " AND Complemento = " & PreparaTexto(pComplemento)
        pCondicao = pCondicao & " AND [Numero do Documento] = " & PreparaTexto(pDocumento)

        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] ASC")
        LocalizarRegistroEspecial = Localizar(1, True, True, True)
    End Function
    ''' <summary>
    ''' Loads the highest-numbered movement of the company on the given date.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short, ByVal pData As Date) As Boolean
        Dim pCondicao As String
        LocalizarUltimo = False

        pCondicao = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)

        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] DESC")
        LocalizarUltimo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Loads the newest movement, by date and then number, of the given company whose Dados Interno
    ''' contains the text.
    ''' </summary>
    Public Function LocalizarUltimoEspecial(ByVal pEmpresa As Short, ByVal pParteDadosInterno As String) As Boolean
        Dim pCondicao As String
        LocalizarUltimoEspecial = False

        pCondicao = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND [Dados Interno] LIKE " & PreparaTexto("%" & pParteDadosInterno & "%")

        gSQL = PreparaSQL(pCondicao, "ORDER BY Data DESC, [Numero do Movimento] DESC")
        LocalizarUltimoEspecial = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Fills a table named MovimentoFinanceiro with any SELECT and returns the DataSet. On an
    ''' exception it logs the query and ends without a Return, so the caller gets Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim pDataSet As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(pDataSet, "MovimentoFinanceiro")

            Return pDataSet
        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro inesperado", Err.Description, pSQL)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns one more than the highest movement number stored for the company and date, or 1 when
    ''' none exists. Example: numbers 1, 2 and 5 on that date give 6, since only the top row of the
    ''' descending list is read.
    ''' </summary>
    Public Function ProximoRegistro(ByVal pEmpresa As Short, ByVal pData As Date) As Integer
        ProximoRegistro = 1
        gSQL = ""
        gSQL = gSQL & "SELECT [Numero do Movimento]"
        gSQL = gSQL & "  FROM MovimentoFinanceiro"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND Data = " & PreparaData(pData)
        gSQL = gSQL & " ORDER BY [Numero do Movimento] DESC"
        ' The reader is left open so the number can be read from drTabela; the two lines after the
        ' If close it on either path.
        If Localizar(1, True, False, False) Then
            ProximoRegistro = drTabela.Item("Numero do Movimento") + 1
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Rebuilds the balances of one company and portador from scratch: it deletes their
    ''' SaldoFinanceiro rows, then replays each movement with that portador through IncluirSaldo.
    ''' The portador code is matched against the Codigo do Tipo de Movimento column, the same slot
    ''' IncluirSaldo passes it in.
    ''' </summary>
    Public Function RecalculaSaldo(ByVal pEmpresa As Short, ByVal pCodigoPortador As Short) As Boolean
        Dim pCondicao As String
        Dim pDs As DataView
        Dim i As Integer

        RecalculaSaldo = False

        Try
            gSQL = "DELETE FROM SaldoFinanceiro"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa.ToString
            gSQL = gSQL & " AND [Codigo do Tipo de Movimento] = " & pCodigoPortador.ToString

            cmd = New OleDbCommand(gSQL, gConn)
            cmd.ExecuteNonQuery()
        Catch
            CriaLogRN(Me.GetType.Name & ":RecalculaSaldo - Erro ao Excluir", Err.Description, gSQL)
            ' If the delete throws, nothing is replayed and the result stays False.
            Exit Function
        Finally
            cmd.Dispose()
        End Try

        pCondicao = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND [Codigo do Portador] = " & pCodigoPortador

        ' Ordered by date and then number, so amounts are posted oldest first.
        gSQL = PreparaSQL(pCondicao, "ORDER BY Data, [Numero do Movimento]")
        pDs = MontaDS(gSQL).Tables(0).DefaultView

        If pDs.Count > 0 Then

            ' The result is set on every row, so it ends as the outcome of the last one; earlier
            ' failures are only logged. With no movements it stays False.
            For i = 0 To pDs.Count - 1
                If IncluirSaldo(pEmpresa, pDs(i).Item("Numero da Conta Credito"), pDs(i).Item("Numero da Conta Debito"), pCodigoPortador, pDs(i).Item("Data"), pDs(i).Item("Valor")) Then
                    RecalculaSaldo = True
                Else
                    RecalculaSaldo = False
                    CriaLogRN(Me.GetType.Name & ":RecalculaSaldo - Erro na atualização do saldo.", Err.Description, gSQL)
                End If
            Next i

        End If

        pDs.Dispose()

    End Function

    ''' <summary>
    ''' Copies the current drTabela row into the properties by column name, so the reader must sit
    ''' on a row from a PreparaSQL query. Localizar calls it only when pAtribuiValor is True;
    ''' AlterarSaldo and ProximoRegistro pass False because their SELECT lists lack most of these
    ''' columns. Only the four entry and change date and time columns are checked for NULL.
    ''' </summary>
    Private Sub AtribuiValor()
        Me.Empresa = drTabela.Item("Empresa")
        Me.Data = drTabela.Item("Data")
        Me.NumeroMovimento = drTabela.Item("Numero do Movimento")
        Me.Valor = drTabela.Item("Valor")
        Me.NumeroDocumento = drTabela.Item("Numero do Documento")
        Me.CodigoHistorico = drTabela.Item("Codigo do Historico")
        Me.Complemento = drTabela.Item("Complemento")
        Me.NumeroContaDebito = drTabela.Item("Numero da Conta Debito")
        Me.NumeroContaCredito = drTabela.Item("Numero da Conta Credito")
        Me.CodigoPortador = drTabela.Item("Codigo do Portador")
        Me.CodigoUsuario = drTabela.Item("Codigo do Usuario")
        Me.Periodo = drTabela.Item("Periodo")
        Me.DadosInterno = drTabela.Item("Dados Interno")
        Me.CodigoLancamentoFinanceiro = drTabela.Item("Codigo do Lancamento Financeiro")

        ' A NULL becomes the string 00:00:00, which Visual Basic converts to midnight on the Date
        ' default day, so the property gets a value instead of a failed DBNull conversion.
        If IsDBNull(drTabela.Item("Data da Digitacao")) Then
            Me.DataDigitacao = "00:00:00"
        Else
            Me.DataDigitacao = drTabela.Item("Data da Digitacao")
        End If

        If IsDBNull(drTabela.Item("Hora da Digitacao")) Then
            Me.HoraDigitacao = "00:00:00"
        Else
            Me.HoraDigitacao = drTabela.Item("Hora da Digitacao")
        End If

        If IsDBNull(drTabela.Item("Data da Alteracao")) Then
            Me.DataAlteracao = "00:00:00"
        Else
            Me.DataAlteracao = drTabela.Item("Data da Alteracao")
        End If

        If IsDBNull(drTabela.Item("Hora da Alteracao")) Then
            Me.HoraAlteracao = "00:00:00"
        Else
            Me.HoraAlteracao = drTabela.Item("Hora da Alteracao")
        End If

    End Sub

    ''' <summary>
    ''' Runs the query in gSQL. pQtdRegistro above 0 adds a Top clause; pLeRegistro reads the first
    ''' row and returns True only if one exists; pAtribuiValor then copies it into the fields.
    ''' pFecha closes the reader and disposes the command; otherwise both stay in the fields for the
    ''' caller. Any exception is logged and returns False.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim pTamanho As Short
        Localizar = False

        pTamanho = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Splits after the first six characters, the word SELECT, so a query passed with a
            ' count must start with it. Example: SELECT Empresa, Data ... with 1 becomes SELECT
            ' Top 1 Empresa, Data ...; gSQL is changed in place.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, pTamanho - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' Without a read the reader sits before its first row, which the Especial scans
                ' need for their own Read loop.
                Localizar = True
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro inesperado", Err.Description, gSQL)
        Finally
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds a SELECT of all 18 columns, in the same order as the INSERT column list, followed by
    ''' the condition and the order; it starts with SELECT, as Localizar expects, and Trim removes
    ''' the trailing space left when the order text is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        PreparaSQL = "SELECT Empresa, Data, [Numero do Movimento], Valor, [Numero do Documento], [Codigo do Historico], Complemento, [Numero da Conta Debito], [Numero da Conta Credito], [Codigo do Portador], [Codigo do Usuario], Periodo, [Dados Interno], [Codigo do Lancamento Financeiro], [Data da Digitacao], [Hora da Digitacao], [Data da Alteracao], [Hora da Alteracao] FROM MovimentoFinanceiro " & pCondicao & " " & pTipoOrdem
        Return Trim(PreparaSQL)
    End Function
End Class
