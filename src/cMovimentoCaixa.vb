' Keeps one cash movement in memory as a set of properties and reads and writes it in the
' Movimento_Caixa table over the shared OLE DB connection gConn, building every statement in the
' shared string gSQL. Lookups build a SELECT with PreparaSQL, open it through Localizar and
' AtualizaRecordset, and copy the current row into the properties with AtribuiValor; each caller
' then closes the reader and disposes the command itself. Writes keep the running balances in
' Saldo_Conta in step: Incluir inserts the movement and then applies it to its debit and credit
' accounts. Alterar and Excluir first take the stored movement out of the balances, and put it
' back when their own statement fails. Errors are shown in a message box and reported through the
' return value rather than thrown.
Option Strict Off
Option Explicit On 

Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cMovimentoCaixa

    ''' <summary>
    ''' Used only by MontaDS.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Reader opened by AtualizaRecordset and shared by every lookup in the class; whoever calls
    ''' Localizar must close it before the next query opens another.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Holds the command of the statement being run; each method disposes it once its statement or
    ''' reader is finished.
    ''' </summary>
    Private cmd As OleDbCommand

#Region " Atributos "

    ''' <summary>
    ''' Empresa, Data and NumeroMovimento together form the key that every WHERE clause here uses;
    ''' movement numbers are counted separately for each company and date.
    ''' </summary>
    Private mEmpresa As Short

    Public Property Empresa() As Short
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property


    Private mData As Date

    Public Property Data() As Date
        Get
            Return mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property


    Private mNumeroMovimento As Integer

    Public Property NumeroMovimento() As Integer
        Get
            Return mNumeroMovimento
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimento = Value
        End Set
    End Property


    Private mValor As Decimal

    Public Property Valor() As Decimal
        Get
            Return mValor
        End Get
        Set(ByVal Value As Decimal)
            mValor = Value
        End Set
    End Property


    Private mNumeroDocumento As String

    Public Property NumeroDocumento() As String
        Get
            Return mNumeroDocumento
        End Get
        Set(ByVal Value As String)
            mNumeroDocumento = Value
        End Set
    End Property


    Private mCodigoHistorico As Short

    Public Property CodigoHistorico() As Short
        Get
            Return mCodigoHistorico
        End Get
        Set(ByVal Value As Short)
            mCodigoHistorico = Value
        End Set
    End Property


    Private mComplemento As String

    Public Property Complemento() As String
        Get
            Return mComplemento
        End Get
        Set(ByVal Value As String)
            mComplemento = Value
        End Set
    End Property


    ''' <summary>
    ''' An empty account number means the movement has no debit side; the balance routines skip that
    ''' side.
    ''' </summary>
    Private mNumeroContaDebito As String

    Public Property NumeroContaDebito() As String
        Get
            Return mNumeroContaDebito
        End Get
        Set(ByVal Value As String)
            mNumeroContaDebito = Value
        End Set
    End Property


    Private mNumeroContaCredito As String

    Public Property NumeroContaCredito() As String
        Get
            Return mNumeroContaCredito
        End Get
        Set(ByVal Value As String)
            mNumeroContaCredito = Value
        End Set
    End Property


    Private mTipoMovimento As Short

    Public Property TipoMovimento() As Short
        Get
            Return mTipoMovimento
        End Get
        Set(ByVal Value As Short)
            mTipoMovimento = Value
        End Set
    End Property


    Private mFluxoCaixa As Boolean

    Public Property FluxoCaixa() As Boolean
        Get
            Return mFluxoCaixa
        End Get
        Set(ByVal Value As Boolean)
            mFluxoCaixa = Value
        End Set
    End Property


    Private mCodigoUsuario As Short

    Public Property CodigoUsuario() As Short
        Get
            Return mCodigoUsuario
        End Get
        Set(ByVal Value As Short)
            mCodigoUsuario = Value
        End Set
    End Property

#End Region

#Region " Localizar "

    ''' <summary>
    ''' Loads the movement with the given key into the properties; when no row matches, the
    ''' properties are left as they were and False is returned.
    ''' </summary>
    Public Function LocalizarRegistro(ByVal nEmpresa As Short, ByVal nData As Date, ByVal nNumeroMovimento As Integer) As Boolean
        Dim mLocalizou As Boolean = False
        Dim mCondicao As String

        mCondicao = " WHERE Empresa = " & nEmpresa
        mCondicao = mCondicao & " AND Data = " & PreparaData(nData)
        mCondicao = mCondicao & " AND [Numero do Movimento] = " & nNumeroMovimento
        ' Localizar reads its statement from gSQL, so gSQL must be set just before each call.
        gSQL = PreparaSQL(mCondicao)

        ' Asks for TOP 1 and reads it, so this is True only when a row exists.
        If Localizar(1, True) Then
            mLocalizou = True
            AtribuiValor()
        End If

        ' The reader is Nothing when ExecuteReader failed inside AtualizaRecordset.
        If Not drTabela Is Nothing Then
            drTabela.Close()
        End If
        cmd.Dispose()
        Return mLocalizou
    End Function

    ''' <summary>
    ''' Moves to the movement just before the current one in (Data, Numero do Movimento) order,
    ''' using the current properties as the position. Example: the current date holds numbers 1, 2
    ''' and 3 and the current movement is 2; the descending rows are 3, 2, 1 and then earlier dates,
    ''' so 3 is skipped, 2 is matched, and 1 is loaded.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim mLocalizou As Boolean = False
        Dim mCondicao As String
        Dim mOrdem As String
        Dim mAchou As Boolean = False

        mCondicao = " WHERE Empresa = " & mEmpresa
        mCondicao = mCondicao & " AND Data <= " & PreparaData(mData)
        mOrdem = "ORDER BY Data DESC, [Numero do Movimento] DESC"
        gSQL = PreparaSQL(mCondicao, mOrdem)

        ' Every row from the current date backwards is fetched. If the current movement is the
        ' last of them, nothing is found and the properties stay unchanged.
        If Localizar(0, False) Then
            Do While drTabela.Read()
                If Not mAchou Then
                    ' Both the date and the number must match to fix the position; with Option
                    ' Strict Off the field values are compared late-bound.
                    If drTabela("Data") = mData And drTabela("Numero do Movimento") = mNumeroMovimento Then
                        mAchou = True
                    End If
                Else
                    ' The reader now sits on the row after the match, which is the one
                    ' AtribuiValor copies below.
                    mLocalizou = True
                    Exit Do
                End If
            Loop
        End If

        If mLocalizou Then
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then
            drTabela.Close()
        End If
        cmd.Dispose()
        Return mLocalizou
    End Function

    ''' <summary>
    ''' Ascending order with TOP 1 gives the earliest date and, within it, the lowest movement
    ''' number.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal nEmpresa As Short) As Boolean
        Dim mLocalizou As Boolean = False
        Dim mCondicao As String
        Dim mOrdem As String

        mCondicao = " WHERE Empresa = " & nEmpresa
        mOrdem = "ORDER BY Data ASC, [Numero do Movimento] ASC"
        gSQL = PreparaSQL(mCondicao, mOrdem)

        If Localizar(1, True) Then
            mLocalizou = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then
            drTabela.Close()
        End If
        cmd.Dispose()
        Return mLocalizou
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior in ascending order. Example: the current date holds 1, 2 and 3
    ''' and the current movement is 2; the rows come as 1, 2, 3, so 3 is loaded.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim mLocalizou As Boolean = False
        Dim mCondicao As String
        Dim mOrdem As String
        Dim mAchou As Boolean = False

        mCondicao = " WHERE Empresa = " & mEmpresa
        mCondicao = mCondicao & " AND Data >= " & PreparaData(mData)
        mOrdem = "ORDER BY Data ASC, [Numero do Movimento] ASC"
        gSQL = PreparaSQL(mCondicao, mOrdem)

        ' The same scan forwards. The current record must not be the last of the rows fetched
        ' from its date on.
        If Localizar(0, False) Then
            Do While drTabela.Read()
                If Not mAchou Then
                    If drTabela("Data") = mData And drTabela("Numero do Movimento") = mNumeroMovimento Then
                        mAchou = True
                    End If
                Else
                    mLocalizou = True
                    Exit Do
                End If
            Loop
        End If

        If mLocalizou Then
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then
            drTabela.Close()
        End If
        cmd.Dispose()
        Return mLocalizou
    End Function

    ''' <summary>
    ''' Descending order with TOP 1 gives the latest date and its highest movement number.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean
        Dim mLocalizou As Boolean = False
        Dim mCondicao As String
        Dim mOrdem As String

        mCondicao = " WHERE Empresa = " & nEmpresa
        mOrdem = "ORDER BY Data DESC, [Numero do Movimento] DESC"
        gSQL = PreparaSQL(mCondicao, mOrdem)

        If Localizar(1, True) Then
            mLocalizou = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then
            drTabela.Close()
        End If
        cmd.Dispose()
        Return mLocalizou
    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Returns the new movement number, or 0 when the insert or the balance update fails.
    ''' </summary>
    Public Function Incluir() As Integer
        Dim Resultado As Integer = 0

        ' The number is assigned before the insert, and ProximoRegistro counts within mData, so
        ' Data and Empresa must be set before calling; the property keeps the new number even when
        ' the insert then fails.
        mNumeroMovimento = ProximoRegistro(mEmpresa)

        Try
            gSQL = "INSERT INTO Movimento_Caixa ( Empresa, Data, [Numero do Movimento], Valor, "
            gSQL = gSQL & "[Numero do Documento], [Codigo do Historico], Complemento, "
            gSQL = gSQL & "[Numero da Conta Debito], [Numero da Conta Credito], [Tipo do Movimento], "
            gSQL = gSQL & "[Fluxo de Caixa], [Codigo do Usuario] ) VALUES ( "
            ' The helper calls follow the same order as the column list above, so each value lands
            ' in its column.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlNumero(1, CStr(mNumeroMovimento), ", ")
            sqlValor(1, CStr(mValor), ", ")
            sqlTexto(1, mNumeroDocumento, ", ")
            sqlNumero(1, CStr(mCodigoHistorico), ", ")
            sqlTexto(1, mComplemento, ", ")
            sqlTexto(1, mNumeroContaDebito, ", ")
            sqlTexto(1, mNumeroContaCredito, ", ")
            sqlNumero(1, CStr(mTipoMovimento), ", ")
            sqlBoolean(1, CStr(mFluxoCaixa), ", ")
            sqlNumero(1, CStr(mCodigoUsuario), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery = 0 Then
                Return Resultado
            End If
        Catch excecao As Exception
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Resultado
        Finally
            cmd.Dispose()
        End Try

        ' Balances are changed only after the movement row was stored; if this step fails, 0 is
        ' returned while the inserted row remains.
        If LoopIncluiSaldo() Then
            Resultado = mNumeroMovimento
        Else
            MessageBox.Show("Erro na atualização do saldo.")
            Exit Function
        End If

        Return Resultado
    End Function

    Private Function LoopIncluiSaldo() As Boolean
        Dim Resultado As Boolean = False

        ' When both accounts are set, the result is True only if both sides succeed. With neither
        ' set it is False, and the caller reports a balance error.
        If mNumeroContaDebito <> "" Then
            ' The debit side is applied first; if it fails, the credit side is not touched.
            Resultado = IncluiSaldo(mNumeroContaDebito, "D")
            If Not Resultado Then
                Return Resultado
            End If
        End If

        If mNumeroContaCredito <> "" Then
            Resultado = IncluiSaldo(mNumeroContaCredito, "C")
        End If

        Return Resultado
    End Function

    ''' <summary>
    ''' Adds this movement to one account's balances on its date and every later date. Credit adds
    ''' Valor and debit subtracts it, so a debit of 100 gives mValorMovimento = -100.
    ''' </summary>
    Private Function IncluiSaldo(ByVal pCodigoConta As String, ByVal pDebitoCredito As String) As Boolean
        Dim Resultado As Boolean = False
        Dim OperadorRegistro As String
        Dim mSaldo As Decimal
        Dim mValorMovimento As Decimal

        If pDebitoCredito = "C" Then
            mValorMovimento = mValor
        Else
            mValorMovimento = -mValor
        End If

        mSaldo = 0

        '--- Obtém o saldo mais recente em relação à data passada
        gSQL = ""
        gSQL = gSQL & "SELECT Saldo"
        gSQL = gSQL & "  FROM Saldo_Conta"
        gSQL = gSQL & " WHERE Empresa = " & mEmpresa
        gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(pCodigoConta)
        gSQL = gSQL & "   AND Data < " & PreparaData(mData)
        gSQL = gSQL & " ORDER BY Data DESC"

        ' With Option Strict Off, the Saldo field is converted to Decimal late-bound; with no
        ' earlier balance, mSaldo stays 0.
        If Localizar(1, True) Then
            mSaldo = drTabela("Saldo")
        End If

        If Not drTabela Is Nothing Then
            drTabela.Close()
        End If
        cmd.Dispose()

        '--- Obtém a operação a efetuar: se altera ou inclui o saldo
        gSQL = ""
        gSQL = gSQL & "SELECT Saldo"
        gSQL = gSQL & "  FROM Saldo_Conta"
        gSQL = gSQL & " WHERE Empresa = " & mEmpresa
        gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(pCodigoConta)
        gSQL = gSQL & "   AND Data = " & PreparaData(mData)
        gSQL = gSQL & " ORDER BY Data DESC"

        ' Both branches use ">=", so the update below always covers the movement's own date and
        ' everything after it.
        If Localizar(1, True) Then
            OperadorRegistro = ">="
            mSaldo = drTabela("Saldo")
            drTabela.Close()
            cmd.Dispose()
        Else
            OperadorRegistro = ">="
            If Not drTabela Is Nothing Then
                drTabela.Close()
            End If
            cmd.Dispose()

            '--- Se não existir saldo, inclui um saldo com o valor do saldo anterior
            Try
                gSQL = "INSERT INTO Saldo_Conta ( Empresa, [Codigo da Conta], Data, Saldo ) VALUES ( "
                sqlNumero(1, CStr(mEmpresa), ", ")
                sqlTexto(1, pCodigoConta, ", ")
                sqlData(1, CStr(mData), ", ")
                sqlValor(1, CStr(mSaldo), " )")

                cmd = New OleDbCommand(gSQL, gConn)

                If cmd.ExecuteNonQuery = 0 Then
                    Return Resultado
                End If
            Catch excecao As Exception
                MessageBox.Show(Err.Description, "Erro: IncluiSaldo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Resultado
            Finally
                cmd.Dispose()
            End Try
        End If

        '--- Atualiza o saldo a partir da data passada, em relação a data do movimento
        Try
            gSQL = "UPDATE Saldo_Conta SET "

            sqlValor(2, "Saldo = Saldo + ", CStr(mValorMovimento))

            gSQL = gSQL & " WHERE Empresa = " & mEmpresa
            gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(pCodigoConta)
            gSQL = gSQL & "   AND Data " & OperadorRegistro & " " & PreparaData(mData)

            cmd = New OleDbCommand(gSQL, gConn)
            ' Success means at least one balance row was changed by the update.
            If cmd.ExecuteNonQuery > 0 Then
                Resultado = True
            End If
        Catch excecao As Exception
            MessageBox.Show(Err.Description, "Erro: IncluiSaldo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return Resultado
    End Function

#End Region

#Region " Alterar "

    ''' <summary>
    ''' The parameters give the key of the stored row, while the properties hold the new values, key
    ''' columns included. The stored movement is first taken out of the balances, the row is
    ''' rewritten, and the new values are applied. Example: a stored debit of 100 to account A
    ''' changed to 150 first raises A by 100 from its date on, then lowers it by 150, a net change
    ''' of -50.
    ''' </summary>
    Public Function Alterar(ByVal nEmpresa As Short, ByVal nData As Date, ByVal nNumeroMovimento As Integer) As Boolean
        Dim Resultado As Boolean = False

        ' False when the stored row is not found or has no accounts, and nothing is changed in
        ' that case.
        If Not LoopExcluiSaldo(nEmpresa, nData, nNumeroMovimento) Then
            Exit Function
        End If

        Try
            gSQL = "UPDATE Movimento_Caixa SET "
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlData(2, ", Data = ", CStr(mData))
            ' The key columns are rewritten from the properties as well, so the row can move to
            ' another date or number; NumeroMovimento is not recalculated here.
            sqlNumero(2, ", [Numero do Movimento] = ", CStr(mNumeroMovimento))
            sqlValor(2, ", Valor = ", CStr(mValor))
            sqlTexto(2, ", [Numero do Documento] = ", mNumeroDocumento)
            sqlNumero(2, ", [Codigo do Historico] = ", CStr(mCodigoHistorico))
            sqlTexto(2, ", Complemento = ", mComplemento)
            sqlTexto(2, ", [Numero da Conta Debito] = ", mNumeroContaDebito)
            sqlTexto(2, ", [Numero da Conta Credito] = ", mNumeroContaCredito)
            sqlNumero(2, ", [Tipo do Movimento] = ", CStr(mTipoMovimento))
            sqlBoolean(2, ", [Fluxo de Caixa] = ", CStr(mFluxoCaixa))
            sqlNumero(2, ", [Codigo do Usuario] = ", CStr(mCodigoUsuario))

            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(nData)
            gSQL = gSQL & " AND [Numero do Movimento] = " & nNumeroMovimento

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery = 0 Then
                Return Resultado
            End If
        Catch excecao As Exception
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            cmd.Dispose()
            ' Puts the stored movement back into the balances, since the row itself was not
            ' changed.
            LoopExcluiSaldo(nEmpresa, nData, nNumeroMovimento, -1)
            Return Resultado
        Finally
            cmd.Dispose()
        End Try

        ' LoopIncluiSaldo works from the properties, so the new accounts, value and date are the
        ' ones applied.
        If LoopIncluiSaldo() Then
            Resultado = True
        Else
            MessageBox.Show("Erro na atualização do saldo.")
            Exit Function
        End If

        Return Resultado
    End Function

