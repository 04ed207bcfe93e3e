' Reads and writes daily balance rows of the SaldoFinanceiro table over the shared connection
' gConn. Each row is keyed by company, account code, movement type and date. Every method first
' builds its statement in the shared gSQL string and then runs it, so each call overwrites gSQL
' and nothing should rely on its value between calls. Read methods go through Localizar, which
' inserts a Top clause and opens drTabela; when a caller asks it to leave the reader open, that
' caller closes drTabela and disposes cmd itself. AlterarSaldo first calls ExisteCriaSaldoData so
' that a row exists for the movement date, then shifts that row and every later one by the amount.
' Database errors caught in the Try blocks are logged through CriaLogRN and come back as a False
' or zero result.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Public Class cSaldoFinanceiro

    ''' <summary>
    ''' These fields hold one row's values. Incluir and Alterar write from them, AtribuiValor fills
    ''' them from a reader, and ExisteCriaSaldoData overwrites them whenever it creates a row.
    ''' </summary>
    Private mEmpresa As Short
    Private mCodigoConta As String
    Private mCodigoTipoMovimento As Short
    Private mData As Date
    Private mSaldo As Decimal

    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' The reader is shared between Localizar and its callers, and it stays open after Localizar
    ''' returns whenever pFecha is False.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Each method replaces this command with a new one built from gSQL.
    ''' </summary>
    Private cmd As OleDbCommand

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property CodigoConta() As String
        Get
            CodigoConta = mCodigoConta
        End Get
        Set(ByVal Value As String)
            mCodigoConta = Value
        End Set
    End Property

    Public Property CodigoTipoMovimento() As Short
        Get
            CodigoTipoMovimento = mCodigoTipoMovimento
        End Get
        Set(ByVal Value As Short)
            mCodigoTipoMovimento = Value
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

    Public Property Saldo() As Decimal
        Get
            Saldo = mSaldo
        End Get
        Set(ByVal Value As Decimal)
            mSaldo = Value
        End Set
    End Property

    ''' <summary>
    ''' Rewrites the row found by the parameter key with the current field values, so the key
    ''' columns themselves change if the properties were set to new values before the call. Returns
    ''' True only when at least one row was updated; a match of zero rows is logged and returns
    ''' False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, _
                            ByVal pCodigoConta As String, _
                            ByVal pCodigoTipoMovimento As Short, _
                            ByVal pData As Date) As Boolean

        Alterar = False

        Try

            gSQL = "UPDATE SaldoFinanceiro SET "
            ' Mode 2 calls pass the column prefix first and the value second, adding "column =
            ' value" pieces after SET. The leading comma on the later prefixes separates the SET
            ' items.
            Call sqlNumero(2, "Empresa = ", mEmpresa.ToString)
            Call sqlTexto(2, ", [Codigo da Conta] = ", mCodigoConta)
            Call sqlNumero(2, ", [Codigo do Tipo de Movimento] = ", mCodigoTipoMovimento.ToString)
            Call sqlData(2, ", Data = ", mData.ToString)
            Call sqlValor(2, ", Saldo = ", mSaldo.ToString)

            ' The WHERE clause uses the parameters, not the fields, so it finds the row as it was
            ' before the change.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa.ToString
            gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(pCodigoConta)
            gSQL = gSQL & "   AND [Codigo do Tipo de Movimento] = " & pCodigoTipoMovimento.ToString
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                Call CriaLogRN(Me.GetType().Name & ":Alterar - Erro.", "", gSQL)
            End If

        Catch
            Call CriaLogRN(Me.GetType().Name & ":Alterar - Erro", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Applies a movement of pValor to the running balance: pAumentar True adds it and False
    ''' subtracts it. Rows hold end-of-day balances, so the update touches the row for pData and
    ''' every later date. Example: rows dated the 10th = 100 and the 12th = 150, adding 20 on the
    ''' 11th. ExisteCriaSaldoData first creates the 11th with 100 copied from the 10th, then the
    ''' update makes the 11th 120 and the 12th 170, while the 10th stays 100.
    ''' </summary>
    Public Function AlterarSaldo(ByVal pEmpresa As Short, _
                                 ByVal pCodigoConta As String, _
                                 ByVal pCodigoTipoMovimento As Short, _
                                 ByVal pData As Date, _
                                 ByVal pValor As Decimal, _
                                 ByVal pAumentar As Boolean) As Boolean

        ' Stays False when ExisteCriaSaldoData fails, and in that case no balance is changed.
        AlterarSaldo = False

        'Verifica se já existe o Saldo do dia do movimento
        '--------------------------------------------------
        If Not ExisteCriaSaldoData(pEmpresa, pCodigoConta, pCodigoTipoMovimento, pData) Then Exit Function

        Try

            gSQL = "UPDATE SaldoFinanceiro SET "

            If pAumentar = True Then
                Call sqlValor(2, "Saldo = Saldo + ", CStr(pValor))
            Else
                Call sqlValor(2, "Saldo = Saldo - ", CStr(pValor))
            End If

            gSQL = gSQL & " WHERE Empresa = " & pEmpresa.ToString
            gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(pCodigoConta)
            gSQL = gSQL & "   AND [Codigo do Tipo de Movimento] = " & pCodigoTipoMovimento.ToString
            ' Using >= rather than = carries the change forward into all later daily balances.
            gSQL = gSQL & "   AND Data >= " & PreparaData(pData)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                AlterarSaldo = True
            Else
                Call CriaLogRN(Me.GetType().Name & ":AlterarSaldo - Erro.", "", gSQL)
            End If

        Catch
            Call CriaLogRN(Me.GetType().Name & ":AlterarSaldo - Erro", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes only the row for this one date; later balances are not adjusted. A delete that
    ''' matches nothing is logged and returns False.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, _
                            ByVal pCodigoConta As String, _
                            ByVal pCodigoTipoMovimento As Short, _
                            ByVal pData As Date) As Boolean

        Excluir = False

        Try

            gSQL = "DELETE FROM SaldoFinanceiro"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa.ToString
            gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(pCodigoConta)
            gSQL = gSQL & "   AND [Codigo do Tipo de Movimento] = " & pCodigoTipoMovimento.ToString
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                Call CriaLogRN(Me.GetType().Name & ":Excluir - Erro.", "", gSQL)
            End If

        Catch
            Call CriaLogRN(Me.GetType().Name & ":Excluir - Erro", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Inserts a row built from the current field values, so all five must be set before the call,
    ''' either through the properties or by ExisteCriaSaldoData. Mode 1 calls pass the value first
    ''' and the text that follows it second, and the last call closes the VALUES list with " )".
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try

            gSQL = "INSERT INTO SaldoFinanceiro " & _
                    "( Empresa, [Codigo da Conta], [Codigo do Tipo de Movimento], Data, Saldo  ) " & _
                    "VALUES ( "
            Call sqlNumero(1, mEmpresa.ToString, ", ")
            Call sqlTexto(1, mCodigoConta, ", ")
            Call sqlNumero(1, mCodigoTipoMovimento.ToString, ", ")
            Call sqlData(1, mData.ToString, ", ")
            Call sqlValor(1, mSaldo.ToString, " )")

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                Call CriaLogRN(Me.GetType().Name & ":Incluir - Erro.", "", gSQL)
            End If

        Catch
            Call CriaLogRN(Me.GetType().Name & ":Incluir - Erro", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the opening balance for pData: the Saldo of the latest row strictly before that
    ''' date, or 0 when no such row exists or the query fails. With rows on the 10th and the 12th,
    ''' asking for the 12th returns the 10th's balance, and asking for the 10th returns 0.
    ''' </summary>
    Public Function LocalizarSaldoInicial(ByVal pEmpresa As Short, _
                                          ByVal pCodigoConta As String, _
                                          ByVal pCodigoTipoMovimento As Short, _
                                          ByVal pData As Date) As Decimal

        LocalizarSaldoInicial = 0

        gSQL = "SELECT Saldo"
        gSQL &= " FROM SaldoFinanceiro"

        gSQL = gSQL & " WHERE Empresa = " & pEmpresa.ToString
        gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(pCodigoConta)
        gSQL = gSQL & "   AND [Codigo do Tipo de Movimento] = " & pCodigoTipoMovimento.ToString
        gSQL = gSQL & "   AND Data < " & PreparaData(pData)

        gSQL &= " ORDER BY Data DESC"

        ' Localizar adds Top 1, so together with ORDER BY Data DESC the reader yields at most the
        ' newest earlier row. pFecha False keeps the reader open for the Read below, which is why
        ' the reader is closed and cmd disposed afterwards.
        If Me.Localizar(1, False, False, False) Then
            If drTabela.Read Then
                LocalizarSaldoInicial = CDec(drTabela("Saldo"))
            End If
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the row with the exact key and date into the properties and returns True only when
    ''' that row exists. Here Localizar reads the row, assigns the values and closes the reader
    ''' itself.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, _
                                    ByVal pCodigoConta As String, _
                                    ByVal pCodigoTipoMovimento As Short, _
                                    ByVal pData As Date) As Boolean

        LocalizarCodigo = False
        Dim pCondicao As String

        pCondicao = " WHERE Empresa = " & pEmpresa.ToString
        pCondicao = pCondicao & "  AND [Codigo da Conta] = " & PreparaTexto(pCodigoConta)
        pCondicao = pCondicao & "  AND [Codigo do Tipo de Movimento] = " & pCodigoTipoMovimento.ToString
        pCondicao = pCondicao & "  AND Data = " & PreparaData(pData)

        gSQL = PreparaSQL(pCondicao)

        LocalizarCodigo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Fills a table named SaldoFinanceiro in a new DataSet from any query the caller supplies. On
    ''' error the failure is logged and the DataSet is still returned, so callers always receive a
    ''' DataSet.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim pDS As New DataSet

        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(pDS, "SaldoFinanceiro")

        Catch
            Call CriaLogRN(Me.GetType().Name & ":MontaDS - Erro.", Err.Description, pSQL)
        End Try

        MontaDS = pDS

    End Function

    ''' <summary>
    ''' Copies the reader's current row into the properties. The reader must already be positioned
    ''' on a row by a successful Read.
    ''' </summary>
    Private Sub AtribuiValor()

        Empresa = CShort(drTabela("Empresa"))
        CodigoConta = CStr(drTabela("Codigo da Conta"))
        CodigoTipoMovimento = CShort(drTabela("Codigo do Tipo de Movimento"))
        Data = CDate(drTabela("Data"))
        Saldo = CDec(drTabela("Saldo"))

    End Sub

    ''' <summary>
    ''' Makes sure a balance row exists for the exact date, creating it when needed, and returns
    ''' True if the row exists or was inserted. The newest row on or before pData decides the
    ''' outcome. The same date means there is nothing to do. An earlier date means a new row that
    ''' carries that row's balance forward. No row, or a failed query, means a new row that starts
    ''' at 0.
    ''' </summary>
    Private Function ExisteCriaSaldoData(ByVal pEmpresa As Short, _
                                         ByVal pCodigoConta As String, _
                                         ByVal pCodigoTipoMovimento As Short, _
                                         ByVal pData As Date) As Boolean

        Dim xCriaSaldo As Boolean = False
        Dim xSaldo As Decimal = 0

        ExisteCriaSaldoData = False

        gSQL = "SELECT Data, Saldo"
        gSQL &= " FROM SaldoFinanceiro"

        gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & "   AND [Codigo da Conta] = " & PreparaTexto(pCodigoConta)
        gSQL = gSQL & "   AND [Codigo do Tipo de Movimento] = " & pCodigoTipoMovimento.ToString
        ' The <= comparison, ORDER BY Data DESC and Top 1 together make the first row read the
        ' newest balance that is not after pData.
        gSQL = gSQL & "   AND Data <= " & PreparaData(pData)

        gSQL &= " ORDER BY Data DESC"

        ' Without reading, Localizar returns False only when the query throws, and that case is
        ' also treated as needing a new row.
        If Me.Localizar(1, False, False, False) Then

            'Verifica se existe como data menor
            If drTabela.Read Then

                ' An equal date means the row already exists, so xCriaSaldo stays False.
                If drTabela("Data") < pData Then
                    xSaldo = CDec(drTabela("Saldo"))
                    xCriaSaldo = True
                End If

            Else
                xCriaSaldo = True
            End If

        Else
            xCriaSaldo = True
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        ' This entry is logged on every call and records whether a row is about to be created.
        Call CriaLogRN(Me.GetType().Name & ":ExisteCriaSaldoData - xCriaSaldo 2." & CStr(xCriaSaldo), "", "")


        If xCriaSaldo Then

            ' The fields are overwritten because Incluir inserts from them, so any values loaded
            ' into this instance before the call are replaced.
            mEmpresa = pEmpresa
            mCodigoConta = pCodigoConta
            mCodigoTipoMovimento = pCodigoTipoMovimento
            mData = pData
            mSaldo = xSaldo

            If Me.Incluir Then
                ExisteCriaSaldoData = True
            End If

        Else
            ExisteCriaSaldoData = True
        End If

    End Function

    ''' <summary>
    ''' Runs gSQL as a reader and, depending on the flags, reads the first row, copies it into the
    ''' properties and closes everything. With pLeRegistro False it returns True as soon as the
    ''' reader opens, and the caller does the reading. With pFecha False, drTabela and cmd stay open
    ''' and the caller must close and dispose them.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, _
                                ByVal pLeRegistro As Boolean, _
                                ByVal pAtribuiValor As Boolean, _
                                ByVal pFecha As Boolean) As Boolean

        Dim pRetorno As Boolean = False
        Dim pTamanhoSQL As Short

        pTamanhoSQL = CShort(Len(gSQL))

        ' Inserts " Top n" right after the first six characters, which assumes gSQL starts with
        ' SELECT. For example, "SELECT Saldo FROM ..." with n = 1 becomes "SELECT Top 1 Saldo FROM
        ' ...". A value of 0 leaves the query unlimited.
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, pTamanhoSQL - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read Then
                    pRetorno = True
                    If pAtribuiValor Then Call AtribuiValor()
                End If
            Else
                pRetorno = True
            End If

        Catch
            Call CriaLogRN(Me.GetType().Name & ":Localizar - Erro", Err.Description, gSQL)
        Finally
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

        Localizar = pRetorno

    End Function

    ''' <summary>
    ''' Builds the full five-column SELECT used by LocalizarCodigo from a WHERE clause and an
    ''' optional ORDER BY. Trim drops the trailing space left when no order is given.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, _
                                Optional ByVal pTipoOrdem As String = "") As String

        PreparaSQL = Trim("SELECT Empresa, [Codigo da Conta], [Codigo do Tipo de Movimento], Data, Saldo" & _
                          " FROM SaldoFinanceiro " & pCondicao & " " & pTipoOrdem)
    End Function

End Class
