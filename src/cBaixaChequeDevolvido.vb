#Region " Imports "
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility.VB6
#End Region

''' <summary>
''' Holds one row of the Baixa_Cheque_Devolvido table in private fields exposed as properties. It
''' reads, navigates, inserts, updates and deletes rows of that table by building SQL text in gSQL
''' and running it on gConn. Lookups load the row they find into these fields through AtribuiValor,
''' replacing whatever the caller had set.
''' </summary>
Public Class cBaixaChequeDevolvido

#Region " Variaveis Internas da Classe "
    ''' <summary>
    ''' One field per table column. Empresa, DataEmissao, NumeroConta and NumeroCheque together act
    ''' as the row key in every lookup, update and delete by key. DataEmissao, Periodo,
    ''' TipoMovimento and OrdemDigitacao set the browse order used by the navigation methods.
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
    Private mRecebidoPor As String
    Private mDataPagamento As Date
    Private mValorPago As Decimal
    Private mSituacao As Short

    ''' <summary>
    ''' Used only by MontaDS to fill a DataSet.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Shared reader. AtualizaRecordset opens it, and the calling method reads from it and then
    ''' closes it. It must stay open until AtribuiValor has copied the row.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    ''' <summary>
    ''' Shared command, recreated for each statement and disposed by the method that ran it.
    ''' </summary>
    Private cmd As OleDbCommand
#End Region  'Fim das Variaveis Internas da Classe

#Region " Propriedades da Classe "
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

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

    Public Property RecebidoPor() As String
        Get
            RecebidoPor = mRecebidoPor
        End Get
        Set(ByVal Value As String)
            mRecebidoPor = Value
        End Set
    End Property

    Public Property DataPagamento() As Date
        Get
            DataPagamento = mDataPagamento
        End Get
        Set(ByVal Value As Date)
            mDataPagamento = Value
        End Set
    End Property

    Public Property ValorPago() As Decimal
        Get
            ValorPago = mValorPago
        End Get
        Set(ByVal Value As Decimal)
            mValorPago = Value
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
#End Region  'Fim das Propriedades da Classe