#End Region

#Region " Excluir "

    ''' <summary>
    ''' Takes the stored movement out of the balances and then deletes its row; True only if a row
    ''' was deleted.
    ''' </summary>
    Public Function Excluir(ByVal nEmpresa As Short, ByVal nData As Date, ByVal nNumeroMovimento As Integer) As Boolean
        Dim Resultado As Boolean = False

        If Not LoopExcluiSaldo(nEmpresa, nData, nNumeroMovimento) Then
            Exit Function
        End If

        Try
            gSQL = "DELETE FROM Movimento_Caixa"
            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(nData)
            gSQL = gSQL & " AND [Numero do Movimento] = " & nNumeroMovimento

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Resultado = True
            End If
        Catch excecao As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        ' Covers both a delete that matched no rows and one that threw, putting the balances back
        ' to how they were before.
        If Not Resultado Then
            LoopExcluiSaldo(nEmpresa, nData, nNumeroMovimento, -1)
        End If

        Return Resultado
    End Function

    ' With pSinal = -1 the stored movement is put back into the balances instead of taken out.
    Private Function LoopExcluiSaldo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroMovimento As Integer, Optional ByVal pSinal As Short = 1) As Boolean
        ' The accounts and value come from the stored row rather than from the properties, so
        ' exactly what was saved is reversed. If the row is not found, both accounts stay empty
        ' and the result is False.
        Dim Resultado As Boolean
        Dim ContaDebito As String = ""
        Dim ContaCredito As String = ""
        Dim Valor As Decimal = 0

        Resultado = False

        '--- Obtém os dados que serão alterados ou excluídos
        gSQL = ""
        gSQL = gSQL & "SELECT Data, Valor, [Numero da Conta Debito], [Numero da Conta Credito]"
        gSQL = gSQL & "  FROM Movimento_Caixa"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND Data = " & PreparaData(pData)
        gSQL = gSQL & "   AND [Numero do Movimento] = " & pNumeroMovimento

        If Localizar(1, True) Then
            ContaDebito = drTabela("Numero da Conta Debito")
            ContaCredito = drTabela("Numero da Conta Credito")
            Valor = drTabela("Valor")
        End If

        If Not drTabela Is Nothing Then
            drTabela.Close()
        End If
        cmd.Dispose()

        If ContaDebito <> "" Then
            Resultado = ExcluiSaldo(pEmpresa, pData, ContaDebito, "D", pSinal * Valor)
            If Not Resultado Then
                Return Resultado
            End If
        End If

        If ContaCredito <> "" Then
            Resultado = ExcluiSaldo(pEmpresa, pData, ContaCredito, "C", pSinal * Valor)
        End If

        Return Resultado
    End Function

    ''' <summary>
    ''' Takes an amount out of one account's balances on pData and every later date, the reverse of
    ''' IncluiSaldo. Example: for a debit of 100 with pSinal 1, pValor becomes -100, and Saldo -
    ''' (-100) raises the balances by 100; with pSinal -1, pValor arrives as -100, becomes 100, and
    ''' the debit is applied again.
    ''' </summary>
    Private Function ExcluiSaldo(ByVal pEmpresa As Short, _
                                 ByVal pData As Date, _
                                 ByVal pNumeroConta As String, _
                                 ByVal pDebitoCredito As String, _
                                 ByVal pValor As Decimal) As Boolean

        Dim Resultado As Boolean = False

        If pDebitoCredito = "C" Then
            pValor = pValor
        Else
            pValor = -pValor
        End If

        '--- Atualiza o saldo a partir da data passada, em relação a data do movimento a ser alterado ou excluído
        Try
            ' No balance row is created here; if the account has no row on or after pData, nothing
            ' is updated and False is returned.
            gSQL = "UPDATE Saldo_Conta SET "

            sqlValor(2, "Saldo = Saldo - ", CStr(pValor))

            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(pNumeroConta)
            gSQL = gSQL & "   AND Data >= " & PreparaData(pData)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Resultado = True
            End If
        Catch excecao As Exception
            MessageBox.Show(Err.Description, "Erro: ExcluiSaldo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return Resultado
    End Function

#End Region

#Region " Funções No DataSet "

    ''' <summary>
    ''' Gives the next free movement number for the company on the date in the Data property, not a
    ''' parameter: the highest stored number plus one, or 1 when the date has no movements. Example:
    ''' a highest number of 7 gives 8.
    ''' </summary>
    Public Function ProximoRegistro(ByVal nEmpresa As Short) As Integer
        Dim mNumero As Integer = 1

        gSQL = ""
        gSQL = gSQL & "SELECT [Numero do Movimento]"
        gSQL = gSQL & "  FROM Movimento_Caixa"
        gSQL = gSQL & " WHERE Empresa = " & nEmpresa
        gSQL = gSQL & "   AND Data = " & PreparaData(mData)
        gSQL = gSQL & " ORDER BY [Numero do Movimento] DESC"

        If Localizar(1, True) Then
            mNumero = drTabela("Numero do Movimento") + 1
        End If

        If Not drTabela Is Nothing Then
            drTabela.Close()
        End If
        cmd.Dispose()

        Return mNumero
    End Function

    ''' <summary>
    ''' Fills a DataSet from any SELECT, under the table name Movimento_Caixa. On an error the
    ''' message is shown and the function ends without a Return, so it gives Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim mDs As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(mDs, "Movimento_Caixa")
            Return mDs
        Catch excecao As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

#End Region

#Region " Mecanismo "

    ''' <summary>
    ''' The column list matches the fields AtribuiValor reads. The statement must start with SELECT
    ''' because AtualizaRecordset inserts TOP after the first six characters. Trim drops the
    ''' trailing space when no order is given.
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, _
                                Optional ByVal xTipoOrdem As String = "") As String
        Dim mSQL As String

        mSQL = Trim("SELECT Empresa, Data, [Numero do Movimento], " & _
                    "Valor, [Numero do Documento], [Codigo do Historico], Complemento, " & _
                    "[Numero da Conta Debito], [Numero da Conta Credito], [Tipo do Movimento], " & _
                    "[Fluxo de Caixa], [Codigo do Usuario] " & _
                    "FROM Movimento_Caixa " & xCondicao & " " & xTipoOrdem)

        Return mSQL

    End Function

    ''' <summary>
    ''' Opens gSQL as a reader, with TOP n inserted when xQtdRegistro &gt; 0. Example: "SELECT Saldo
    ''' FROM Saldo_Conta ..." with 1 becomes "SELECT TOP 1 Saldo FROM Saldo_Conta ...", because Mid
    ''' from position 7 keeps the leading space of the rest. gSQL is changed in place.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
        Dim Resultado As Boolean = False
        Dim x As Short

        x = Len(gSQL)

        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, x - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            ' With xLeRegistro False, the reader is left before the first row, which the scanning
            ' loops in LocalizarAnterior and LocalizarProximo need; the reader stays open for the
            ' caller to close.
            If xLeRegistro Then
                If drTabela.Read() Then
                    Resultado = True
                End If
            Else
                Resultado = True
            End If
        Catch excecao As Exception
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Resultado

    End Function

    ''' <summary>
    ''' Copies the reader's current row into the properties with late-bound conversions. The reader
    ''' must be on a row with the full column list from PreparaSQL, so this cannot follow the
    ''' Saldo_Conta queries.
    ''' </summary>
    Private Sub AtribuiValor()
        Me.Empresa = drTabela("Empresa")
        Me.Data = drTabela("Data")
        Me.NumeroMovimento = drTabela("Numero do Movimento")
        Me.Valor = drTabela("Valor")
        Me.NumeroDocumento = drTabela("Numero do Documento")
        Me.CodigoHistorico = drTabela("Codigo do Historico")
        Me.Complemento = drTabela("Complemento")
        Me.NumeroContaDebito = drTabela("Numero da Conta Debito")
        Me.NumeroContaCredito = drTabela("Numero da Conta Credito")
        Me.TipoMovimento = drTabela("Tipo do Movimento")
        Me.FluxoCaixa = drTabela("Fluxo de Caixa")
        Me.CodigoUsuario = drTabela("Codigo do Usuario")

    End Sub

    ''' <summary>
    ''' Passes straight through to AtualizaRecordset; xQtdRegistro 0 means no TOP limit.
    ''' </summary>
    Private Overloads Function Localizar(ByVal xQtdRegistro As Short, _
                                Optional ByVal xLeRegistro As Boolean = False) As Boolean
        Dim Resultado As Boolean = False

        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
            Resultado = True
        End If

        Return Resultado

    End Function

#End Region

End Class
