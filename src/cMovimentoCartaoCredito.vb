Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Holds one card-sale entry from Movimento_Cartao_Credito in private fields. The same class also
''' moves entries between that open table and the settled table Baixa_Cartao_Credito. Every query
''' text passes through the shared gSQL and runs on the shared connection gConn. Because of that,
''' two calls on one instance (or on any code sharing gSQL) must not overlap.
''' </summary>
Public Class cMovimentoCartaoCredito

#Region "Propriedades Privadas"
    ''' <summary>
    ''' Empresa, DataEmissao, Periodo and NumeroLancamento together form the key that every
    ''' single-record WHERE clause in this class filters on.
    ''' </summary>
    Private mEmpresa As Int16
    Private mDataEmissao As DateTime
    Private mPeriodo As String
    Private mTipoMovimento As String
    ''' <summary>
    ''' Int16, so entry numbers handed out by ProximoRegistro must stay within 1..32767 to fit.
    ''' </summary>
    Private mNumeroLancamento As Int16
    Private mCodigoCartao As Int16
    Private mDataVencimento As DateTime
    Private mValor As Decimal
    Private mNumeroCartao As Int16
    Private mNome As String
    Private mNumeroMovimentoCaixa As Int32
    ''' <summary>
    ''' Read as a percentage by BaixaCartao, which computes Valor times this rate divided by 100
    ''' (rate 3 on Valor 200 gives 6.00).
    ''' </summary>
    Private mTaxaAdministrativa As Decimal
    Private mNumeroIlha As Int16
    Private mAutorizacao As String
    Private mNSU As String
#End Region

#Region "Objetos Privados"
    ''' <summary>
    ''' Only MontaDS uses the adapter. The reader and command are shared by the search and settle
    ''' methods: Localizar opens drTabela through cmd, AtribuiValor and the callers read it, and
    ''' each caller closes the reader and disposes the command afterwards.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
#End Region

#Region "Propriedades Publicas"
    ''' <summary>
    ''' The public properties are plain pass-throughs to the fields above. AtribuiValor fills them
    ''' from the current reader row, and Incluir and Alterar read the fields directly.
    ''' </summary>
    Property Empresa() As Int16
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Int16)
            mEmpresa = Value
        End Set
    End Property
    Property DataEmissao() As DateTime
        Get
            DataEmissao = mDataEmissao
        End Get
        Set(ByVal Value As DateTime)
            mDataEmissao = Value
        End Set
    End Property
    Property Periodo() As String
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As String)
            mPeriodo = Value
        End Set
    End Property
    Property TipoMovimento() As String
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As String)
            mTipoMovimento = Value
        End Set
    End Property
    Property NumeroLancamento() As Int16
        Get
            NumeroLancamento = mNumeroLancamento
        End Get
        Set(ByVal Value As Int16)
            mNumeroLancamento = Value
        End Set
    End Property
    Property CodigoCartao() As Int16
        Get
            CodigoCartao = mCodigoCartao
        End Get
        Set(ByVal Value As Int16)
            mCodigoCartao = Value
        End Set
    End Property
    Property DataVencimento() As DateTime
        Get
            DataVencimento = mDataVencimento
        End Get
        Set(ByVal Value As DateTime)
            mDataVencimento = Value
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
    Property NumeroCartao() As Int16
        Get
            NumeroCartao = mNumeroCartao
        End Get
        Set(ByVal Value As Int16)
            mNumeroCartao = Value
        End Set
    End Property
    Property Nome() As String
        Get
            Nome = mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property
    Property NumeroMovimentoCaixa() As Int32
        Get
            NumeroMovimentoCaixa = mNumeroMovimentoCaixa
        End Get
        Set(ByVal Value As Int32)
            mNumeroMovimentoCaixa = Value
        End Set
    End Property
    Property TaxaAdministrativa() As Decimal
        Get
            TaxaAdministrativa = mTaxaAdministrativa
        End Get
        Set(ByVal Value As Decimal)
            mTaxaAdministrativa = Value
        End Set

    End Property
    Property NumeroIlha() As Int16
        Get
            NumeroIlha = mNumeroIlha
        End Get
        Set(ByVal Value As Int16)
            mNumeroIlha = Value
        End Set
    End Property
    Property Autorizacao() As String
        Get
            Autorizacao = mAutorizacao
        End Get
        Set(ByVal Value As String)
            mAutorizacao = Value
        End Set
    End Property
    Property NSU() As String
        Get
            NSU = mNSU
        End Get
        Set(ByVal Value As String)
            mNSU = Value
        End Set
    End Property
#End Region

#Region "Metodos Publicos"
    ''' <summary>
    ''' The SET list is built from the instance fields, while the WHERE clause uses the parameters.
    ''' Passing the old key as parameters after changing the key fields therefore moves the entry to
    ''' the new key in one update.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Int16, ByVal pDataEmissao As DateTime, ByVal pPeriodo As String, ByVal pNumeroLancamento As Int16) As Boolean
        Dim Resposta As Boolean = False
        Try
            ' Each sqlNumero/sqlData/sqlTexto/sqlValor call in mode 2 takes a column prefix and a
            ' value. Together they build the SET list in gSQL, starting from this statement head.
            gSQL = "UPDATE Movimento_Cartao_Credito SET "
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlData(2, ", [Data de Emissao] = ", mDataEmissao)
            sqlTexto(2, ", Periodo = ", mPeriodo)
            sqlTexto(2, ", [Tipo do Movimento] = ", mTipoMovimento)
            sqlNumero(2, ", [Numero do Lancamento] = ", CStr(mNumeroLancamento))
            sqlNumero(2, ", [Codigo do Cartao] = ", CStr(mCodigoCartao))
            sqlData(2, ", [Data do Vencimento] = ", mDataVencimento)
            sqlValor(2, ", Valor = ", mValor)
            sqlNumero(2, ", [Numero do Cartao] = ", CStr(mNumeroCartao))
            sqlTexto(2, ", Nome = ", mNome)
            sqlNumero(2, ", [Numero do Movimento do Caixa] = ", CStr(mNumeroMovimentoCaixa))
            sqlValor(2, ", [Taxa Administrativa] = ", mTaxaAdministrativa)
            sqlNumero(2, ", [Numero da Ilha] = ", CStr(mNumeroIlha))
            sqlTexto(2, ", Autorizacao = ", mAutorizacao)
            sqlTexto(2, ", NSU = ", mNSU)
            ' The key of the row to change comes only from the parameters. For example, Empresa 1,
            ' emission date D, period "M", entry 5 matches exactly that one stored row.
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
            gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
            gSQL = gSQL & " AND [Numero do Lancamento] = " & CStr(pNumeroLancamento)
            cmd = New OleDbCommand(gSQL, gConn)
            ' True only when the database reports at least one updated row. A missing key gives
            ' False without any message, and a database error shows a message box and also returns
            ' False.
            If cmd.ExecuteNonQuery() > 0 Then
                Resposta = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return Resposta
    End Function
    ''' <summary>
    ''' Settles a single open entry. It reads the entry from Movimento_Cartao_Credito, inserts a
    ''' copy into Baixa_Cartao_Credito with the settlement date, rate, amount and cash-movement
    ''' number taken from the parameters, and then deletes the open entry. The antecipation rate and
    ''' value parameters do not take part in the inserted row.
    ''' </summary>
    Public Function BaixaRegistroCartao(ByVal pEmpresa As Int16, ByVal pDataEmissao As DateTime, ByVal pPeriodo As String, ByVal pNumeroLancamento As Int16, ByVal pDataBaixa As DateTime, ByVal pTaxaAdm As Decimal, ByVal pValorAdm As Decimal, ByVal pTaxaAntecipacao As Decimal, ByVal pValorAntecipacao As Decimal, ByVal pNumeroMovimentoBaixa As Int32) As Boolean
        Dim Resposta As Boolean = False
        Dim SQL As String = ""


        Try

            'Localiza Lancamento a ser baixado
            SQL = SQL & " WHERE Empresa = " & CStr(pEmpresa)
            SQL = SQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
            SQL = SQL & " AND Periodo = " & PreparaTexto(pPeriodo)
            SQL = SQL & " AND [Numero do Lancamento] = " & CStr(pNumeroLancamento)
            ' The WHERE text is kept in SQL so that the same filter can be reused for the DELETE
            ' after the insert succeeds. PreparaSQL wraps it in the standard column list for the
            ' lookup.
            gSQL = PreparaSQL(SQL, "")
            ' Localizar(1, True) adds TOP 1 and advances to the first row, so drTabela is
            ' positioned on the entry when this returns True.
            If Localizar(1, True) Then

                ' Insere registro na tabela de baixas
                gSQL = "INSERT INTO Baixa_Cartao_Credito ( Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], [Numero do Lancamento], "
                ' The column order here must match the order of the value calls below. Each sqlXxx
                ' call in mode 1 appends one value plus the separator given as its last argument,
                ' and the last call closes the list with " )".
                gSQL = gSQL & "[Codigo do Cartao], [Data do Vencimento], Valor, [Numero do Cartao], Nome, "
                gSQL = gSQL & "[Data da Baixa], [Taxa Administrativa], [Valor Administrativo], [Numero do Movimento do Caixa], "
                gSQL = gSQL & "[Numero do Movimento do Caixa Baixa], [Numero da Ilha], Autorizacao, NSU ) VALUES ( "
                sqlNumero(1, drTabela("Empresa"), ", ")
                sqlData(1, drTabela("Data de Emissao"), ", ")
                sqlTexto(1, drTabela("Periodo"), ", ")
                sqlTexto(1, drTabela("Tipo do Movimento"), ", ")
                sqlNumero(1, drTabela("Numero do Lancamento"), ", ")
                sqlNumero(1, drTabela("Codigo do Cartao"), ", ")
                sqlData(1, drTabela("Data do Vencimento"), ", ")
                sqlValor(1, drTabela("Valor"), ", ")
                sqlNumero(1, drTabela("Numero do Cartao"), ", ")
                sqlTexto(1, drTabela("Nome"), ", ")
                ' The three values that define the settlement (date, rate and administrative
                ' amount) come from the caller. The rest of the row is copied from the open entry.
                sqlData(1, pDataBaixa, ", ")
                sqlValor(1, pTaxaAdm, ", ")
                sqlValor(1, pValorAdm, ", ")
                sqlNumero(1, drTabela("Numero do Movimento do Caixa"), ", ")
                sqlNumero(1, pNumeroMovimentoBaixa, ", ")
                sqlNumero(1, drTabela("Numero da Ilha"), ", ")
                sqlTexto(1, drTabela("Autorizacao"), ", ")
                sqlTexto(1, drTabela("NSU"), " )")
                ' The reader is closed once all its values have been copied into gSQL, before the
                ' insert command is run.
                drTabela.Close()
                cmd.Dispose()
                cmd = New OleDbCommand(gSQL, gConn)

                ' The open entry is deleted only after the settlement row is stored. The result is
                ' True only when both the insert and the delete report affected rows.
                If cmd.ExecuteNonQuery() > 0 Then
                    ' excluir registro movimento_cartao_credito
                    gSQL = "DELETE FROM Movimento_Cartao_Credito " & SQL
                    cmd = New OleDbCommand(gSQL, gConn)
                    If cmd.ExecuteNonQuery() > 0 Then
                        Resposta = True
                    End If
                End If
            Else
                MessageBox.Show(Err.Description, "Erro: BaixaRegistroCartao: Registro inexistente.", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro Inesperado: BaixaRegistroCartao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try
        Return Resposta
    End Function
    ''' <summary>
    ''' Settles every open entry for a company inside a date range, optionally limited to one card
    ''' code, within a single transaction. For each row it computes the administrative cost, inserts
    ''' the row into Baixa_Cartao_Credito, and then deletes all matching open rows with the same
    ''' filter. An empty range deletes nothing and therefore rolls back and returns False.
    ''' </summary>
    Public Function BaixaCartao(ByVal pEmpresa As Int16, ByVal pDataEmissao As Boolean, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pCodigoCartao As Short, ByVal pDataAntecipacao As Date, ByVal pTaxaAdministrativa As Decimal) As Boolean
        Dim Resposta As Boolean = False
        Dim SQL As String = ""
        Dim LCustoAdm, LCustoAdmAntec As Decimal
        Dim Transacao As OleDbTransaction

        Try

            ' Every insert and the final delete run inside this transaction, so either the whole
            ' batch is moved or nothing is.
            Transacao = gConn.BeginTransaction()

            'Localiza Lancamentos a serem baixados
            SQL = SQL & " WHERE Empresa = " & CStr(pEmpresa)
            ' pDataEmissao selects which date column the inclusive range applies to: emission date
            ' when True, due date when False.
            If pDataEmissao Then
                SQL = SQL & " AND [Data de Emissao] >= " & PreparaData(pDataInicial)
                SQL = SQL & " AND [Data de Emissao] <= " & PreparaData(pDataFinal)
            Else
                SQL = SQL & " AND [Data do Vencimento] >= " & PreparaData(pDataInicial)
                SQL = SQL & " AND [Data do Vencimento] <= " & PreparaData(pDataFinal)
            End If
            ' A card code of 0 or less means all cards.
            If pCodigoCartao > 0 Then
                SQL = SQL & " AND [Codigo do Cartao] = " & CStr(pCodigoCartao)
            End If

            gSQL = PreparaSQL(SQL, "")

            ' The reader stays open on this transaction while the loop issues inserts through new
            ' commands on the same connection and transaction.
            cmd = New OleDbCommand(gSQL, gConn, Transacao)
            drTabela = cmd.ExecuteReader()

            ' Processes the open entries one at a time in the reader's order. The first failed
            ' insert rolls back everything and returns False.
            Do While drTabela.Read()
                Dim AdministrativoAdm As Decimal
                LCustoAdm = drTabela("Taxa Administrativa")

                ' Comparing to "00:00:00" tests for the midnight-only date used throughout this
                ' class to mean no date. Any other value means the settlement is anticipated to
                ' that date.
                If pDataAntecipacao <> "00:00:00" Then
                    ' The number of days between the anticipation date and the entry's due date.
                    ' It is positive when the anticipation comes before the due date, for example
                    ' 10 when anticipating on the 5th an entry due on the 15th.
                    Dim qtdDiasAbatidos As Int16 = DateDiff(DateInterval.Day, pDataAntecipacao, CDate(drTabela("Data do Vencimento")))
                    ' The anticipation charge is pTaxaAdministrativa spread per 30-day month and
                    ' multiplied by the days anticipated. For example, a rate of 1.5 over 10 days
                    ' gives (1.5 / 30) * 10 = 0.5.
                    LCustoAdmAntec = ((pTaxaAdministrativa / 30) * qtdDiasAbatidos)
                    ' Each part is formatted to two decimals (which rounds) and converted back
                    ' before summing. For example, Valor 200 at rate 3 gives 6.00, plus 200 * 0.5
                    ' / 100 = 1.00, for a total of 7.00. Valor 123.45 at rate 2.5 gives 3.08625,
                    ' which rounds to 3.09.
                    AdministrativoAdm = Format(((drTabela("Valor") * LCustoAdm)) / 100, "00000000.00")
                    AdministrativoAdm += Format(((drTabela("Valor") * LCustoAdmAntec)) / 100, "00000000.00")
                Else
                    AdministrativoAdm = Format(((drTabela("Valor") * LCustoAdm)) / 100, "00000000.00")
                End If


                ' Insere registro na tabela de baixas
                gSQL = "INSERT INTO Baixa_Cartao_Credito ( Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], [Numero do Lancamento], "
                gSQL = gSQL & "[Codigo do Cartao], [Data do Vencimento], Valor, [Numero do Cartao], Nome, "
                gSQL = gSQL & "[Data da Baixa], [Taxa Administrativa], [Valor Administrativo], [Numero do Movimento do Caixa], "
                gSQL = gSQL & "[Numero do Movimento do Caixa Baixa], [Numero da Ilha], Autorizacao, NSU ) VALUES ( "
                sqlNumero(1, drTabela("Empresa"), ", ")
                sqlData(1, drTabela("Data de Emissao"), ", ")
                sqlTexto(1, drTabela("Periodo"), ", ")
                sqlTexto(1, drTabela("Tipo do Movimento"), ", ")
                sqlNumero(1, drTabela("Numero do Lancamento"), ", ")
                sqlNumero(1, drTabela("Codigo do Cartao"), ", ")
                sqlData(1, drTabela("Data do Vencimento"), ", ")
                sqlValor(1, drTabela("Valor"), ", ")
                sqlNumero(1, drTabela("Numero do Cartao"), ", ")
                sqlTexto(1, drTabela("Nome"), ", ")
                ' The settlement date is the anticipation date when one was given, otherwise the
                ' entry's own due date.
                If pDataAntecipacao <> "00:00:00" Then
                    sqlData(1, pDataAntecipacao, ", ")
                Else
                    sqlData(1, drTabela("Data do Vencimento"), ", ")
                End If
                ' The stored rate is the entry's own rate. The anticipation charge appears only
                ' inside the administrative amount.
                sqlValor(1, LCustoAdm, ", ")
                sqlValor(1, AdministrativoAdm, ", ")
                sqlNumero(1, drTabela("Numero do Movimento do Caixa"), ", ")
                ' Batch settlements record 0 as the settling cash movement number, unlike
                ' BaixaRegistroCartao, which takes it as a parameter.
                sqlNumero(1, 0, ", ")
                sqlNumero(1, drTabela("Numero da Ilha"), ", ")
                sqlTexto(1, drTabela("Autorizacao"), ", ")
                sqlTexto(1, drTabela("NSU"), " )")
                cmd = New OleDbCommand(gSQL, gConn, Transacao)

                If cmd.ExecuteNonQuery() = 0 Then
                    Transacao.Rollback()
                    Exit Function
                End If
            Loop
            ' excluir registro movimento_cartao_credito
            gSQL = "DELETE FROM Movimento_Cartao_Credito " & SQL
            ' The same WHERE text used to select the rows now removes them from the open table, so
            ' the inserted and deleted sets match as long as nothing else changes the table inside
            ' the transaction.
            cmd = New OleDbCommand(gSQL, gConn, Transacao)
            ' Zero deleted rows, including the case where the range matched nothing, rolls back
            ' and returns False.
            If cmd.ExecuteNonQuery() = 0 Then
                Transacao.Rollback()
                Exit Function
            End If
            Transacao.Commit()
            Resposta = True
        Catch
            Transacao.Rollback()
            MessageBox.Show(Err.Description, "Erro: BaixaCartao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try
        Return Resposta
    End Function
    ''' <summary>
    ''' Reverses BaixaCartao for a range by copying settled rows back into Movimento_Cartao_Credito
    ''' and deleting them from Baixa_Cartao_Credito, all in one transaction. Data da Baixa and Valor
    ''' Administrativo are not carried back. An empty range returns False after rolling back.
    ''' </summary>
    Public Function EstornaCartao(ByVal pEmpresa As Int16, ByVal pDataEmissao As Boolean, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pCodigoCartao As Short) As Boolean
        Dim Resposta As Boolean = False
        Dim SQL As String = ""
        Dim Transacao As OleDbTransaction


        Try

            Transacao = gConn.BeginTransaction()

            'Localiza Lancamentos a serem estornados
            gSQL = ""
            ' The join with Cartao_Credito limits the reversal to settled rows whose card code
            ' exists in that table. The unqualified column names rely on appearing only in
            ' Baixa_Cartao_Credito, apart from Nome, which is qualified explicitly.
            gSQL = gSQL & "SELECT Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], [Numero do Lancamento],"
            gSQL = gSQL & "       [Codigo do Cartao], [Data do Vencimento], Valor, [Numero do Cartao], Baixa_Cartao_Credito.Nome,"
            gSQL = gSQL & "       [Data da Baixa], [Taxa Administrativa], [Valor Administrativo],"
            gSQL = gSQL & "       [Numero do Movimento do Caixa], Cartao_Credito.[Taxa de Custo], [Numero da Ilha],"
            gSQL = gSQL & "       Autorizacao, NSU"
            gSQL = gSQL & "  FROM Baixa_Cartao_Credito, Cartao_Credito"

            SQL = SQL & " WHERE Empresa = " & CStr(pEmpresa)
            If pDataEmissao Then
                SQL = SQL & " AND [Data de Emissao] >= " & PreparaData(pDataInicial)
                SQL = SQL & " AND [Data de Emissao] <= " & PreparaData(pDataFinal)
            Else
                SQL = SQL & " AND [Data do Vencimento] >= " & PreparaData(pDataInicial)
                SQL = SQL & " AND [Data do Vencimento] <= " & PreparaData(pDataFinal)
            End If
            If pCodigoCartao > 0 Then
                SQL = SQL & " AND [Codigo do Cartao] = " & CStr(pCodigoCartao)
            End If

            ' The filter is kept separately in SQL so the later DELETE can reuse it without the
            ' join condition appended here.
            gSQL = gSQL & SQL
            gSQL = gSQL & " AND Baixa_Cartao_Credito.[Codigo do Cartao] = Cartao_Credito.Codigo"

            cmd = New OleDbCommand(gSQL, gConn, Transacao)
            drTabela = cmd.ExecuteReader()

            ' Each settled row becomes an open row again with its original key and rate. The first
            ' failed insert rolls back the whole reversal.
            Do While drTabela.Read()

                ' Insere registro na tabela Movimento_Cartao_Credito
                gSQL = "INSERT INTO Movimento_Cartao_Credito ( Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], [Numero do Lancamento], "
                gSQL = gSQL & "[Codigo do Cartao], [Data do Vencimento], Valor, [Numero do Cartao], Nome, "
                gSQL = gSQL & "[Numero do Movimento do Caixa], [Taxa Administrativa], [Numero da Ilha], Autorizacao, NSU ) VALUES ( "
                sqlNumero(1, drTabela("Empresa"), ", ")
                sqlData(1, drTabela("Data de Emissao"), ", ")
                sqlTexto(1, drTabela("Periodo"), ", ")
                sqlTexto(1, drTabela("Tipo do Movimento"), ", ")
                sqlNumero(1, drTabela("Numero do Lancamento"), ", ")
                sqlNumero(1, drTabela("Codigo do Cartao"), ", ")
                sqlData(1, drTabela("Data do Vencimento"), ", ")
                sqlValor(1, drTabela("Valor"), ", ")
                sqlNumero(1, drTabela("Numero do Cartao"), ", ")
                sqlTexto(1, drTabela("Nome"), ", ")
                sqlNumero(1, drTabela("Numero do Movimento do Caixa"), ", ")
                sqlValor(1, drTabela("Taxa Administrativa"), ", ")
                sqlNumero(1, drTabela("Numero da Ilha"), ", ")
                sqlTexto(1, drTabela("Autorizacao"), ", ")
                sqlTexto(1, drTabela("NSU"), " )")
                cmd = New OleDbCommand(gSQL, gConn, Transacao)

                If cmd.ExecuteNonQuery() = 0 Then
                    Transacao.Rollback()
                    Exit Function
                End If
            Loop
            ' excluir registro tabela Baixa_Cartao_Credito
            gSQL = "DELETE FROM Baixa_Cartao_Credito " & SQL
            ' The DELETE uses only the date and card filter, without the join. It can therefore
            ' remove settled rows whose card code has no match in Cartao_Credito, even though
            ' those rows were not copied back above.
            cmd = New OleDbCommand(gSQL, gConn, Transacao)
            ' Zero deleted rows rolls back and returns False, matching BaixaCartao.
            If cmd.ExecuteNonQuery() = 0 Then
                Transacao.Rollback()
                Exit Function
            End If
            Transacao.Commit()
            Resposta = True
        Catch
            Transacao.Rollback()
            MessageBox.Show(Err.Description, "Erro: ExtornaCartao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try
        Return Resposta
    End Function
    ''' <summary>
    ''' Reverses a single settled entry without a transaction. It inserts the settled row back into
    ''' the open table and then deletes it from Baixa_Cartao_Credito. The result is True only when
    ''' both steps affect a row.
    ''' </summary>
    Public Function EstornaRegistroCartao(ByVal pEmpresa As Int16, ByVal pDataEmissao As DateTime, ByVal pPeriodo As String, ByVal pNumeroLancamento As Int16) As Boolean
        Dim Resposta As Boolean = False
        Dim SQL As String = ""


        Try
            'Localiza Lancamento a ser baixado
            SQL = SQL & " WHERE Empresa = " & CStr(pEmpresa)
            SQL = SQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
            SQL = SQL & " AND Periodo = " & PreparaTexto(pPeriodo)
            SQL = SQL & " AND [Numero do Lancamento] = " & CStr(pNumeroLancamento)
            ' The SELECT is written out in full here because PreparaSQL always targets
            ' Movimento_Cartao_Credito.
            gSQL = ""
            gSQL = gSQL & "SELECT Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], [Numero do Lancamento],"
            gSQL = gSQL & "       [Codigo do Cartao], [Data do Vencimento], Valor, [Numero do Cartao], Nome,"
            gSQL = gSQL & "       [Data da Baixa], [Taxa Administrativa], [Valor Administrativo],"
            gSQL = gSQL & "       [Numero do Movimento do Caixa], [Numero da Ilha], Autorizacao, NSU"
            gSQL = gSQL & "  FROM Baixa_Cartao_Credito"

            gSQL = gSQL & SQL
            ' Localizar adds TOP 1 after the leading SELECT and positions the reader on the
            ' settled row if it exists.
            If Localizar(1, True) Then

                ' Insere registro na tabela Movimento_Cartao_Credito
                gSQL = "INSERT INTO Movimento_Cartao_Credito ( Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], "
                gSQL = gSQL & "[Numero do Lancamento], [Codigo do Cartao], [Data do Vencimento], Valor, [Numero do Cartao], "
                gSQL = gSQL & "Nome, [Numero do Movimento do Caixa], [Taxa Administrativa], [Numero da Ilha], "
                gSQL = gSQL & "Autorizacao, NSU ) VALUES ( "
                sqlNumero(1, drTabela("Empresa"), ", ")
                sqlData(1, drTabela("Data de Emissao"), ", ")
                sqlTexto(1, drTabela("Periodo"), ", ")
                sqlTexto(1, drTabela("Tipo do Movimento"), ", ")
                sqlNumero(1, drTabela("Numero do Lancamento"), ", ")
                sqlNumero(1, drTabela("Codigo do Cartao"), ", ")
                sqlData(1, drTabela("Data do Vencimento"), ", ")
                sqlValor(1, drTabela("Valor"), ", ")
                sqlNumero(1, drTabela("Numero do Cartao"), ", ")
                sqlTexto(1, drTabela("Nome"), ", ")
                sqlNumero(1, drTabela("Numero do Movimento do Caixa"), ", ")
                sqlValor(1, drTabela("Taxa Administrativa"), ", ")
                sqlNumero(1, drTabela("Numero da Ilha"), ", ")
                sqlTexto(1, drTabela("Autorizacao"), ", ")
                sqlTexto(1, drTabela("NSU"), " )")
                drTabela.Close()
                cmd.Dispose()
                cmd = New OleDbCommand(gSQL, gConn)

                ' The settled row is deleted only after the insert reports a stored row. Both use
                ' the same key filter.
                If cmd.ExecuteNonQuery() > 0 Then
                    ' excluir registro Baixa_Cartao_Credito
                    gSQL = "DELETE FROM Baixa_Cartao_Credito " & SQL
                    cmd = New OleDbCommand(gSQL, gConn)
                    If cmd.ExecuteNonQuery() > 0 Then
                        Resposta = True
                    End If
                End If
            Else
                MessageBox.Show(Err.Description, "Erro: EstornaRegistroCartao: Registro inexistente.", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro Inesperado: EstornaRegistroCartao", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try
        Return Resposta
    End Function
    ''' <summary>
    ''' Deletes one open entry by its full key. The result is False when no row matched or when the
    ''' delete raised an error, which is also shown in a message box.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Int16, ByVal pDataEmissao As DateTime, ByVal pPeriodo As String, ByVal pNumeroLancamento As Int16) As Boolean
        Dim Resposta As Boolean = False
        Try
            gSQL = "DELETE FROM Movimento_Cartao_Credito"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
            gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
            gSQL = gSQL & " AND [Numero do Lancamento] = " & CStr(pNumeroLancamento)
            cmd = New OleDbCommand(gSQL, gConn)
            ' More than zero affected rows counts as success.
            If cmd.ExecuteNonQuery() > 0 Then
                Resposta = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return Resposta
    End Function
    ''' <summary>
    ''' Inserts the instance as a new open entry. The entry number is always replaced by the next
    ''' free number for the same company, emission date and period, so any value set beforehand is
    ''' ignored.
    ''' </summary>
    Public Function Incluir() As Boolean
        Dim Resposta As Boolean = False
        Try
            ' ProximoRegistro overwrites gSQL and the shared reader, so it must run before the
            ' INSERT text is built.
            mNumeroLancamento = ProximoRegistro()
            gSQL = "INSERT INTO Movimento_Cartao_Credito ( Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], "
            gSQL = gSQL & "[Numero do Lancamento], [Codigo do Cartao], [Data do Vencimento], Valor, [Numero do Cartao], "
            gSQL = gSQL & "Nome, [Numero do Movimento do Caixa], [Taxa Administrativa], [Numero da Ilha], "
            gSQL = gSQL & "Autorizacao, NSU ) VALUES ( "
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mDataEmissao, ", ")
            sqlTexto(1, mPeriodo, ", ")
            sqlTexto(1, mTipoMovimento, ", ")
            sqlNumero(1, mNumeroLancamento, ", ")
            sqlNumero(1, mCodigoCartao, ", ")
            sqlData(1, mDataVencimento, ", ")
            sqlValor(1, mValor, ", ")
            sqlNumero(1, mNumeroCartao, ", ")
            sqlTexto(1, mNome, ", ")
            sqlNumero(1, mNumeroMovimentoCaixa, ", ")
            sqlValor(1, mTaxaAdministrativa, ", ")
            sqlNumero(1, mNumeroIlha, ", ")
            sqlTexto(1, mAutorizacao, ", ")
            sqlTexto(1, mNSU, " )")
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Resposta = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return Resposta
    End Function
    ''' <summary>
    ''' Steps back to the entry that precedes the current one in the order emission date, period,
    ''' entry number. On success the instance is loaded with that entry.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim Resposta As Boolean = False
        Dim SQL As String
        Dim PrimeiroRegistro As Boolean = False

        ' Only rows on or before the current emission date are read, newest first, so the current
        ' entry appears in the list before the one that precedes it.
        SQL = " WHERE Empresa = " & CStr(mEmpresa)
        SQL = SQL & " AND [Data de Emissao] <= " & PreparaData(mDataEmissao)
        gSQL = PreparaSQL(SQL, "ORDER BY [Data de Emissao] DESC, Periodo DESC, [Numero do Lancamento] DESC")
        ' Localizar(0, False) opens the reader without TOP and without reading, leaving the loop
        ' to walk every row.
        If Localizar(0, False) Then
            Do While drTabela.Read()
                ' Rows are skipped until the current key is found. For example, in the order
                ' (D2,B,3), (D2,B,2), (D1,A,9) with the current entry (D2,B,2), the next row read,
                ' (D1,A,9), is the answer.
                If Not PrimeiroRegistro Then
                    If drTabela("Data de Emissao") = mDataEmissao And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("Numero do Lancamento") = mNumeroLancamento Then
                        PrimeiroRegistro = True
                    End If
                Else
                    ' The reader now sits on the neighbouring row, which AtribuiValor reads. If
                    ' the current entry is the last row or is never found, the result is False and
                    ' the instance stays unchanged.
                    Resposta = True
                    Exit Do
                End If
            Loop
        End If
        If Resposta Then
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Loads the entry with the given key into the instance. Returns False and leaves the fields
    ''' untouched when no row matches.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Int16, ByVal pDataEmissao As DateTime, ByVal pPeriodo As String, ByVal pNumeroLancamento As Int16) As Boolean
        Dim Resposta As Boolean = False
        Dim SQL As String

        SQL = " WHERE Empresa = " & CStr(pEmpresa)
        SQL = SQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        SQL = SQL & " AND Periodo = " & PreparaTexto(pPeriodo)
        SQL = SQL & " AND [Numero do Lancamento] = " & CStr(pNumeroLancamento)
        gSQL = PreparaSQL(SQL, "")
        If Localizar(1, True) Then
            Resposta = True
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Returns the earliest emission or due date among open entries for a company, optionally for
    ''' one card code (0 or less means all cards).
    ''' </summary>
    Public Function LocalizarPrimeiraData(ByVal pEmpresa As Int16, ByVal pCodigoCartao As Short, ByVal pDataEmissao As Boolean) As Date
        ' The midnight-only date is returned unchanged when no open entry matches. It is the same
        ' no-date value that BaixaCartao tests against.
        Dim Resposta As Date = "00:00:00"
        gSQL = "SELECT "
        If pDataEmissao Then
            gSQL = gSQL & "[Data de Emissao] AS Data"
        Else
            gSQL = gSQL & "[Data do Vencimento] AS Data"
        End If
        gSQL = gSQL & "  FROM Movimento_Cartao_Credito"
        gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
        If pCodigoCartao > 0 Then
            gSQL = gSQL & "   AND [Codigo do Cartao] = " & CStr(pCodigoCartao)
        End If
        If pDataEmissao Then
            gSQL = gSQL & " ORDER BY [Data de Emissao] ASC"
        Else
            gSQL = gSQL & " ORDER BY [Data do Vencimento] ASC"
        End If
        ' The ascending ORDER BY plus the TOP 1 added by Localizar leave the reader on the
        ' smallest date.
        If Localizar(1, True) Then
            Resposta = CDate(drTabela("Data"))
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Loads the first entry of the instance's company in the order emission date, period, entry
    ''' number. Only mEmpresa needs to be set beforehand.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim Resposta As Boolean = False
        Dim SQL As String

        SQL = " WHERE Empresa = " & CStr(mEmpresa)

        gSQL = PreparaSQL(SQL, "ORDER BY [Data de Emissao] ASC, Periodo ASC, [Numero do Lancamento] ASC")
        If Localizar(1, True) Then
            Resposta = True
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Mirror of LocalizarAnterior. It reads rows on or after the current emission date in
    ''' ascending order, skips until the current key, and loads the row after it.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim Resposta As Boolean = False
        Dim SQL As String
        Dim PrimeiroRegistro As Boolean = False

        SQL = " WHERE Empresa = " & CStr(mEmpresa)
        ' Starting at the current date with >= ensures the current entry itself is in the list,
        ' which the scan needs in order to find its successor.
        SQL = SQL & " AND [Data de Emissao] >= " & PreparaData(mDataEmissao)
        gSQL = PreparaSQL(SQL, "ORDER BY [Data de Emissao] ASC, Periodo ASC, [Numero do Lancamento] ASC")
        If Localizar(0, False) Then
            Do While drTabela.Read()
                If Not PrimeiroRegistro Then
                    If drTabela("Data de Emissao") = mDataEmissao And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("Numero do Lancamento") = mNumeroLancamento Then
                        PrimeiroRegistro = True
                    End If
                Else
                    Resposta = True
                    Exit Do
                End If
            Loop
        End If
        If Resposta Then
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Same as LocalizarPrimeiraData but with descending order, so it returns the latest date, or
    ''' the midnight-only no-date value when nothing matches.
    ''' </summary>
    Public Function LocalizarUltimaData(ByVal pEmpresa As Int16, ByVal pCodigoCartao As Short, ByVal pDataEmissao As Boolean) As Date
        Dim Resposta As Date = "00:00:00"
        gSQL = "SELECT "
        If pDataEmissao Then
            gSQL = gSQL & "[Data de Emissao] AS Data"
        Else
            gSQL = gSQL & "[Data do Vencimento] AS Data"
        End If
        gSQL = gSQL & "  FROM Movimento_Cartao_Credito"
        gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
        If pCodigoCartao > 0 Then
            gSQL = gSQL & "   AND [Codigo do Cartao] = " & CStr(pCodigoCartao)
        End If
        If pDataEmissao Then
            gSQL = gSQL & " ORDER BY [Data de Emissao] DESC"
        Else
            gSQL = gSQL & " ORDER BY [Data do Vencimento] DESC"
        End If
        If Localizar(1, True) Then
            Resposta = CDate(drTabela("Data"))
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Loads the newest entry for the given company. Unlike LocalizarPrimeiro, it takes the company
    ''' as a parameter rather than from mEmpresa.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Int16) As Boolean
        Dim Resposta As Boolean = False
        Dim SQL As String

        SQL = " WHERE Empresa = " & CStr(pEmpresa)

        gSQL = PreparaSQL(SQL, "ORDER BY [Data de Emissao] DESC, Periodo DESC, [Numero do Lancamento] DESC")
        If Localizar(1, True) Then
            Resposta = True
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Gives the next entry number for the instance's company, emission date and period: the
    ''' highest existing number plus 1, or 1 when that combination has no entries yet.
    ''' </summary>
    Public Function ProximoRegistro() As Int32
        Dim Resposta As Int32 = 1

        gSQL = ""
        gSQL = gSQL & "SELECT [Numero do Lancamento]"
        gSQL = gSQL & "  FROM Movimento_Cartao_Credito"
        gSQL = gSQL & " WHERE Empresa = " & CStr(mEmpresa)
        gSQL = gSQL & "   AND [Data de Emissao] = " & PreparaData(mDataEmissao)
        gSQL = gSQL & "   AND Periodo = " & PreparaTexto(mPeriodo)
        ' Descending order with TOP 1 puts the highest number in the reader. For example, if
        ' entries 1, 2 and 7 exist, the result is 8.
        gSQL = gSQL & " ORDER BY [Numero do Lancamento] DESC"
        If Localizar(1, True) Then
            Resposta = CInt(drTabela("Numero do Lancamento") + 1)
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Sums the administrative amounts of settled rows whose settlement date lies in the inclusive
    ''' range. Returns 0 when no rows match, because SUM then yields NULL.
    ''' </summary>
    Public Function TotalAdministrativoBaixado(ByVal pEmpresa As Int16, ByVal pDataInicial As Date, ByVal pDataFinal As Date) As Decimal
        Dim Resposta As Decimal = 0
        gSQL = "SELECT SUM([Valor Administrativo]) as Total FROM Baixa_Cartao_Credito"
        gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & " AND [Data da Baixa] >= " & PreparaData(pDataInicial)
        gSQL = gSQL & " AND [Data da Baixa] <= " & PreparaData(pDataFinal)
        If Localizar(0, True) Then
            ' An aggregate always returns one row, so Localizar(0, True) succeeds even with no
            ' matches, and the Total can then be DBNull.
            If Not IsDBNull(drTabela("Total")) Then
                Resposta = CDec(drTabela("Total"))
            End If
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Sums Valor over a date range, optionally for one card code (0 or less means all cards).
    ''' pNaoBaixado chooses the open table or the settled table, and pDataEmissao chooses which date
    ''' column the range applies to.
    ''' </summary>
    Public Function TotalEntreDatas(ByVal pEmpresa As Int16, ByVal pDataEmissao As Boolean, ByVal pNaoBaixado As Boolean, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pCodigoCartao As Short) As Decimal
        Dim Resposta As Decimal = 0
        gSQL = "SELECT SUM(Valor) as Total FROM "
        ' True reads open entries and False reads settled entries. Both tables share the column
        ' names used in the filter.
        If pNaoBaixado Then
            gSQL = gSQL & " Movimento_Cartao_Credito"
        Else
            gSQL = gSQL & " Baixa_Cartao_Credito"
        End If
        gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
        If pDataEmissao Then
            gSQL = gSQL & " AND [Data de Emissao] >= " & PreparaData(pDataInicial)
            gSQL = gSQL & " AND [Data de Emissao] <= " & PreparaData(pDataFinal)
        Else
            gSQL = gSQL & " AND [Data do Vencimento] >= " & PreparaData(pDataInicial)
            gSQL = gSQL & " AND [Data do Vencimento] <= " & PreparaData(pDataFinal)
        End If
        If pCodigoCartao > 0 Then
            gSQL = gSQL & " AND [Codigo do Cartao] = " & CStr(pCodigoCartao)
        End If
        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("Total")) Then
                Resposta = CDec(drTabela("Total"))
            End If
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Sums Valor of open entries matching an exact emission date, period, movement type and card
    ''' code. Returns 0 when nothing matches.
    ''' </summary>
    Public Function TotalPeriodo(ByVal pEmpresa As Int16, ByVal pDataEmissao As Date, ByVal pPeriodo As String, ByVal pTipoMovimento As String, ByVal pCodigoCartao As Short) As Decimal
        Dim Resposta As Decimal = 0
        gSQL = "SELECT SUM(Valor) as Total FROM Movimento_Cartao_Credito"
        gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
        gSQL = gSQL & " AND [Tipo do Movimento] = " & PreparaTexto(pTipoMovimento)
        ' Unlike the range totals, this filter is always applied, so a card code of 0 matches only
        ' rows stored with code 0.
        gSQL = gSQL & " AND [Codigo do Cartao] = " & CStr(pCodigoCartao)
        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("Total")) Then
                Resposta = CDec(drTabela("Total"))
            End If
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resposta
    End Function
    ''' <summary>
    ''' Fills a DataSet from any SELECT text, under the table name Movimento_Cartao_Credito. On an
    ''' error the message is shown and the function returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As Data.DataSet
        Dim Tabela As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            ' The table name given here is the one callers must use to reach the rows in the
            ' returned DataSet.
            daTabela.Fill(Tabela, "Movimento_Cartao_Credito")
            Return Tabela
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            daTabela.Dispose()
            Tabela.Dispose()
        End Try
    End Function
