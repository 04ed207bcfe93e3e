' Maps rows of the MovimentoRecebimento table to the properties of one object through OleDb, using
' the shared connection gConn and the shared SQL string gSQL. The five-part key of Empresa, Data,
' Periodo, Tipo do Recebimento and Numero do Movimento selects the row for Alterar, Excluir and
' LocalizarCodigo. The first, last, previous and next lookups walk that key's order within one
' company and receipt type. Every Localizar lookup and ProximoRegistro run their query through
' Localizar, which can copy the first row into the properties through AtribuiValor. The command
' and reader live in class fields, so a method that keeps the reader open must close it before the
' next query starts.
Imports System.Data.OleDb

Public Class cMovimentoRecebimento

    ' -------------------------
    ' -----  Propriedades -----
    ' -------------------------
    Private mEmpresa As Int16
    ''' <summary>
    ''' Together with Empresa, Periodo, TipoRecebimento and NumeroMovimento this forms the key that
    ''' the previous and next lookups compare against each row they read.
    ''' </summary>
    Private mData As DateTime
    Private mPeriodo As Int16
    Private mTipoRecebimento As Int16
    ''' <summary>
    ''' Incluir overwrites this with the result of ProximoRegistro, so any value set before
    ''' inserting is replaced; it is Int16 while ProximoRegistro returns Integer, so numbers above
    ''' 32767 cannot be held.
    ''' </summary>
    Private mNumeroMovimento As Int16
    Private mTipoData As String
    ''' <summary>
    ''' The two range dates are the only columns AtribuiValor accepts as null.
    ''' </summary>
    Private mDataInicial As DateTime
    Private mDataFinal As DateTime
    Private mNumeroDocumento As String
    Private mValorRecebido As Decimal
    Private mObservacao As String
    ''' <summary>
    ''' LocalizarRegistroEspecial can find a record by this number in place of NumeroMovimento.
    ''' </summary>
    Private mNumeroMovimentoFinanceiro As Integer
    Private mCodigoCartao As Int16
    Private mQuantidade As Decimal
    Private mValorBruto As Decimal
    Private mValorADM As Decimal
    Private mValorAntecipacao As Decimal
    Private mCodigoCliente As Integer
    Private mJuros As Decimal
    Private mDesconto As Decimal

    Public Property Empresa() As Int16
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Int16)
            mEmpresa = Value
        End Set
    End Property

    Public Property Data() As DateTime
        Get
            Return mData
        End Get
        Set(ByVal Value As DateTime)
            mData = Value
        End Set
    End Property

    Public Property Periodo() As Int16
        Get
            Return mPeriodo
        End Get
        Set(ByVal Value As Int16)
            mPeriodo = Value
        End Set
    End Property

    Public Property TipoRecebimento() As Int16
        Get
            Return mTipoRecebimento
        End Get
        Set(ByVal Value As Int16)
            mTipoRecebimento = Value
        End Set
    End Property

    Public Property NumeroMovimento() As Int16
        Get
            Return mNumeroMovimento
        End Get
        Set(ByVal Value As Int16)
            mNumeroMovimento = Value
        End Set
    End Property

    Public Property TipoData() As String
        Get
            Return mTipoData
        End Get
        Set(ByVal Value As String)
            mTipoData = Value
        End Set
    End Property

    Public Property DataInicial() As DateTime
        Get
            Return mDataInicial
        End Get
        Set(ByVal Value As DateTime)
            mDataInicial = Value
        End Set
    End Property

    Public Property DataFinal() As DateTime
        Get
            Return mDataFinal
        End Get
        Set(ByVal Value As DateTime)
            mDataFinal = Value
        End Set
    End Property

    Public Property NumeroDocumento() As String
        Get
            Return mNumeroDocumento
        End Get
        Set(ByVal Value As String)
            mNumeroDocumento = Value
        End Set
    End Property

    Public Property ValorRecebido() As Decimal
        Get
            Return mValorRecebido
        End Get
        Set(ByVal Value As Decimal)
            mValorRecebido = Value
        End Set
    End Property

    Public Property Observacao() As String
        Get
            Return mObservacao
        End Get
        Set(ByVal Value As String)
            mObservacao = Value
        End Set
    End Property

    Public Property NumeroMovimentoFinanceiro() As Integer
        Get
            Return mNumeroMovimentoFinanceiro
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoFinanceiro = Value
        End Set
    End Property

    Public Property CodigoCartao() As Int16
        Get
            Return mCodigoCartao
        End Get
        Set(ByVal Value As Int16)
            mCodigoCartao = Value
        End Set
    End Property

    Public Property Quantidade() As Decimal
        Get
            Return mQuantidade
        End Get
        Set(ByVal Value As Decimal)
            mQuantidade = Value
        End Set
    End Property

    Public Property ValorBruto() As Decimal
        Get
            Return mValorBruto
        End Get
        Set(ByVal Value As Decimal)
            mValorBruto = Value
        End Set
    End Property

    Public Property ValorADM() As Decimal
        Get
            Return mValorADM
        End Get
        Set(ByVal Value As Decimal)
            mValorADM = Value
        End Set
    End Property

    Public Property ValorAntecipacao() As Decimal
        Get
            Return mValorAntecipacao
        End Get
        Set(ByVal Value As Decimal)
            mValorAntecipacao = Value
        End Set
    End Property

    Public Property CodigoCliente() As Integer
        Get
            Return mCodigoCliente
        End Get
        Set(ByVal Value As Integer)
            mCodigoCliente = Value
        End Set
    End Property

    Public Property Juros() As Decimal
        Get
            Return mJuros
        End Get
        Set(ByVal Value As Decimal)
            mJuros = Value
        End Set
    End Property

    Public Property Desconto() As Decimal
        Get
            Return mDesconto
        End Get
        Set(ByVal Value As Decimal)
            mDesconto = Value
        End Set
    End Property

    ' ---------------------
    ' -----  Objetos  -----
    ' ---------------------
    Dim daTabela As OleDbDataAdapter
    ''' <summary>
    ''' When Localizar is told not to close, this reader stays open on its current row for the
    ''' caller, who must then close it and dispose cmd.
    ''' </summary>
    Dim drTabela As OleDbDataReader
    ''' <summary>
    ''' Replaced by each query; Alterar and Incluir add their text parameters to whichever command
    ''' was created last, so AdicionaTexto must run after the New OleDbCommand line.
    ''' </summary>
    Dim cmd As OleDbCommand

    ' ----------------------
    ' -----  Metodos   -----
    ' ----------------------
    Public Function Alterar(ByVal pEmpresa As Int16, ByVal pData As DateTime, ByVal pPeriodo As Int16, _
                            ByVal pTipoRecebimento As Int16, ByVal pNumeroMovimento As Int16) As Boolean
        ' The SET list takes the new values from the properties, while the WHERE clause uses the
        ' parameters as the old key, so a record's key columns can be changed by passing its
        ' previous key. Returns True only when at least one row was updated; a key matching
        ' nothing returns False with no message, and an exception shows a message box and also
        ' returns False.
        Dim mOK As Boolean = False

        Try
            gSQL = "UPDATE MovimentoRecebimento SET "
            ' In the UPDATE the helpers get mode 2 with the column text first and the value
            ' second, while Incluir calls them with mode 1 and the value first.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlNumero(2, ", Periodo = ", mPeriodo)
            sqlNumero(2, ", [Tipo do Recebimento] = ", mTipoRecebimento)
            sqlNumero(2, ", [Numero do Movimento] = ", mNumeroMovimento)
            ' The three text columns are sent as positional ? parameters rather than written into
            ' the SQL; OleDb fills them strictly in order, so the order of the ? marks here is
            ' Tipo de Data, Numero do Documento, Observacao.
            gSQL &= ", [Tipo de Data] = ?"
            sqlData(2, ", [Data Inicial] = ", mDataInicial)
            sqlData(2, ", [Data Final] = ", mDataFinal)
            gSQL &= ", [Numero do Documento] = ?"
            sqlValor(2, ", [Valor Recebido] = ", mValorRecebido)
            gSQL &= ", Observacao = ?"
            sqlNumero(2, ", [Numero do Movimento Financeiro] = ", mNumeroMovimentoFinanceiro)
            sqlNumero(2, ", [Codigo do Cartao] = ", mCodigoCartao)
            sqlValor(2, ", Quantidade = ", mQuantidade)
            sqlValor(2, ", [Valor Bruto] = ", mValorBruto)
            sqlValor(2, ", [Valor ADM] = ", mValorADM)
            sqlValor(2, ", [Valor Antecipacao] = ", mValorAntecipacao)
            sqlNumero(2, ", [Codigo do Cliente] = ", mCodigoCliente)
            sqlValor(2, ", Juros = ", mJuros)
            sqlValor(2, ", Desconto = ", mDesconto)

            gSQL &= " WHERE Empresa = " & pEmpresa
            gSQL &= "   AND Data = " & PreparaData(pData)
            gSQL &= "   AND Periodo = " & pPeriodo
            gSQL &= "   AND [Tipo do Recebimento] = " & pTipoRecebimento
            gSQL &= "   AND [Numero do Movimento] = " & pNumeroMovimento

            cmd = New OleDbCommand(gSQL, gConn)
            ' Same order as the ? marks in the SET list; swapping two calls would store each text
            ' in the other's column without any error.
            AdicionaTexto(mTipoData)
            AdicionaTexto(mNumeroDocumento)
            AdicionaTexto(mObservacao)
            If cmd.ExecuteNonQuery > 0 Then
                mOK = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Return mOK
    End Function

    Public Function Excluir(ByVal pEmpresa As Int16, ByVal pData As DateTime, ByVal pPeriodo As Int16, _
                            ByVal pTipoRecebimento As Int16, ByVal pNumeroMovimento As Int16) As Boolean
        ' Deletes by the full five-part key; True only if a row was removed, so a missing key
        ' returns False with no message.
        Dim mOK As Boolean = False

        Try
            gSQL = "DELETE FROM MovimentoRecebimento"
            gSQL &= " WHERE Empresa = " & pEmpresa
            gSQL &= "   AND Data = " & PreparaData(pData)
            gSQL &= "   AND Periodo = " & pPeriodo
            gSQL &= "   AND [Tipo do Recebimento] = " & pTipoRecebimento
            gSQL &= "   AND [Numero do Movimento] = " & pNumeroMovimento

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                mOK = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Return mOK
    End Function

    Public Function Incluir() As Boolean
        Dim mOK As Boolean = False

        ' Must run before gSQL is rebuilt below, because ProximoRegistro uses gSQL and cmd for its
        ' own query. The call sits outside the Try, so an exception raised by it propagates to the
        ' caller instead of becoming a False return.
        mNumeroMovimento = ProximoRegistro(mEmpresa, mData)

        Try
            gSQL = "INSERT INTO MovimentoRecebimento ( Empresa, Data, Periodo, [Tipo do Recebimento], [Numero do Movimento], "
            gSQL &= "[Tipo de Data], [Data Inicial], [Data Final], [Numero do Documento], [Valor Recebido], "
            gSQL &= "Observacao, [Numero do Movimento Financeiro], [Codigo do Cartao], Quantidade, [Valor Bruto], "
            gSQL &= "[Valor ADM], [Valor Antecipacao], [Codigo do Cliente], Juros, Desconto ) VALUES ( "
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlNumero(1, mPeriodo, ", ")
            sqlNumero(1, mTipoRecebimento, ", ")
            sqlNumero(1, mNumeroMovimento, ", ")
            ' This and the two other ? marks must match the order of the AdicionaTexto calls after
            ' the command is built.
            gSQL &= "?, "
            sqlData(1, mDataInicial, ", ")
            sqlData(1, mDataFinal, ", ")
            gSQL &= "?, "
            sqlValor(1, mValorRecebido, ", ")
            gSQL &= "?, "
            sqlNumero(1, mNumeroMovimentoFinanceiro, ", ")
            sqlNumero(1, mCodigoCartao, ", ")
            sqlValor(1, mQuantidade, ", ")
            sqlValor(1, mValorBruto, ", ")
            sqlValor(1, mValorADM, ", ")
            sqlValor(1, mValorAntecipacao, ", ")
            sqlNumero(1, mCodigoCliente, ", ")
            sqlValor(1, mJuros, ", ")
            ' The last value carries the closing parenthesis of the VALUES list instead of a comma
            ' separator.
            sqlValor(1, mDesconto, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            AdicionaTexto(mTipoData)
            AdicionaTexto(mNumeroDocumento)
            AdicionaTexto(mObservacao)
            If cmd.ExecuteNonQuery > 0 Then
                mOK = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Return mOK
    End Function

    Public Function LocalizarAnterior() As Boolean
        ' Moves to the record just before the current one in the order Data, Periodo, Numero do
        ' Movimento. The query returns the current row and everything at or before its date,
        ' newest first. The loop skips rows until it meets the current key, and the row read after
        ' that is loaded. Rows on the same date with a later Periodo or number come before the
        ' match and are skipped. If the current record is missing or has nothing before it, the
        ' result is False and the properties stay unchanged.
        Dim mRegistros As Boolean = False
        Dim mOK As Boolean = False
        Dim mSQL As String

        ' Built from the properties, so Empresa, TipoRecebimento and Data must hold the current
        ' record before the call, as must Periodo and NumeroMovimento for the match below.
        mSQL = " WHERE Empresa = " & mEmpresa
        mSQL &= "  AND [Tipo do Recebimento] = " & mTipoRecebimento
        mSQL &= "  AND Data <= " & PreparaData(mData)

        gSQL = PreparaSQL(mSQL, "ORDER BY Data DESC, Periodo DESC, [Numero do Movimento] DESC")

        ' All rows are read, and the reader is left open for the loop.
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                ' Data is compared as an exact DateTime value, so a stored date that differs in
                ' its time part never matches.
                If mRegistros = False Then
                    If drTabela.Item("Data") = mData And _
                       drTabela.Item("Periodo") = mPeriodo And _
                       drTabela.Item("Numero do Movimento") = mNumeroMovimento Then
                        mRegistros = True
                    End If
                Else
                    mOK = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        ' Localizar was told not to close, so the reader and command are released here whether or
        ' not a record was found.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return mOK
    End Function

    Public Function LocalizarCodigo(ByVal pEmpresa As Int16, ByVal pData As DateTime, ByVal pPeriodo As Int16, _
                                    ByVal pTipoRecebimento As Int16, ByVal pNumeroMovimento As Int16) As Boolean
        ' Localizar adds Top 1, reads the row, loads it into the properties and closes the reader,
        ' so nothing stays open; the result is False when no row matches.
        Dim mOK As Boolean = False
        Dim mSQL As String = ""

        mSQL &= " WHERE Empresa = " & pEmpresa
        mSQL &= "   AND Data = " & PreparaData(pData)
        mSQL &= "   AND Periodo = " & pPeriodo
        mSQL &= "   AND [Tipo do Recebimento] = " & pTipoRecebimento
        mSQL &= "   AND [Numero do Movimento] = " & pNumeroMovimento

        gSQL = PreparaSQL(mSQL, "")
        mOK = Localizar(1, True, True, True)

        Return mOK
    End Function

    Public Function LocalizarPrimeiro() As Boolean
        ' Unlike LocalizarUltimo, this reads Empresa and TipoRecebimento from the properties, so
        ' they must be set before the call; the first row in ascending key order is loaded.
        Dim mOK As Boolean = False
        Dim mSQL As String

        mSQL = " WHERE Empresa = " & mEmpresa
        mSQL &= "  AND [Tipo do Recebimento] = " & mTipoRecebimento

        gSQL = PreparaSQL(mSQL, "ORDER BY Data ASC, Periodo ASC, [Numero do Movimento] ASC")
        mOK = Localizar(1, True, True, True)

        Return mOK
    End Function

    Public Function LocalizarProximo() As Boolean
        Dim mRegistros As Boolean = False
        ' The match below also checks Tipo do Recebimento, which the WHERE clause already fixes;
        ' the result is False when the current record is the last one or is not found.
        Dim mOK As Boolean = False
        Dim mSQL As String

        mSQL = " WHERE Empresa = " & mEmpresa
        mSQL &= "  AND [Tipo do Recebimento] = " & mTipoRecebimento
        mSQL &= "  AND Data >= " & PreparaData(mData)

        gSQL = PreparaSQL(mSQL, "ORDER BY Data ASC, Periodo ASC, [Numero do Movimento] ASC")

        ' Same scan as LocalizarAnterior but in ascending order, so the row after the current
        ' one is the next entry.
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If mRegistros = False Then
                    If drTabela.Item("Data") = mData And _
                       drTabela.Item("Periodo") = mPeriodo And _
                       drTabela.Item("Tipo do Recebimento") = mTipoRecebimento And _
                       drTabela.Item("Numero do Movimento") = mNumeroMovimento Then
                        mRegistros = True
                    End If
                Else
                    mOK = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return mOK
    End Function

    Public Function LocalizarRegistroEspecial(ByVal pEmpresa As Int16, ByVal pData As DateTime, ByVal pPeriodo As Int16, _
                                              ByVal pTipoRecebimento As Int16, ByVal pNumeroMovimentoFinanceiro As Integer) As Boolean
        ' Like LocalizarCodigo but matching Numero do Movimento Financeiro in place of Numero do
        ' Movimento; with no ORDER BY, if several rows match, this query does not fix which one
        ' Top 1 returns.
        Dim mOK As Boolean = False
        Dim mSQL As String = ""

        mSQL &= " WHERE Empresa = " & pEmpresa
        mSQL &= "   AND Data = " & PreparaData(pData)
        mSQL &= "   AND Periodo = " & pPeriodo
        mSQL &= "   AND [Tipo do Recebimento] = " & pTipoRecebimento
        mSQL &= "   AND [Numero do Movimento Financeiro] = " & pNumeroMovimentoFinanceiro

        gSQL = PreparaSQL(mSQL, "")
        mOK = Localizar(1, True, True, True)

        Return mOK
    End Function

    Public Function LocalizarUltimo(ByVal pEmpresa As Int16, ByVal pTipoRecebimento As Int16) As Boolean
        ' Descending order with Top 1 makes the first row read the last record of that company and
        ' receipt type. For example, rows dated the 3rd and 5th load the 5th, and among rows on
        ' the same date the highest Periodo, then number, wins.
        Dim mOK As Boolean = False
        Dim mSQL As String

        mSQL = " WHERE Empresa = " & pEmpresa
        mSQL &= "  AND [Tipo do Recebimento] = " & pTipoRecebimento

        gSQL = PreparaSQL(mSQL, "ORDER BY Data DESC, Periodo DESC, [Numero do Movimento] DESC")
        mOK = Localizar(1, True, True, True)

        Return mOK
    End Function

    Function MontaDS(ByVal pSQL As String) As DataSet
        ' Fills a DataSet table named MovimentoRecebimento from any SQL the caller passes. On an
        ' error a message box shows, and because that path returns no value the function returns
        ' Nothing, so callers must check the result before using it.
        Dim ds As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "MovimentoRecebimento")

            Return ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Function

    Public Function ProximoRegistro(ByVal pEmpresa As Int16, ByVal pData As DateTime) As Integer
        ' Starts at 1, so the first movement of a company on a date gets number 1. Otherwise the
        ' result is one more than the highest existing number for that company and date, whatever
        ' the Periodo or receipt type. Example: existing numbers 1, 2 and 5 give 6.
        Dim mProximoRegistro As Integer = 1

        gSQL = ""
        gSQL &= "SELECT [Numero do Movimento]"
        gSQL &= "  FROM MovimentoRecebimento"
        gSQL &= " WHERE Empresa = " & pEmpresa
        gSQL &= "   AND Data = " & PreparaData(pData)
        gSQL &= " ORDER BY [Numero do Movimento] DESC"

        ' Top 1 with the descending order yields the highest number. The row is read but the
        ' reader is left open so its item can be taken, and it is closed below.
        If Localizar(1, True, False, False) Then
            ' The stored value comes back as an Object; adding 1 and applying CInt give an
            ' Integer, which Incluir then narrows into the Int16 NumeroMovimento.
            mProximoRegistro = CInt(drTabela.Item("Numero do Movimento") + 1)
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return mProximoRegistro
    End Function

    '' ------------------------
    '' -----  Rotinas SQL -----
    '' ------------------------
    Private Sub AtribuiValor()
        ' Every column but the two range dates must be non-null and convertible to its
        ' property type, or the assignment throws.
        Empresa = drTabela.Item("Empresa")
        Data = drTabela.Item("Data")
        Periodo = drTabela.Item("Periodo")
        TipoRecebimento = drTabela.Item("Tipo do Recebimento")
        NumeroMovimento = drTabela.Item("Numero do Movimento")
        TipoData = drTabela.Item("Tipo de Data")
        ' A null range date loads the time-only value 00:00:00, so the property is always
        ' overwritten and a date from a previously loaded record cannot remain.
        If IsDBNull(drTabela.Item("Data Inicial")) Then
            DataInicial = "00:00:00"
        Else
            DataInicial = drTabela.Item("Data Inicial")
        End If
        If IsDBNull(drTabela.Item("Data Final")) Then
            DataFinal = "00:00:00"
        Else
            DataFinal = drTabela.Item("Data Final")
        End If
        NumeroDocumento = drTabela.Item("Numero do Documento")
        ValorRecebido = drTabela.Item("Valor Recebido")
        Observacao = drTabela.Item("Observacao")
        NumeroMovimentoFinanceiro = drTabela.Item("Numero do Movimento Financeiro")
        CodigoCartao = drTabela.Item("Codigo do Cartao")
        Quantidade = drTabela.Item("Quantidade")
        ValorBruto = drTabela.Item("Valor Bruto")
        ValorADM = drTabela.Item("Valor ADM")
        ValorAntecipacao = drTabela.Item("Valor Antecipacao")
        CodigoCliente = drTabela.Item("Codigo do Cliente")
        Juros = drTabela.Item("Juros")
        Desconto = drTabela.Item("Desconto")
    End Sub

    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        ' pQtdRegistro above 0 limits the query with Top, and pLeRegistro reads the first row and
        ' makes the result depend on it existing. pAtribuiValor copies that row into the
        ' properties, and pFecha closes the reader and disposes the command. With pLeRegistro
        ' False the result is True once the query runs, even with no rows, and the caller owns
        ' drTabela and cmd.
        Dim mOK As Boolean = False
        Dim mTamanho As Int16 = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Top is spliced in after the first six characters, so gSQL must begin with SELECT.
            ' For example, with pQtdRegistro 1, SELECT Empresa, ... becomes SELECT Top 1 Empresa,
            ' ..., keeping everything from the seventh character on.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, mTamanho - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read Then
                    mOK = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                mOK = True
            End If
        Catch
            ' Any failure, including a query that cannot run, shows this message and leaves the
            ' result False.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' When pFecha is False nothing is closed here, even after an error, and closing is
            ' left to the caller.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

        Return mOK
    End Function

    Private Sub AdicionaTexto(ByVal pValor As String)
        ' OleDb ignores the ? name and binds by position. Nothing is replaced by an empty string,
        ' so a missing text is stored as empty text rather than NULL.
        cmd.Parameters.AddWithValue("?", If(pValor, String.Empty))
    End Sub

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        ' The statement always begins with SELECT, which the Top splicing in Localizar depends on.
        ' The condition must start with WHERE, and Trim drops the trailing space left when no
        ' ORDER BY is given.
        Return Trim("SELECT Empresa, Data, Periodo, [Tipo do Recebimento], [Numero do Movimento], [Tipo de Data], [Data Inicial], [Data Final], [Numero do Documento], [Valor Recebido], Observacao, [Numero do Movimento Financeiro], [Codigo do Cartao], Quantidade, [Valor Bruto], [Valor ADM], [Valor Antecipacao], [Codigo do Cliente], Juros, Desconto FROM MovimentoRecebimento " & pCondicao & " " & pTipoOrdem)
    End Function

End Class