#Region " Metodos da Classe "
    ''' <summary>
    ''' Searches for a row by its full key (company, emission date, account, cheque). It returns
    ''' True only when such a row exists, and in that case it also loads the row into the
    ''' properties. It runs the same query as LocalizarRegistro.
    ''' </summary>
    Public Function ExisteRegistro(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, _
                                   ByVal nNumeroConta As String, ByVal nNumeroCheque As String) As Boolean
        ExisteRegistro = False
        Dim xCondicao As String
        xCondicao = " WHERE Empresa = " & CStr(nEmpresa)
        xCondicao = xCondicao & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
        xCondicao = xCondicao & " AND [Numero da Conta] = " & PreparaTexto(nNumeroConta)
        xCondicao = xCondicao & " AND [Numero do Cheque] = " & PreparaTexto(nNumeroCheque)
        Dim xTipoOrdem As String = ""
        gSQL = PreparaSQL(xCondicao, xTipoOrdem)
        ' TOP 1 plus an immediate Read, so True means a row is on the reader.
        If Localizar(1, True) Then
            ExisteRegistro = True
            AtribuiValor()
        End If
        'Fechando as conexões....
        If drTabela IsNot Nothing Then drTabela.Close()
        ' The reader is closed before the command is disposed, on both the found and the not-found
        ' path.
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Same key search as ExisteRegistro. On success the matching row is copied into the fields; on
    ''' failure the fields keep their previous values.
    ''' </summary>
    Public Function LocalizarRegistro(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, _
                                      ByVal nNumeroConta As String, ByVal nNumeroCheque As String) As Boolean
        LocalizarRegistro = False
        Dim xCondicao As String
        xCondicao = " WHERE Empresa = " & CStr(nEmpresa)
        xCondicao = xCondicao & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
        xCondicao = xCondicao & " AND [Numero da Conta] = " & PreparaTexto(nNumeroConta)
        xCondicao = xCondicao & " AND [Numero do Cheque] = " & PreparaTexto(nNumeroCheque)
        Dim xTipoOrdem As String = ""
        gSQL = PreparaSQL(xCondicao, xTipoOrdem)
        If Localizar(1, True) Then
            LocalizarRegistro = True
            AtribuiValor()
        End If
        'Fechando as conexões....
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Returns the highest Ordem da Digitacao for one company, emission date, period and movement
    ''' type, or 0 when no row matches. For example, existing orders 1, 2 and 5 give 5. As a side
    ''' effect, the row holding that order is loaded into the properties.
    ''' </summary>
    Public Function LocalizarOrdemDigitacao(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, _
                                            ByVal nPeriodo As String, ByVal nTipoMovimento As String) As Short
        LocalizarOrdemDigitacao = 0
        Dim xCondicao As String
        xCondicao = " WHERE Empresa = " & CStr(nEmpresa)
        xCondicao = xCondicao & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
        xCondicao = xCondicao & " AND Periodo = " & PreparaTexto(nPeriodo)
        xCondicao = xCondicao & " AND [Tipo do Movimento] = " & PreparaTexto(nTipoMovimento)
        Dim xTipoOrdem As String
        ' Sorting the order column DESC and taking TOP 1 is what yields the maximum value.
        xTipoOrdem = " ORDER BY Empresa, [Data de Emissao], Periodo, [Tipo do Movimento],"
        xTipoOrdem = xTipoOrdem & " [Ordem da Digitacao] DESC"
        gSQL = PreparaSQL(xCondicao, xTipoOrdem)
        If Localizar(1, True) Then
            ' The value is read before AtribuiValor and before the reader is closed, while the row
            ' is still current.
            LocalizarOrdemDigitacao = CShort(drTabela("Ordem da Digitacao"))
            AtribuiValor()
        End If
        'Fechando as conexões....
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Moves to the row just before the current one in browse order. It reads every row of the
    ''' company dated on or before the current emission date, newest first, until it meets the row
    ''' equal to the current fields. The row read right after that one is the result. If the current
    ''' row is never met, or is the last row read, it returns False and leaves the fields unchanged.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False
        Dim xCondicao As String
        Dim xTipoOrdem As String
        Dim lEncontreiMesmoRegistro As Boolean
        lEncontreiMesmoRegistro = False
        ' The filter uses the current field values, so this method depends on a row having been
        ' loaded or set beforehand.
        xCondicao = "WHERE Empresa = " & CStr(mEmpresa)
        xCondicao = xCondicao & " AND [Data de Emissao] <= " & PreparaData(mDataEmissao)
        xTipoOrdem = " ORDER BY Empresa DESC, [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC,"
        xTipoOrdem = xTipoOrdem & " [Ordem da Digitacao] DESC, [Numero da Conta] DESC, [Numero do Cheque] DESC"
        gSQL = PreparaSQL(xCondicao, xTipoOrdem)
        ' Count 0 means no TOP, and False means no first Read, so the While loop below sees every
        ' row from the start.
        If Localizar(0, False) Then
            While drTabela.Read
                If Not lEncontreiMesmoRegistro Then
                    ' All six columns must equal the current fields. And evaluates every
                    ' comparison, not stopping at the first mismatch.
                    If CBool(drTabela("Data de Emissao") = mDataEmissao) And _
                     CBool(drTabela("Tipo do Movimento") = mTipoMovimento) And _
                     CBool(drTabela("Periodo") = mPeriodo) And _
                     CBool(drTabela("Ordem da Digitacao") = mOrdemDigitacao) And _
                     CBool(drTabela("Numero da Conta") = mNumeroConta) And _
                     CBool(drTabela("Numero do Cheque") = mNumeroCheque) Then lEncontreiMesmoRegistro = True

                Else
                    ' This row follows the matched one in descending order, so it is the previous
                    ' record. The reader is left positioned on it for AtribuiValor.
                    LocalizarAnterior = True
                    Exit While
                End If
            End While
        End If
        ' Fields are overwritten only when a neighbour was found.
        If LocalizarAnterior Then
            AtribuiValor()
        End If
        'Fechando as conexões....
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Returns the Emitente of the most recently emitted cheque for the given account number,
    ''' across all companies, or an empty string when the account has no rows. It builds its own
    ''' SELECT, which starts with SELECT so that the TOP insertion still works.
    ''' </summary>
    Public Function LocalizarConta(ByVal nConta As String) As String
        LocalizarConta = ""
        gSQL = "SELECT Emitente, [Data de Emissao] FROM Baixa_Cheque_Devolvido"
        gSQL = gSQL & " WHERE [Numero da Conta] = " & PreparaTexto(nConta)
        ' Newest emission date first, so TOP 1 picks the latest row.
        gSQL = gSQL & " ORDER BY [Data de Emissao] DESC"
        If Localizar(1, True) Then
            LocalizarConta = CStr(drTabela("Emitente"))
            Dim lDataEmissao As Date = CDate(drTabela("Data de Emissao"))
        End If
        'Fechando as conexões....
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Loads the company's first row, ordered by emission date, period, movement type and typing
    ''' order ascending. It returns False when the company has no rows.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal xEmpresa As Short) As Boolean
        LocalizarPrimeiro = False
        Dim xCondicao As String
        Dim xTipoOrdem As String
        xCondicao = "WHERE Empresa = " & CStr(xEmpresa)
        xTipoOrdem = " ORDER BY [Data de Emissao], Periodo, [Tipo do Movimento],"
        xTipoOrdem = xTipoOrdem & " [Ordem da Digitacao] ASC"
        gSQL = PreparaSQL(xCondicao, xTipoOrdem)
        If Localizar(1, True) Then
            LocalizarPrimeiro = True
            AtribuiValor()
        End If
        'Fechando as conexões....
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior. It reads rows dated on or after the current emission date in
    ''' ascending browse order, finds the row equal to the current fields, and loads the row read
    ''' after it. It returns False when the current row is the last one or is not found.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False
        Dim xCondicao As String
        Dim xTipoOrdem As String
        Dim lEncontreiMesmoRegistro As Boolean
        lEncontreiMesmoRegistro = False
        xCondicao = "WHERE Empresa = " & CStr(mEmpresa)
        xCondicao = xCondicao & " AND [Data de Emissao] >= " & PreparaData(mDataEmissao)
        xTipoOrdem = " ORDER BY Empresa, [Data de Emissao], Periodo, [Tipo do Movimento],"
        xTipoOrdem = xTipoOrdem & " [Ordem da Digitacao] ASC, [Numero da Conta] ASC, [Numero do Cheque] ASC"
        gSQL = PreparaSQL(xCondicao, xTipoOrdem)
        If Localizar(0, False) Then
            ' The reader starts before the first row, so each Read advances one row of the
            ' ascending scan.
            While drTabela.Read
                If Not lEncontreiMesmoRegistro Then
                    If CBool(drTabela("Data de Emissao") = mDataEmissao) And _
                     CBool(drTabela("Tipo do Movimento") = mTipoMovimento) And _
                     CBool(drTabela("Periodo") = mPeriodo) And _
                     CBool(drTabela("Ordem da Digitacao") = mOrdemDigitacao) And _
                     CBool(drTabela("Numero da Conta") = mNumeroConta) And _
                     CBool(drTabela("Numero do Cheque") = mNumeroCheque) Then lEncontreiMesmoRegistro = True
                Else
                    LocalizarProximo = True
                    Exit While
                End If
            End While
        End If
        If LocalizarProximo Then
            AtribuiValor()
        End If
        'Fechando as conexões....
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Loads the company's last row, using the same ordering as LocalizarPrimeiro reversed and
    ''' taking TOP 1. It returns False when the company has no rows.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal xEmpresa As Short) As Boolean
        LocalizarUltimo = False
        Dim xCondicao As String
        Dim xTipoOrdem As String
        xCondicao = "WHERE Empresa = " & CStr(xEmpresa)
        xTipoOrdem = " ORDER BY [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC,"
        xTipoOrdem = xTipoOrdem & " [Ordem da Digitacao] DESC"
        gSQL = PreparaSQL(xCondicao, xTipoOrdem)
        If Localizar(1, True) Then
            LocalizarUltimo = True
            AtribuiValor()
        End If
        'Fechando as conexões....
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Inserts the current field values as a new row. It returns True when the database reports at
    ''' least one row inserted. On an exception it shows a message box and returns False.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO Baixa_Cheque_Devolvido ( Empresa, [Data de Digitacao],[Data de Emissao], [Codigo do Banco], [Numero da Conta], [Numero do Cheque], Periodo, "
            gSQL = gSQL & "[Tipo do Movimento], Valor, [Data do Vencimento], Emitente, [Ordem da Digitacao], "
            gSQL = gSQL & "[Codigo de Barra 1], [Codigo de Barra 2], [Codigo de Barra 3], [Banco Agencia], "
            gSQL = gSQL & "[Data da Devolucao], [Motivo da Devolucao], [Recebido Por], [Data do Pagamento], [Valor Pago], Situacao) VALUES ( "

            ' Values are passed in the same position as their columns in the list above, so
            ' reordering either list would store data in the wrong columns.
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
            sqlTexto(1, mRecebidoPor, ", ")
            sqlData(1, CStr(mDataPagamento), ", ")
            sqlValor(1, CStr(mValorPago), ", ")
            ' The last value is followed by the closing parenthesis instead of a comma, completing
            ' the VALUES list.
            sqlNumero(1, CStr(mSituacao), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the number of rows affected, so 0 leaves the result False.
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
    ''' Updates the row found by the key passed as parameters, writing every current field value to
    ''' it. Because the SET uses the fields and the WHERE uses the parameters, the key itself can be
    ''' changed. For example, to correct a cheque number, pass the old number as nNumeroCheque and
    ''' put the new one in NumeroCheque. It returns True when at least one row changed.
    ''' </summary>
    Public Function Alterar(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, _
                            ByVal nNumeroConta As String, ByVal nNumeroCheque As String) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE Baixa_Cheque_Devolvido SET "

            ' Mode 2 passes the column text first and the value second. Each column after the
            ' first carries its own leading comma.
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
            sqlTexto(2, ", [Recebido Por] = ", mRecebidoPor)
            sqlData(2, ", [Data do Pagamento] = ", CStr(mDataPagamento))
            sqlValor(2, ", [Valor Pago] = ", CStr(mValorPago))
            sqlNumero(2, ", Situacao = ", CStr(mSituacao))

            ' The WHERE clause is appended after the SET list is complete, so its parameters
            ' identify the row as it was before the change.
            gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
            gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
            gSQL = gSQL & " AND [Numero da Conta] = " & PreparaTexto(nNumeroConta)
            gSQL = gSQL & " AND [Numero do Cheque] = " & PreparaTexto(nNumeroCheque)

            cmd = New OleDbCommand(gSQL, gConn)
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
    ''' Deletes the row with the given key. It returns True when at least one row was removed, and
    ''' False when none matched or an error was shown.
    ''' </summary>
    Public Function Excluir(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, _
                            ByVal nNumeroConta As String, ByVal nNumeroCheque As String) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Baixa_Cheque_Devolvido"
            gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
            gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
            gSQL = gSQL & " AND [Numero da Conta] = " & PreparaTexto(nNumeroConta)
            gSQL = gSQL & " AND [Numero do Cheque] = " & PreparaTexto(nNumeroCheque)

            cmd = New OleDbCommand(gSQL, gConn)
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
    ''' Sums Valor over all rows of one company, emission date, period and movement type. It returns
    ''' 0 when no row matches.
    ''' </summary>
    Public Function TotalPeriodo(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, ByVal nPeriodo As String, _
                                 ByVal nTipoMovimento As String) As Decimal
        TotalPeriodo = 0
        gSQL = "SELECT SUM(Valor) as Total FROM Baixa_Cheque_Devolvido"
        gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
        gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
        gSQL = gSQL & " AND Periodo = " & PreparaTexto(nPeriodo)
        gSQL = gSQL & " AND [Tipo do Movimento] = " & PreparaTexto(nTipoMovimento)
        If Localizar(0, True) Then
            ' SUM over zero rows returns a single NULL row, so this check keeps the result at 0
            ' instead of failing in CDec.
            If Not IsDBNull(drTabela("Total")) Then
                TotalPeriodo = CDec(drTabela("Total"))
            End If
        End If
        'Fechando as conexões....
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Runs any caller-supplied SELECT and returns the results in a DataSet table named
    ''' Baixa_Cheque_Devolvido. If an error is shown, the function ends without reaching Return and
    ''' yields Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            ' The table name is fixed regardless of what pSQL selects.
            daTabela.Fill(ds, "Baixa_Cheque_Devolvido")
            Return ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds a SELECT of every column, in the same order as the INSERT column list, followed by
    ''' the given WHERE and ORDER BY text. The result always starts with SELECT, which
    ''' AtualizaRecordset relies on when inserting TOP.
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        Dim xSQL As String
        Dim xCampos As String
        xCampos = "Empresa, [Data de Digitacao], [Data de Emissao], [Codigo do Banco], [Numero da Conta], [Numero do Cheque], Periodo, "
        xCampos = xCampos & "[Tipo do Movimento], Valor, [Data do Vencimento], Emitente, [Ordem da Digitacao], "
        xCampos = xCampos & "[Codigo de Barra 1], [Codigo de Barra 2], [Codigo de Barra 3], [Banco Agencia], "
        xCampos = xCampos & "[Data da Devolucao], [Motivo da Devolucao], [Recebido Por], [Data do Pagamento], [Valor Pago], Situacao"
        xSQL = "SELECT " & xCampos & " FROM Baixa_Cheque_Devolvido " & xCondicao & " " & xTipoOrdem
        ' Trim removes the trailing space left when xTipoOrdem is empty, as in the key lookups.
        PreparaSQL = Trim(xSQL)
    End Function

    ''' <summary>
    ''' Runs the SQL currently in gSQL and leaves drTabela open for the caller. With a count above 0
    ''' it limits the rows with TOP. With xLeRegistro True it also reads the first row and returns
    ''' True only if one exists. With xLeRegistro False it returns True as soon as the query
    ''' executes. It returns False after showing a message on an error.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
        AtualizaRecordset = False
        Dim xPos As Short
        xPos = Len(gSQL)
        ' It splices " TOP n" in after the first six characters. For example, with n = 1, "SELECT
        ' Empresa, ..." becomes "SELECT TOP 1 Empresa, ...". This requires gSQL to begin with
        ' SELECT.
        If xQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, xPos - 6)
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            ' Callers that scan the whole set pass False, so the first row is not consumed here
            ' before their own Read loop.
            If xLeRegistro Then
                If drTabela.Read Then AtualizaRecordset = True
            Else
                AtualizaRecordset = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Copies the reader's current row into the properties. This requires drTabela to be open and
    ''' positioned on a row, so it must run before the reader is closed. Only the four date columns
    ''' have a null check; the other columns are converted directly.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = CShort(drTabela("Empresa"))
        If IsDBNull(drTabela("Data de Digitacao")) Then
            ' A null date becomes the time-only literal, which converts to the zero Date value
            ' (midnight of day one). The same applies to the other three dates below.
            DataDigitacao = "00:00:00"
        Else
            DataDigitacao = CDate(drTabela("Data de Digitacao"))
        End If
        ' Emission date is part of the key and of the navigation filters, so it is read without a
        ' null check.
        DataEmissao = CDate(drTabela("Data de Emissao"))
        CodigoBanco = CShort(drTabela("Codigo do Banco"))
        NumeroConta = CStr(drTabela("Numero da Conta"))
        NumeroCheque = CStr(drTabela("Numero do Cheque"))
        Periodo = CStr(drTabela("Periodo"))
        TipoMovimento = CStr(drTabela("Tipo do Movimento"))
        Valor = CDec(drTabela("Valor"))
        If IsDBNull(drTabela("Data do Vencimento")) Then
            DataVencimento = "00:00:00"
        Else
            DataVencimento = CDate(drTabela("Data do Vencimento"))
        End If
        Emitente = CStr(drTabela("Emitente"))
        OrdemDigitacao = CShort(drTabela("Ordem da Digitacao"))
        CodigoBarra1 = CStr(drTabela("Codigo de Barra 1"))
        CodigoBarra2 = CStr(drTabela("Codigo de Barra 2"))
        CodigoBarra3 = CStr(drTabela("Codigo de Barra 3"))
        BancoAgencia = CStr(drTabela("Banco Agencia"))
        If IsDBNull(drTabela("Data da Devolucao")) Then
            DataDevolucao = "00:00:00"
        Else
            DataDevolucao = CDate(drTabela("Data da Devolucao"))
        End If
        MotivoDevolucao = CStr(drTabela("Motivo da Devolucao"))
        RecebidoPor = CStr(drTabela("Recebido Por"))
        If IsDBNull(drTabela("Data do Pagamento")) Then
            DataPagamento = "00:00:00"
        Else
            DataPagamento = CDate(drTabela("Data do Pagamento"))
        End If
        ValorPago = CDec(drTabela("Valor Pago"))
        Situacao = CShort(drTabela("Situacao"))
    End Sub

    ''' <summary>
    ''' Thin wrapper over AtualizaRecordset that passes the same arguments through. It returns True
    ''' only when that call does.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
        Localizar = False
        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then Localizar = True
    End Function
#End Region  'Fim dos Metodods da Classe

End Class