#End Region

#Region "Metodos Privados"
    ''' <summary>
    ''' Copies the reader's current row into the properties. A null due date becomes the
    ''' midnight-only no-date value, and a null Autorizacao or NSU becomes an empty string.
    ''' </summary>
    Private Sub AtribuiValor()
        Try
            Me.Empresa = drTabela("Empresa")
            Me.DataEmissao = drTabela("Data de Emissao")
            Me.Periodo = drTabela("Periodo")
            Me.TipoMovimento = drTabela("Tipo do Movimento")
            Me.NumeroLancamento = drTabela("Numero do Lancamento")
            Me.CodigoCartao = drTabela("Codigo do Cartao")
            ' Only these three columns are checked for null. A null in any other column raises an
            ' error that the empty Catch swallows, so the properties after it keep their previous
            ' values.
            If IsDBNull(drTabela("Data do Vencimento")) Then
                Me.DataVencimento = "00:00:00"
            Else
                Me.DataVencimento = drTabela("Data do Vencimento")
            End If
            Me.Valor = drTabela("Valor")
            Me.NumeroCartao = drTabela("Numero do Cartao")
            Me.Nome = drTabela("Nome")
            Me.NumeroMovimentoCaixa = drTabela("Numero do Movimento do Caixa")
            Me.TaxaAdministrativa = drTabela("Taxa Administrativa")
            Me.NumeroIlha = drTabela("Numero da Ilha")
            If IsDBNull(drTabela("Autorizacao")) Then
                Me.Autorizacao = ""
            Else
                Me.Autorizacao = drTabela("Autorizacao")
            End If
            If IsDBNull(drTabela("NSU")) Then
                Me.NSU = ""
            Else
                Me.NSU = drTabela("NSU")
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs gSQL as a reader into drTabela. A positive pQtdRegistro limits the rows with TOP.
    ''' pLeRegistro True advances to the first row and reports whether one existed, while False
    ''' reports success as soon as the reader is open.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean) As Boolean
        Dim Resposta As Boolean = False

        ' The length is held in an Int16, so the statement text must stay within that range.
        Dim Tamanho As Int16 = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Inserts TOP right after the first six characters, so gSQL must begin with SELECT.
            ' For example, "SELECT Empresa FROM T" with 1 becomes "SELECT TOP 1 Empresa FROM T".
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(pQtdRegistro) & Mid(gSQL, 7, Tamanho - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            ' When False, the caller's own Read loop starts at the first row. An empty result
            ' still returns True in that case.
            If pLeRegistro Then
                If drTabela.Read() Then
                    Resposta = True
                End If
            Else
                Resposta = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Resposta
    End Function
    ''' <summary>
    ''' Entry point used by every search method. It returns False when the query failed or, in read
    ''' mode, when no row was found.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean) As Boolean
        Dim Resposta As Boolean = False

        If AtualizaRecordset(pQtdRegistro, pLeRegistro) Then
            Resposta = True
        End If
        Return Resposta
    End Function
    ''' <summary>
    ''' Builds the standard SELECT of all fifteen Movimento_Cartao_Credito columns followed by the
    ''' given WHERE text and ORDER BY text. The fixed SELECT prefix is what lets AtualizaRecordset
    ''' insert TOP.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim Resposta As String


        ' Trim drops the trailing space left when the order text is empty. Callers supply
        ' pCondicao starting with " WHERE".
        Resposta = Trim("SELECT Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], [Numero do Lancamento], [Codigo do Cartao], " & _
                        "[Data do Vencimento], Valor, [Numero do Cartao], Nome, [Numero do Movimento do Caixa], [Taxa Administrativa], " & _
                        "[Numero da Ilha], Autorizacao, NSU FROM Movimento_Cartao_Credito " & _
                        pCondicao & " " & _
                        pTipoOrdem)
        Return Resposta
    End Function
#End Region

End Class
