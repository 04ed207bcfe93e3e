Imports System.Windows.Forms

Public Class cMovimentoChequeDevolvido
    ''' <summary>
    ''' Each m-field holds one column of a Movimento_Cheque_Devolvido row. AtribuiValor fills them
    ''' from the reader, and Incluir and Alterar write all of them back, so together they hold the
    ''' whole record in memory.
    ''' </summary>
    Private mEmpresa As Short
    Private mDataDigitacao As Date
    Private mDataEmissao As Date
    Private mCodigoBanco As Short
    Private mNumeroConta As String
    Private mNumeroCheque As String
    Private mPeriodo As String
    Private mTipoMovimento As String
    Private mValor As Decimal
    Private mDataVencimento As Date
    Private mEmitente As String
    Private mOrdemDigitacao As Short
    Private mCodigoBarra1 As String
    Private mCodigoBarra2 As String
    Private mCodigoBarra3 As String
    Private mBancoAgencia As String
    Private mDataDevolucao As Date
    Private mMotivoDevolucao As String
    Private mSituacao As Short
    Private mCnpjCpf As String

    ''' <summary>
    ''' Kept as a field by MontaDS, which creates a new adapter on every call.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Reader shared by Localizar and its callers. When Localizar is told not to close it, the
    ''' caller reads from it and must close it. AtribuiValor always reads its current row.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    ''' <summary>
    ''' Command shared by every query method and replaced on each call. It is disposed either by
    ''' Localizar or by the caller that kept the reader open.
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
    ''' <summary>
    ''' AtribuiValor sets this to "00:00:00" when the stored column is null, and it does the same
    ''' for DataVencimento and DataDevolucao.
    ''' </summary>
    Public Property DataDigitacao() As Date
        Get
            DataDigitacao = mDataDigitacao
        End Get
        Set(ByVal Value As Date)
            mDataDigitacao = Value
        End Set
    End Property
    Public Property DataEmissao() As Date
        Get
            DataEmissao = mDataEmissao
        End Get
        Set(ByVal Value As Date)
            mDataEmissao = Value
        End Set
    End Property
    Public Property CodigoBanco() As Short
        Get
            CodigoBanco = mCodigoBanco
        End Get
        Set(ByVal Value As Short)
            mCodigoBanco = Value
        End Set
    End Property
    Public Property NumeroConta() As String
        Get
            NumeroConta = mNumeroConta
        End Get
        Set(ByVal Value As String)
            mNumeroConta = Value
        End Set
    End Property
    Public Property NumeroCheque() As String
        Get
            NumeroCheque = mNumeroCheque
        End Get
        Set(ByVal Value As String)
            mNumeroCheque = Value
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
    Public Property TipoMovimento() As String
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As String)
            mTipoMovimento = Value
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
    Public Property DataVencimento() As Date
        Get
            DataVencimento = mDataVencimento
        End Get
        Set(ByVal Value As Date)
            mDataVencimento = Value
        End Set
    End Property
    Public Property Emitente() As String
        Get
            Emitente = mEmitente
        End Get
        Set(ByVal Value As String)
            mEmitente = Value
        End Set
    End Property
    ''' <summary>
    ''' Numbers the rows within one company, emission date, period and movement type.
    ''' LocalizarOrdemDigitacao returns the highest number used in such a group, and the navigation
    ''' methods sort by it.
    ''' </summary>
    Public Property OrdemDigitacao() As Short
        Get
            OrdemDigitacao = mOrdemDigitacao
        End Get
        Set(ByVal Value As Short)
            mOrdemDigitacao = Value
        End Set
    End Property
    Public Property CodigoBarra1() As String
        Get
            CodigoBarra1 = mCodigoBarra1
        End Get
        Set(ByVal Value As String)
            mCodigoBarra1 = Value
        End Set
    End Property
    Public Property CodigoBarra2() As String
        Get
            CodigoBarra2 = mCodigoBarra2
        End Get
        Set(ByVal Value As String)
            mCodigoBarra2 = Value
        End Set
    End Property
    Public Property CodigoBarra3() As String
        Get
            CodigoBarra3 = mCodigoBarra3
        End Get
        Set(ByVal Value As String)
            mCodigoBarra3 = Value
        End Set
    End Property
    Public Property BancoAgencia() As String
        Get
            BancoAgencia = mBancoAgencia
        End Get
        Set(ByVal Value As String)
            mBancoAgencia = Value
        End Set
    End Property
    Public Property DataDevolucao() As Date
        Get
            DataDevolucao = mDataDevolucao
        End Get
        Set(ByVal Value As Date)
            mDataDevolucao = Value
        End Set
    End Property
    Public Property MotivoDevolucao() As String
        Get
            MotivoDevolucao = mMotivoDevolucao
        End Get
        Set(ByVal Value As String)
            mMotivoDevolucao = Value
        End Set
    End Property
    Public Property Situacao() As Short
        Get
            Situacao = mSituacao
        End Get
        Set(ByVal Value As Short)
            mSituacao = Value
        End Set
    End Property
    Public Property CnpjCpf() As String
        Get
            CnpjCpf = mCnpjCpf
        End Get
        Set(ByVal Value As String)
            mCnpjCpf = Value
        End Set
    End Property

    ''' <summary>
    ''' Updates the row that matches the four given key values with all twenty current field values,
    ''' so the key columns themselves can change: set the new values in the properties and pass the
    ''' old key here. Returns True only when the database reports at least one row changed; any
    ''' error is shown in a message box and leaves the result False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pNumeroConta As String, ByVal pNumeroCheque As String) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE Movimento_Cheque_Devolvido SET "
            ' The helpers get mode 2 with the column text and its leading comma before the value;
            ' Incluir passes mode 1 with the value first and the separator after it.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlData(2, ", [Data de Digitacao] = ", CStr(mDataDigitacao))
            sqlData(2, ", [Data de Emissao] = ", CStr(mDataEmissao))
            sqlNumero(2, ", [Codigo do Banco] = ", CStr(mCodigoBanco))
            sqlTexto(2, ", [Numero da Conta] = ", mNumeroConta)
            sqlTexto(2, ", [Numero do Cheque] = ", mNumeroCheque)
            sqlTexto(2, ", Periodo = ", mPeriodo)
            sqlTexto(2, ", [Tipo do Movimento] = ", mTipoMovimento)
            sqlValor(2, ", Valor = ", CStr(mValor))
            sqlData(2, ", [Data do Vencimento] = ", CStr(mDataVencimento))
            sqlTexto(2, ", Emitente = ", mEmitente)
            sqlNumero(2, ", [Ordem da Digitacao] = ", CStr(mOrdemDigitacao))
            sqlTexto(2, ", [Codigo de Barra 1] = ", mCodigoBarra1)
            sqlTexto(2, ", [Codigo de Barra 2] = ", mCodigoBarra2)
            sqlTexto(2, ", [Codigo de Barra 3] = ", mCodigoBarra3)
            sqlTexto(2, ", [Banco Agencia] = ", mBancoAgencia)
            sqlData(2, ", [Data da Devolucao] = ", CStr(mDataDevolucao))
            sqlTexto(2, ", [Motivo da Devolucao] = ", mMotivoDevolucao)
            sqlNumero(2, ", Situacao = ", CStr(mSituacao))
            sqlTexto(2, ", [CNPJ CPF] = ", mCnpjCpf)
            ' The WHERE clause uses the parameters, not the fields, so it matches the row as it
            ' was before the new values were set.
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
            gSQL = gSQL & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
            gSQL = gSQL & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Deletes the row with the given key. Returns True when at least one row was removed, and
    ''' False when none matched or an error was shown.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pNumeroConta As String, ByVal pNumeroCheque As String) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Movimento_Cheque_Devolvido"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
            gSQL = gSQL & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
            gSQL = gSQL & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Checks for the key with a Top 1 query and closes the reader at once. The fields are left
    ''' unchanged, unlike LocalizarRegistro, which loads the found row.
    ''' </summary>
    Public Function ExisteRegistro(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pNumeroConta As String, ByVal pNumeroCheque As String) As Boolean
        Dim pCondicao As String
        Dim pTipoOrdem As String
        ExisteRegistro = False
        pCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        pCondicao = pCondicao & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        pCondicao = pCondicao & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
        pCondicao = pCondicao & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)
        pTipoOrdem = ""
        gSQL = PreparaSql(pCondicao, pTipoOrdem)
        If Localizar(1, True, False, True) Then ExisteRegistro = True
    End Function
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            ' This column order matches PreparaSql's column list and the order of the value calls
            ' below. The two must stay aligned one to one.
            gSQL = "INSERT INTO Movimento_Cheque_Devolvido ( Empresa, [Data de Digitacao], [Data de Emissao], [Codigo do Banco], [Numero da Conta], [Numero do Cheque], Periodo, "
            gSQL = gSQL & "[Tipo do Movimento], Valor, [Data do Vencimento], Emitente, [Ordem da Digitacao], "
            gSQL = gSQL & "[Codigo de Barra 1], [Codigo de Barra 2], [Codigo de Barra 3], "
            gSQL = gSQL & "[Banco Agencia], [Data da Devolucao], [Motivo da Devolucao], "
            gSQL = gSQL & "Situacao, [CNPJ CPF]) VALUES ( "
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mDataDigitacao), ", ")
            sqlData(1, CStr(mDataEmissao), ", ")
            sqlNumero(1, CStr(mCodigoBanco), ", ")
            sqlTexto(1, mNumeroConta, ", ")
            sqlTexto(1, mNumeroCheque, ", ")
            sqlTexto(1, mPeriodo, ", ")
            sqlTexto(1, mTipoMovimento, ", ")
            sqlValor(1, CStr(mValor), ", ")
            sqlData(1, CStr(mDataVencimento), ", ")
            sqlTexto(1, mEmitente, ", ")
            sqlNumero(1, CStr(mOrdemDigitacao), ", ")
            sqlTexto(1, mCodigoBarra1, ", ")
            sqlTexto(1, mCodigoBarra2, ", ")
            sqlTexto(1, mCodigoBarra3, ", ")
            sqlTexto(1, mBancoAgencia, ", ")
            sqlData(1, CStr(mDataDevolucao), ", ")
            sqlTexto(1, mMotivoDevolucao, ", ")
            sqlNumero(1, CStr(mSituacao), ", ")
            ' The last value closes the VALUES list with " )" instead of a comma.
            sqlTexto(1, mCnpjCpf, " )")
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Moves to the record before the current one in the descending order below. It reads every row
    ''' of the company dated on or before the current emission date, finds the current row by
    ''' emission date, movement type, period, entry order, account and cheque number, and loads the
    ''' row after it. Example: with rows C, B, A read in that order and the fields holding B, the
    ''' loop matches B, then reads A and loads it. If the current row comes last or is not found, it
    ''' returns False and the fields keep their values.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim pCondicao As String
        Dim pTipoOrdem As String
        Dim pProximo As Boolean
        LocalizarAnterior = False
        pProximo = False
        pCondicao = "WHERE Empresa = " & CStr(mEmpresa)
        pCondicao = pCondicao & " AND [Data de Emissao] <= " & PreparaData(mDataEmissao)
        pTipoOrdem = " ORDER BY Empresa DESC, [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC,"
        pTipoOrdem = pTipoOrdem & " [Ordem da Digitacao] DESC, [Numero da Conta] DESC, [Numero do Cheque] DESC"
        gSQL = PreparaSql(pCondicao, pTipoOrdem)
        ' No Top and no read here, so the reader comes back before its first row and this loop
        ' does the reading. Localizar leaves the closing to the lines after the loop.
        If Localizar(0, False, False, False) Then
            While drTabela.Read()
                If pProximo = False Then
                    ' Company is not compared because the WHERE clause already limits the rows to
                    ' mEmpresa.
                    If CBool(drTabela.Item("Data de Emissao") = mDataEmissao And drTabela.Item("Tipo do Movimento") = mTipoMovimento And drTabela.Item("Periodo") = mPeriodo And drTabela.Item("Ordem da Digitacao") = mOrdemDigitacao And drTabela.Item("Numero da Conta") = mNumeroConta And drTabela.Item("Numero do Cheque") = mNumeroCheque) Then
                        pProximo = True
                    End If
                Else
                    LocalizarAnterior = True
                    Exit While
                End If
            End While
        End If
        If LocalizarAnterior Then
            AtribuiValor()
        End If
        ' Localizar left the reader open, so it is closed and the command disposed here whether or
        ' not a row was found.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Returns the Emitente of the most recently issued cheque recorded for the account, or an
    ''' empty string when there is none. Only two columns are selected, so the fields are not
    ''' loaded.
    ''' </summary>
    Public Function LocalizarConta(ByVal pConta As String) As String
        LocalizarConta = ""
        gSQL = "SELECT Emitente, [Data de Emissao] FROM Movimento_Cheque_Devolvido"
        gSQL = gSQL & " WHERE [Numero da Conta] = " & PreparaTexto(pConta)
        gSQL = gSQL & " ORDER BY [Data de Emissao] DESC"
        ' Top 1 with the descending date order keeps only the newest row.
        If Localizar(1, True, False, False) Then LocalizarConta = CStr(drTabela.Item("Emitente"))
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Loads into the fields the most recent row, by emission date, recorded for the CNPJ or CPF.
    ''' Returns False when there is none.
    ''' </summary>
    Public Function LocalizarCpfCnpj(ByVal pCpfCnpj As String) As Boolean
        Dim pCondicao As String
        Dim pTipoOrdem As String
        LocalizarCpfCnpj = False
        pCondicao = "WHERE [CNPJ CPF] = " & PreparaTexto(pCpfCnpj)
        pTipoOrdem = " ORDER BY [Data de Emissao] DESC"
        gSQL = PreparaSql(pCondicao, pTipoOrdem)
        If Localizar(1, True, True, True) Then LocalizarCpfCnpj = True
    End Function
    ''' <summary>
    ''' Returns the highest entry order used in the group of company, emission date, period and
    ''' movement type, or 0 when the group is empty. Example: with orders 1, 2 and 5 in the group,
    ''' the DESC order puts 5 first and Top 1 returns it.
    ''' </summary>
    Public Function LocalizarOrdemDigitacao(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pPeriodo As String, ByVal pTipoMovimento As String) As Short
        Dim pCondicao As String
        Dim pTipoOrdem As String
        LocalizarOrdemDigitacao = 0
        pCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        pCondicao = pCondicao & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        pCondicao = pCondicao & " AND Periodo = " & PreparaTexto(pPeriodo)
        pCondicao = pCondicao & " AND [Tipo do Movimento] = " & PreparaTexto(pTipoMovimento)
        pTipoOrdem = " ORDER BY Empresa, [Data de Emissao], Periodo, [Tipo do Movimento],"
        pTipoOrdem = pTipoOrdem & " [Ordem da Digitacao] DESC"
        gSQL = PreparaSql(pCondicao, pTipoOrdem)
        If Localizar(1, True, False, False) Then LocalizarOrdemDigitacao = CShort(drTabela.Item("Ordem da Digitacao"))
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Loads the company's first record in ascending date, period, movement type and entry order.
    ''' Rows that tie on all four keys come in whatever order the database returns them.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal xEmpresa As Short) As Boolean
        Dim pCondicao As String
        Dim pTipoOrdem As String
        LocalizarPrimeiro = False
        pCondicao = "WHERE Empresa = " & CStr(xEmpresa)
        pTipoOrdem = " ORDER BY [Data de Emissao], Periodo, [Tipo do Movimento],"
        pTipoOrdem = pTipoOrdem & " [Ordem da Digitacao] ASC"
        gSQL = PreparaSql(pCondicao, pTipoOrdem)
        If Localizar(1, True, True, True) Then LocalizarPrimeiro = True
    End Function
    ''' <summary>
    ''' Mirror of LocalizarAnterior in ascending order. It reads the company's rows dated on or
    ''' after the current emission date, finds the current row by the same six fields, and loads the
    ''' row after it. It returns False when no such row exists.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim pCondicao As String
        Dim pTipoOrdem As String
        Dim pProximo As Boolean
        LocalizarProximo = False
        pProximo = False
        pCondicao = "WHERE Empresa = " & CStr(mEmpresa)
        pCondicao = pCondicao & " AND [Data de Emissao] >= " & PreparaData(mDataEmissao)
        pTipoOrdem = " ORDER BY Empresa, [Data de Emissao], Periodo, [Tipo do Movimento],"
        pTipoOrdem = pTipoOrdem & " [Ordem da Digitacao] ASC, [Numero da Conta] ASC, [Numero do Cheque] ASC"
        gSQL = PreparaSql(pCondicao, pTipoOrdem)
        If Localizar(0, False, False, False) Then
            While drTabela.Read()
                If pProximo = False Then
                    If CBool(drTabela.Item("Data de Emissao") = mDataEmissao And drTabela.Item("Tipo do Movimento") = mTipoMovimento And drTabela.Item("Periodo") = mPeriodo And drTabela.Item("Ordem da Digitacao") = mOrdemDigitacao And drTabela.Item("Numero da Conta") = mNumeroConta And drTabela.Item("Numero do Cheque") = mNumeroCheque) Then
                        pProximo = True
                    End If
                Else
                    LocalizarProximo = True
                    Exit While
                End If
            End While
        End If
        If LocalizarProximo Then AtribuiValor()
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Loads the row with the given key into the fields through Localizar. Returns False when no
    ''' row matches or the query fails.
    ''' </summary>
    Public Function LocalizarRegistro(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pNumeroConta As String, ByVal pNumeroCheque As String) As Boolean
        Dim pCondicao As String
        Dim pTipoOrdem As String
        LocalizarRegistro = False
        pCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        pCondicao = pCondicao & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        pCondicao = pCondicao & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
        pCondicao = pCondicao & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)
        pTipoOrdem = ""
        gSQL = PreparaSql(pCondicao, pTipoOrdem)
        ' With no ORDER BY, Top 1 takes whichever matching row the database returns first.
        If Localizar(1, True, True, True) Then LocalizarRegistro = True
    End Function
    ''' <summary>
    ''' Loads the company's last record, using the reverse of LocalizarPrimeiro's ordering.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        Dim pCondicao As String
        Dim pTipoOrdem As String
        LocalizarUltimo = False
        pCondicao = "WHERE Empresa = " & CStr(pEmpresa)
        pTipoOrdem = " ORDER BY [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC,"
        pTipoOrdem = pTipoOrdem & " [Ordem da Digitacao] DESC"
        gSQL = PreparaSql(pCondicao, pTipoOrdem)
        If Localizar(1, True, True, True) Then LocalizarUltimo = True
    End Function
    ''' <summary>
    ''' Sums Valor for one group of company, emission date, period and movement type. An empty group
    ''' gives 0.
    ''' </summary>
    Public Function TotalPeriodo(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, ByVal nPeriodo As String, ByVal nTipoMovimento As String) As Decimal
        TotalPeriodo = 0
        gSQL = "SELECT SUM(Valor) as Total FROM Movimento_Cheque_Devolvido"
        gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
        gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
        gSQL = gSQL & " AND Periodo = " & PreparaTexto(nPeriodo)
        gSQL = gSQL & " AND [Tipo do Movimento] = " & PreparaTexto(nTipoMovimento)
        ' No Top is inserted because the count is 0, but the single aggregate row is read. SUM
        ' over no rows returns NULL, which the IsDBNull test turns into the 0 already set.
        If Localizar(0, True, False, False) Then If Not IsDBNull(drTabela.Item("Total")) Then TotalPeriodo = CDec(drTabela.Item("Total"))
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    Public Function TotalQtdCpfCnpj(ByVal pCpfCnpj As String) As Short
        TotalQtdCpfCnpj = 0
        ' SUM(1) adds 1 for each matching row, so it counts them. With no rows it yields NULL and
        ' the result stays 0.
        gSQL = "SELECT SUM(1) AS Total FROM Movimento_Cheque_Devolvido"
        gSQL = gSQL & " WHERE [CNPJ CPF] = " & PreparaTexto(pCpfCnpj)
        ' The CShort conversion sits outside Localizar's Try, so a count above 32767 throws to the
        ' caller.
        If Localizar(0, True, False, False) Then If Not IsDBNull(drTabela.Item("Total")) Then TotalQtdCpfCnpj = CShort(drTabela.Item("Total"))
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Total value of all rows for the CNPJ or CPF, or 0 when there are none.
    ''' </summary>
    Public Function TotalValorCpfCnpj(ByVal pCpfCnpj As String) As Decimal
        TotalValorCpfCnpj = 0
        gSQL = "SELECT SUM(Valor) AS Total FROM Movimento_Cheque_Devolvido"
        gSQL = gSQL & " WHERE [CNPJ CPF] = " & PreparaTexto(pCpfCnpj)
        If Localizar(0, True, False, False) Then If Not IsDBNull(drTabela.Item("Total")) Then TotalValorCpfCnpj = CDec(drTabela.Item("Total"))
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    '
    '   Função para montagem do Dataset
    '
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        ' This local DataSet has the same name as the reader field and hides it, so MontaDS never
        ' touches the shared reader. pSQL runs as given, with no Top inserted. On an error the
        ' message is shown and the function returns Nothing.
        Dim drTabela As New DataSet
        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(drTabela, "Movimento_Cheque_Devolvido")
            MontaDS = drTabela
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Copies the reader's current row into the properties, so the reader must be on a row that
    ''' holds all twenty columns of PreparaSql's list. Only the three date columns are checked for
    ''' null; every other column is assigned as it comes.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela.Item("Empresa")
        If IsDBNull(drTabela.Item("Data de Digitacao")) Then
            ' The string "00:00:00" converts to a Date with a midnight time and Date's minimum
            ' date part.
            DataDigitacao = "00:00:00"
        Else
            DataDigitacao = drTabela.Item("Data de Digitacao")
        End If
        DataEmissao = drTabela.Item("Data de Emissao")
        CodigoBanco = drTabela.Item("Codigo do Banco")
        NumeroConta = drTabela.Item("Numero da Conta")
        NumeroCheque = drTabela.Item("Numero do Cheque")
        Periodo = drTabela.Item("Periodo")
        TipoMovimento = drTabela.Item("Tipo do Movimento")
        Valor = drTabela.Item("Valor")
        If IsDBNull(drTabela.Item("Data do Vencimento")) Then
            DataVencimento = "00:00:00"
        Else
            DataVencimento = drTabela.Item("Data do Vencimento")
        End If
        Emitente = drTabela.Item("Emitente")
        OrdemDigitacao = drTabela.Item("Ordem da Digitacao")
        CodigoBarra1 = drTabela.Item("Codigo de Barra 1")
        CodigoBarra2 = drTabela.Item("Codigo de Barra 2")
        CodigoBarra3 = drTabela.Item("Codigo de Barra 3")
        BancoAgencia = drTabela.Item("Banco Agencia")
        If IsDBNull(drTabela.Item("Data da Devolucao")) Then
            DataDevolucao = "00:00:00"
        Else
            DataDevolucao = drTabela.Item("Data da Devolucao")
        End If
        MotivoDevolucao = drTabela.Item("Motivo da Devolucao")
        Situacao = drTabela.Item("Situacao")
        CnpjCpf = drTabela.Item("CNPJ CPF")
    End Sub
    ''' <summary>
    ''' Runs gSQL and reports whether it found data. A pQtdRegistro above zero adds a Top clause.
    ''' With pLeRegistro, the first row is read and the result is True only if a row was read;
    ''' without it, the result is True once the reader opens. pAtribuiValor loads that row into the
    ''' fields. pFecha closes the reader and disposes the command; otherwise the caller owns both.
    ''' Errors show a message box and return False.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim pTamanho As Short
        Localizar = False
        pTamanho = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Inserts the row limit after the first six characters, so gSQL must start with
            ' SELECT, and the change is written back to gSQL. Example: "SELECT Empresa, ..." with
            ' pQtdRegistro 1 becomes "SELECT Top 1 Empresa, ...", because character 7 onward keeps
            ' its leading space.
            gSQL = Mid$(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid$(gSQL, 7, pTamanho - 6)
        End If
        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                If drTabela.Read() Then
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' This sits in the Finally block, so with pFecha True the cleanup also runs after an
            ' error.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Builds the full SELECT over all twenty columns, in the order Incluir writes them, followed
    ''' by the condition and the ordering. Trim drops the trailing space left when xTipoOrdem is
    ''' empty. Example: ("WHERE Empresa = 1", "") gives "SELECT Empresa, ... FROM
    ''' Movimento_Cheque_Devolvido WHERE Empresa = 1". The joining spaces let callers pass the
    ''' condition with or without a leading space.
    ''' </summary>
    Private Function PreparaSql(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        Dim xColuna As String
        xColuna = "Empresa, [Data de Digitacao], [Data de Emissao], [Codigo do Banco], [Numero da Conta], [Numero do Cheque], Periodo, "
        xColuna = xColuna & "[Tipo do Movimento], Valor, [Data do Vencimento], Emitente, [Ordem da Digitacao], "
        xColuna = xColuna & "[Codigo de Barra 1], [Codigo de Barra 2], [Codigo de Barra 3], "
        xColuna = xColuna & "[Banco Agencia], [Data da Devolucao], [Motivo da Devolucao], "
        xColuna = xColuna & "Situacao, [CNPJ CPF]"
        PreparaSql = Trim("SELECT " & xColuna & " FROM Movimento_Cheque_Devolvido " & xCondicao & " " & xTipoOrdem)
    End Function
End Class
