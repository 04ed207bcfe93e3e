' Keeps one row of the table named in NomeTabela, keyed by company, date, period, pump code and
' transfer flag, and pairs each row with two cash movements made through a cMovimentoCaixa
' instance. Writes build SQL text in the shared gSQL and run it on the shared gConn. Inserts and
' updates change the cash movements first and then the row, storing the movement numbers in the
' row. Lookups open a reader through Localizar, copy the current row into the fields with
' AtribuiValor, then close the reader and dispose the command. The total methods add up quantity,
' cost or sale values over a date and period range.
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cMovimentoAfericao
    '
    ' Atributos da Classe
    '
    Private mNomeTabela As String
    Private mEmpresa As Int16
    Private mData As Date
    Private mPeriodo As Int16
    Private mCodigoBomba As Int16
    Private mQuantidade As Decimal
    Private mPrecoCusto As Decimal
    Private mPrecoVenda As Decimal
    Private mValorTotal As Decimal
    Private mTipoCombustivel As String
    Private mTransferencia As Boolean
    ''' <summary>
    ''' Links to the credit and debit cash movements. A credit number of zero makes Alterar skip the
    ''' cash update and makes Excluir delete only the row.
    ''' </summary>
    Private mNumeroMovimentoCaixaCredito As Int32
    Private mNumeroMovimentoCaixaDebito As Int32
    '
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    '
    Private cmd As OleDbCommand
    ''' <summary>
    ''' One cash movement object serves both entries. AtualizaMovCaixaCredito and
    ''' AtualizaMovCaixaDebito overwrite all its fields before each call, so the credit and debit
    ''' steps must stay in sequence.
    ''' </summary>
    Private MovCaixa As New cMovimentoCaixa
    '
    ' Propriedades da Classe
    '
    Public Property NomeTabela() As String
        Get
            Return mNomeTabela
        End Get
        Set(ByVal Value As String)
            mNomeTabela = Value
        End Set
    End Property

    Public Property Empresa() As Int16
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Int16)
            mEmpresa = Value
        End Set
    End Property

    Public Property Data() As Date
        Get
            Return mData
        End Get
        Set(ByVal Value As Date)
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

    Public Property CodigoBomba() As Int16
        Get
            Return mCodigoBomba
        End Get
        Set(ByVal Value As Int16)
            mCodigoBomba = Value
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

    Public Property PrecoCusto() As Decimal
        Get
            Return mPrecoCusto
        End Get
        Set(ByVal Value As Decimal)
            mPrecoCusto = Value
        End Set
    End Property

    Public Property PrecoVenda() As Decimal
        Get
            Return mPrecoVenda
        End Get
        Set(ByVal Value As Decimal)
            mPrecoVenda = Value
        End Set
    End Property

    Public Property ValorTotal() As Decimal
        Get
            Return mValorTotal
        End Get
        Set(ByVal Value As Decimal)
            mValorTotal = Value
        End Set
    End Property

    Public Property TipoCombustivel() As String
        Get
            Return mTipoCombustivel
        End Get
        Set(ByVal Value As String)
            mTipoCombustivel = Value
        End Set
    End Property

    Public Property Transferencia() As Boolean
        Get
            Return mTransferencia
        End Get
        Set(ByVal Value As Boolean)
            mTransferencia = Value
        End Set
    End Property

    Public Property NumeroMovimentoCaixaCredito() As Int32
        Get
            Return mNumeroMovimentoCaixaCredito
        End Get
        Set(ByVal Value As Int32)
            mNumeroMovimentoCaixaCredito = Value
        End Set
    End Property

    Public Property NumeroMovimentoCaixaDebito() As Int32
        Get
            Return mNumeroMovimentoCaixaDebito
        End Get
        Set(ByVal Value As Int32)
            mNumeroMovimentoCaixaDebito = Value
        End Set
    End Property

    '
    ' Métodos públicos da Classe
    ' * Alterar
    ' * Excluir
    ' * Incluir
    ' * IncluiMovimentoCaixa
    ' * LocalizarAnterior
    ' * LocalizarCodigo
    ' * LocalizarPrimeiro
    ' * LocalizarProximo
    ' * LocalizarUltimo
    ' * MontaDS
    ' * TotalCustoData
    ' * TotalQtdData
    ' * TotalVendaData
    '
    Public Function Alterar(ByVal nEmpresa As Int16, ByVal pData As Date, ByVal pPeriodo As Int16, ByVal pCodigoBomba As Int16, ByVal pTransferencia As String) As Boolean
        '
        ' Alterar uma instância na tabela
        '
        Alterar = False
        '
        If AlteraMovimentoCaixa() Then
            ' Runs only if the cash movements were updated, so a failed cash update leaves the row
            ' untouched.
            Try
                ' The SET list is built from the fields, which hold the new values. Only the first
                ' fragment lacks a leading comma, so keep "Empresa = " first or move the comma.
                gSQL = "UPDATE " & mNomeTabela & " SET "
                sqlNumero(2, "Empresa = ", mEmpresa)
                sqlData(2, ", Data = ", mData)
                sqlNumero(2, ", Periodo = ", mPeriodo)
                sqlNumero(2, ", [Codigo da Bomba] = ", mCodigoBomba)
                sqlValor(2, ", Quantidade = ", mQuantidade)
                sqlValor(2, ", [Preco de Custo] = ", mPrecoCusto)
                sqlValor(2, ", [Preco de Venda] = ", mPrecoVenda)
                sqlValor(2, ", [Valor Total] = ", mValorTotal)
                sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
                sqlBoolean(2, ", Transferencia = ", mTransferencia)
                sqlNumero(2, ", [Numero do Movimento do Caixa Credito] = ", mNumeroMovimentoCaixaCredito)
                sqlNumero(2, ", [Numero do Movimento do Caixa Debito] = ", mNumeroMovimentoCaixaDebito)
                '
                gSQL &= " WHERE Empresa = " & nEmpresa
                gSQL &= " AND Data = " & PreparaData(pData)
                gSQL &= " AND Periodo = " & pPeriodo
                gSQL &= " AND [Codigo da Bomba] = " & pCodigoBomba
                ' CBool turns a "True" or "False" string into a Boolean. Concatenating it writes
                ' True or False into the SQL text.
                gSQL &= " AND Transferencia = " & CBool(pTransferencia)
                '
                cmd = New OleDbCommand(gSQL, gConn)
                '
                If cmd.ExecuteNonQuery > 0 Then
                    ' True only if at least one row matched. If no row matches, the function
                    ' returns False even though the cash movements were already changed.
                    Alterar = True
                End If
                '
            Catch
                '
                MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                '
            Finally
                '
                cmd.Dispose()
                '
            End Try
            '
        End If
        '
    End Function

    ''' <summary>
    ''' Updates the credit movement, then the debit movement, each through MovCaixa.Alterar. Each
    ''' new number is read back from MovCaixa. The debit is attempted only after the credit
    ''' succeeds. With no credit number (zero or less), it returns True without touching the cash
    ''' movements.
    ''' </summary>
    Private Function AlteraMovimentoCaixa() As Boolean
        '
        ' Método: AlteraMovCaixa
        ' * crédito
        ' * debito
        '
        If mNumeroMovimentoCaixaCredito > 0 Then
            '
            AtualizaMovCaixaCredito()
            If MovCaixa.Alterar(mEmpresa, mData, mNumeroMovimentoCaixaCredito) Then
                ' Stores the number MovCaixa holds after the update, so the later UPDATE writes
                ' that value to the row.
                mNumeroMovimentoCaixaCredito = MovCaixa.NumeroMovimento
                AtualizaMovCaixaDebito()
                If MovCaixa.Alterar(mEmpresa, mData, mNumeroMovimentoCaixaDebito) Then
                    AlteraMovimentoCaixa = True
                    mNumeroMovimentoCaixaDebito = MovCaixa.NumeroMovimento
                End If
                '
            End If
            '
        Else
            '
            AlteraMovimentoCaixa = True
            '
        End If
        '
    End Function

    ''' <summary>
    ''' The LocalizarCodigo call loads the stored row into the fields, including both cash movement
    ''' numbers, so the later deletes remove the movements linked to this row. The string
    ''' pTransferencia is converted to Boolean for that call.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Int16, ByVal pData As Date, ByVal pPeriodo As Int16, ByVal pCodigoBomba As Int16, ByVal pTransferencia As String) As Boolean
        '
        ' Excluir uma instância na tabela
        '
        Excluir = False
        '
        If LocalizarCodigo(pEmpresa, pData, pPeriodo, pCodigoBomba, pTransferencia) Then

        End If
        '
        Try
            ' The row is deleted first. If no row matches, it returns False and the cash movements
            ' stay as they are.
            gSQL = "DELETE FROM " & mNomeTabela
            gSQL &= " WHERE Empresa = " & pEmpresa
            gSQL &= " AND Data = " & PreparaData(pData)
            gSQL &= " AND Periodo = " & pPeriodo
            gSQL &= " AND [Codigo da Bomba] = " & pCodigoBomba
            gSQL &= " AND Transferencia = " & CBool(pTransferencia)
            '
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ' 
                ' No modo LMC como não tem o cadastro do Bico da Afericao
                ' nao tem movimento de caixa para ser excluido
                ' 
                If mNomeTabela = "Movimento_Afericao_LMC" Then
                    '
                    Excluir = True
                    '
                Else
                    '
                    If mNumeroMovimentoCaixaCredito > 0 Then
                        '
                        If MovCaixa.Excluir(pEmpresa, mData, mNumeroMovimentoCaixaCredito) Then
                            ' The debit is deleted only after the credit deletion succeeds. Both
                            ' deletions use the numbers loaded by LocalizarCodigo.
                            If MovCaixa.Excluir(pEmpresa, mData, mNumeroMovimentoCaixaDebito) Then
                                Excluir = True
                            End If
                        End If
                        ' 
                    Else
                        '
                        Excluir = True
                        '
                    End If
                    '
                End If
            End If

        Catch
            '
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
            '
        Finally
            '
            cmd.Dispose()
            '
        End Try
        '
    End Function

    ''' <summary>
    ''' Creates the two cash movements first, so their new numbers can be written in the inserted
    ''' row. If the insert fails, both movements are deleted again.
    ''' </summary>
    Public Function Incluir() As Boolean
        '
        ' Incluir uma instância na tabela
        '
        Incluir = False
        '
        If IncluiMovimentoCaixa() Then
            '
            Try
                ' The column order here must match the order of the value fragments below.
                gSQL = "INSERT INTO " & mNomeTabela & " ( Empresa, Data, Periodo, [Codigo da Bomba], Quantidade, "
                gSQL &= "[Preco de Custo], [Preco de Venda], [Valor Total], [Tipo de Combustivel], "
                gSQL &= "Transferencia, [Numero do Movimento do Caixa Credito], [Numero do Movimento do Caixa Debito] ) VALUES ( "
                ' In mode 1, each call gets the value and then the text that follows it. Only the
                ' last call closes the list with " )".
                sqlNumero(1, mEmpresa, ", ")
                sqlData(1, mData, ", ")
                sqlNumero(1, mPeriodo, ", ")
                sqlNumero(1, mCodigoBomba, ", ")
                sqlValor(1, mQuantidade, ", ")
                sqlValor(1, mPrecoCusto, ", ")
                sqlValor(1, mPrecoVenda, ", ")
                sqlValor(1, mValorTotal, ", ")
                sqlTexto(1, mTipoCombustivel, ", ")
                sqlBoolean(1, mTransferencia, ", ")
                sqlNumero(1, mNumeroMovimentoCaixaCredito, ", ")
                sqlNumero(1, mNumeroMovimentoCaixaDebito, " )")
                '
                cmd = New OleDbCommand(gSQL, gConn)
                If cmd.ExecuteNonQuery > 0 Then
                    Incluir = True
                End If
                '
            Catch
                '
                MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
                '
            Finally
                '
                cmd.Dispose()
                '
            End Try
            '
            If Not Incluir Then
                ' Undoes the cash movements when the insert fails. It uses the numbers set by
                ' IncluiMovimentoCaixa.
                MovCaixa.Excluir(mEmpresa, mData, mNumeroMovimentoCaixaCredito)
                MovCaixa.Excluir(mEmpresa, mData, mNumeroMovimentoCaixaDebito)
            End If
            '
        End If
        '
    End Function

    ''' <summary>
    ''' Fills MovCaixa with the credit data and inserts it, then does the same for the debit. A
    ''' nonzero result from MovCaixa.Incluir counts as success. After each success, the new
    ''' NumeroMovimento is stored in the matching field. The debit is inserted only if the credit
    ''' succeeded.
    ''' </summary>
    Public Function IncluiMovimentoCaixa() As Boolean
        '
        IncluiMovimentoCaixa = False
        '
        AtualizaMovCaixaCredito()
        If MovCaixa.Incluir <> 0 Then
            '
            mNumeroMovimentoCaixaCredito = MovCaixa.NumeroMovimento
            AtualizaMovCaixaDebito()
            If MovCaixa.Incluir <> 0 Then
                IncluiMovimentoCaixa = True
                mNumeroMovimentoCaixaDebito = MovCaixa.NumeroMovimento
            End If
            '
        End If
        '
    End Function

    ''' <summary>
    ''' The position comes from the current fields (Empresa, Data, Periodo, CodigoBomba,
    ''' Transferencia), so a record must already be loaded.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        '
        ' Posiciona no último registro da Empresa, Data<= nData
        '
        Dim vCondicao As String
        Dim vTipoOrdem As String
        Dim vMudou As Boolean
        '
        LocalizarAnterior = False
        vMudou = False
        '
        vCondicao = " WHERE Empresa = " & mEmpresa
        ' Rows are limited to the current date and earlier. With the descending order, the current
        ' record comes before the records that precede it.
        vCondicao &= " AND Data <= " & PreparaData(mData)
        ' Empresa DESC does not change the order, because the WHERE clause fixes the company.
        vTipoOrdem = "ORDER BY Empresa DESC, Data DESC, Periodo DESC, [Codigo da Bomba] DESC, Transferencia DESC"
        gSQL = PreparaSQL(vCondicao, vTipoOrdem)
        ' Reads the rows in descending key order. It skips rows until it finds the current
        ' record, and the row after that is the previous one. If the current record is the last
        ' one, it returns False and the fields stay unchanged.
        If Localizar(0, False) Then
            '
            Do While drTabela.Read
                '
                If Not vMudou Then
                    '
                    If (drTabela("Data") = mData) And (drTabela("Periodo") = mPeriodo) And (drTabela("Codigo da Bomba") = mCodigoBomba) And (drTabela("Transferencia") = mTransferencia) Then
                        vMudou = True
                    End If
                    '
                Else
                    ' The reader stays on the row after the match, so AtribuiValor copies that
                    ' row.
                    LocalizarAnterior = True
                    Exit Do
                End If
            Loop
        End If
        '
        If LocalizarAnterior = True Then AtribuiValor()
        '
        If drTabela IsNot Nothing Then drTabela.Close()
        ' The reader is closed before the command is disposed. The same cleanup follows every
        ' search method.
        cmd.Dispose()
        '
    End Function

    ''' <summary>
    ''' Localizar(1, True) adds TOP 1 and reads the first row. The fields are overwritten only when
    ''' a row is found, and they stay unchanged otherwise.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Int16, ByVal pData As Date, ByVal pPeriodo As Int16, ByVal pCodigoBomba As Int16, ByVal pTransferencia As Boolean) As Boolean
        '
        ' Posiciona no registro da Empresa=nCodigo
        '
        Dim vCondicao As String
        '
        LocalizarCodigo = False

        vCondicao = " WHERE Empresa = " & pEmpresa
        vCondicao &= " AND Data = " & PreparaData(pData)
        vCondicao &= " AND Periodo = " & pPeriodo
        vCondicao &= " AND [Codigo da Bomba] = " & pCodigoBomba
        vCondicao &= " AND Transferencia = " & pTransferencia
        gSQL = PreparaSQL(vCondicao, "")
        If Localizar(1, True) Then
            LocalizarCodigo = True
            AtribuiValor()
        End If
        '
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
        '
    End Function

    Public Function LocalizarPrimeiro() As Boolean
        '
        ' Posiciona no primeiro registro da empresa
        '
        Dim vCondicao As String
        Dim vTipoOrdem As String
        '
        LocalizarPrimeiro = False
        '
        vCondicao = " WHERE Empresa = " & mEmpresa
        ' Ascending order with TOP 1 returns the earliest date, then the lowest period, pump and
        ' transfer value.
        vTipoOrdem = "ORDER BY Data ASC, Periodo ASC, [Codigo da Bomba] ASC, Transferencia ASC"
        gSQL = PreparaSQL(vCondicao, vTipoOrdem)
        If Localizar(1, True) Then
            LocalizarPrimeiro = True
            AtribuiValor()
        End If
        '
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
        '
    End Function

    Public Function LocalizarProximo() As Boolean
        '
        ' Posiciona no próximo registro da Empresa,Data >= nData
        '
        Dim vCondicao As String
        Dim vTipoOrdem As String
        Dim vMudou As Boolean
        '
        LocalizarProximo = False
        vMudou = False
        '
        vCondicao = " WHERE Empresa = " & mEmpresa
        ' Rows are limited to the current date and later. Any row with an earlier key on the same
        ' date is read past before the match is found.
        vCondicao &= " AND Data >= " & PreparaData(mData)
        vTipoOrdem = "ORDER BY Empresa ASC, Data ASC, Periodo ASC, [Codigo da Bomba] ASC, Transferencia ASC"
        gSQL = PreparaSQL(vCondicao, vTipoOrdem)
        ' This works like LocalizarAnterior but in ascending order. The row after the match is the
        ' next record.
        If Localizar(0, False) Then
            '
            Do While drTabela.Read
                '
                If Not vMudou Then
                    '
                    If (drTabela("Data") = mData) And (drTabela("Periodo") = mPeriodo) And (drTabela("Codigo da Bomba") = mCodigoBomba) And (drTabela("Transferencia") = mTransferencia) Then
                        vMudou = True
                    End If
                    '
                Else
                    LocalizarProximo = True
                    Exit Do
                End If
            Loop
        End If
        '
        If LocalizarProximo = True Then AtribuiValor()
        '
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
        '
    End Function

    ''' <summary>
    ''' Unlike LocalizarPrimeiro, the company comes from the parameter, not from the field. The
    ''' field takes the stored value only when a row is found.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Int16) As Boolean
        '
        ' Posiciona no último registro da Empresa
        '
        Dim vCondicao As String
        Dim vTipoOrdem As String
        '
        LocalizarUltimo = False
        '
        vCondicao = " WHERE Empresa = " & pEmpresa
        ' Descending order with TOP 1 gives the latest record.
        vTipoOrdem = "ORDER BY Data DESC, Periodo DESC, [Codigo da Bomba] DESC, Transferencia DESC"

        gSQL = PreparaSQL(vCondicao, vTipoOrdem)
        If Localizar(1, True) Then
            LocalizarUltimo = True
            AtribuiValor()
        End If
        '
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
        '
    End Function

    ''' <summary>
    ''' Fills a DataSet whose table is named after mNomeTabela, using the caller's SQL as it is. On
    ''' an error it shows the message and returns Nothing. gSQL is not touched.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        '
        ' Montar DataSet
        '
        Dim ds As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, mNomeTabela)
            Return ds
        Catch
            '
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
            '
        Finally

        End Try
        '
    End Function

    ''' <summary>
    ''' Each row's quantity times cost is rounded to two decimals before summing. For example, 3 ×
    ''' 1.3333 = 3.9999 adds 4.00. An empty fuel type includes all fuels.
    ''' </summary>
    Public Function TotalCustoData(ByVal pEmpresa As Int16, ByVal pTipoCombustivel As String, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pPeriodoInicial As Int16, ByVal pPeriodoFinal As Int16) As Decimal
        '
        ' Funcao: TotalCustoData - Retorna total de preco de custo x quantidade de um período
        ' Utilizado em relatório de afericao - participação por combustível
        '
        TotalCustoData = 0
        '
        gSQL = "SELECT SUM(ROUND(Quantidade * [Preco de Custo],2)) AS Total FROM " & NomeTabela
        gSQL &= " WHERE Empresa = " & pEmpresa
        gSQL &= " AND Data >= " & PreparaData(pDataInicial)
        gSQL &= " AND Data <= " & PreparaData(pDataFinal)
        ' The period bounds apply on each date separately and are not joined with the dates into
        ' one range. Dates 1 to 3 with periods 2 to 2 give period 2 of each of the three days.
        gSQL &= " AND Periodo >= " & pPeriodoInicial
        gSQL &= " AND Periodo <= " & pPeriodoFinal
        If pTipoCombustivel <> "" Then
            gSQL &= " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        End If

        ' No TOP is added, since SUM returns one row, and the row is read at once. SUM over no
        ' rows gives NULL, so the result stays 0.
        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("Total")) Then
                TotalCustoData = drTabela("Total")
            End If
        End If
        '
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
        '
    End Function

    Public Function TotalQtdData(ByVal pEmpresa As Int16, ByVal pTipoCombustivel As String, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pPeriodoInicial As Int16, ByVal pPeriodoFinal As Int16) As Decimal
        '
        ' Funcao: TotalQtdData - Retorna total de quantidade de um período
        ' Utilizado em relatório de afericao - participação por combustível
        '
        TotalQtdData = 0
        '
        gSQL = "SELECT SUM(Quantidade) AS Total FROM " & NomeTabela
        gSQL &= " WHERE Empresa = " & pEmpresa
        gSQL &= " AND Data >= " & PreparaData(pDataInicial)
        gSQL &= " AND Data <= " & PreparaData(pDataFinal)
        gSQL &= " AND Periodo >= " & pPeriodoInicial
        gSQL &= " AND Periodo <= " & pPeriodoFinal
        If pTipoCombustivel <> "" Then
            gSQL &= " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        End If

        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("Total")) Then
                TotalQtdData = drTabela("Total")
            End If
        End If
        '
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
        '
    End Function

    Public Function TotalVendaData(ByVal pEmpresa As Int16, ByVal pTipoCombustivel As String, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pPeriodoInicial As Int16, ByVal pPeriodoFinal As Int16) As Decimal
        '
        ' Funcao: TotalVendaData - Retorna total de preco de venda x quantidade de um período
        ' Utilizado em relatório de afericao - participação por combustível
        '
        TotalVendaData = 0
        '
        gSQL = "SELECT SUM([Valor Total]) as Total FROM " & NomeTabela
        gSQL &= " WHERE Empresa = " & pEmpresa
        gSQL &= " AND Data >= " & PreparaData(pDataInicial)
        gSQL &= " AND Data <= " & PreparaData(pDataFinal)
        gSQL &= " AND Periodo >= " & pPeriodoInicial
        gSQL &= " AND Periodo <= " & pPeriodoFinal
        If pTipoCombustivel <> "" Then
            gSQL &= " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        End If

        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("Total")) Then
                TotalVendaData = drTabela("Total")
            End If
        End If
        '
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
        '
    End Function

    '
    ' Métodos privados da classe
    ' * AtribuiValor
    ' * AtualizaMovCaixaCredito
    ' * AtualizaMovCaixaDebito
    ' * AtualizaRecordset
    ' * Localizar
    ' * PreparaSQL
    '
    Private Sub AtribuiValor()
        '
        ' Atribui valores às propriedades da classe
        '
        Empresa = drTabela.Item("Empresa")
        ' Values are converted implicitly into the property types. The reader must be on a row,
        ' which Localizar with read-ahead or the navigation loops ensure.
        Data = drTabela.Item("Data")
        Periodo = drTabela.Item("Periodo")
        CodigoBomba = drTabela.Item("Codigo da Bomba")
        Quantidade = drTabela.Item("Quantidade")
        PrecoCusto = drTabela.Item("Preco de Custo")
        PrecoVenda = drTabela.Item("Preco de Venda")
        ValorTotal = drTabela.Item("Valor Total")
        TipoCombustivel = drTabela.Item("Tipo de Combustivel")
        Transferencia = drTabela.Item("Transferencia")
        NumeroMovimentoCaixaCredito = drTabela.Item("Numero do Movimento do Caixa Credito")
        NumeroMovimentoCaixaDebito = drTabela.Item("Numero do Movimento do Caixa Debito")
        '
    End Sub

    ''' <summary>
    ''' Prepares the credit entry: the current movement number (zero when inserting), ValorTotal as
    ''' the amount, document "Bico " plus the pump code (pump 7 gives "Bico 7"), history code 4 and
    ''' the fuel type. Only the credit account "1305" is set.
    ''' </summary>
    Private Sub AtualizaMovCaixaCredito()
        '
        MovCaixa.Empresa = mEmpresa
        MovCaixa.Data = mData
        MovCaixa.NumeroMovimento = mNumeroMovimentoCaixaCredito
        MovCaixa.Valor = ValorTotal
        MovCaixa.NumeroDocumento = "Bico " & CodigoBomba
        MovCaixa.CodigoHistorico = 4
        MovCaixa.Complemento = TipoCombustivel
        MovCaixa.NumeroContaCredito = "1305"
        MovCaixa.NumeroContaDebito = ""
        MovCaixa.TipoMovimento = 2
        '
    End Sub

    ''' <summary>
    ''' The same as the credit entry, except that it uses the debit movement number and sets only
    ''' the debit account "2404". This keeps both entries at the same amount.
    ''' </summary>
    Private Sub AtualizaMovCaixaDebito()
        '
        MovCaixa.Empresa = mEmpresa
        MovCaixa.Data = mData
        MovCaixa.NumeroMovimento = mNumeroMovimentoCaixaDebito
        MovCaixa.Valor = ValorTotal
        MovCaixa.NumeroDocumento = "Bico " & CodigoBomba
        MovCaixa.CodigoHistorico = 4
        MovCaixa.Complemento = TipoCombustivel
        MovCaixa.NumeroContaCredito = ""
        MovCaixa.NumeroContaDebito = "2404"
        MovCaixa.TipoMovimento = 2
        '
    End Sub

    Private Function AtualizaRecordset(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean) As Boolean
        '
        Dim vTamanho As Int16
        '
        AtualizaRecordset = False
        '
        vTamanho = Len(gSQL)
        ' Inserts TOP n after the first six characters, so gSQL must start with "SELECT". For
        ' example, "SELECT Empresa, ..." with n = 1 becomes "SELECT TOP 1 Empresa, ...". With n =
        ' 0, gSQL is left as it is.
        If pQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " TOP " & pQtdRegistro & Mid(gSQL, 7, vTamanho - 6)
        '
        Try
            '
            cmd = New OleDbCommand(gSQL, gConn)
            ' The reader stays open on the shared connection until the caller closes it.
            drTabela = cmd.ExecuteReader
            '
            If pLeRegistro Then
                '
                If drTabela.Read Then
                    AtualizaRecordset = True
                End If
                '
            Else
                '
                AtualizaRecordset = True
                '
            End If
            '
        Catch
            '
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
            '
        End Try
        '
    End Function

    ''' <summary>
    ''' Passes the call to AtualizaRecordset unchanged and returns its result.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean) As Boolean
        '
        Localizar = False
        '
        If AtualizaRecordset(pQtdRegistro, pLeRegistro) Then
            '
            Localizar = True
            '
        End If
        '
    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        '
        Dim vColunas As String

        ' This column list must match the names AtribuiValor reads. Adding a column here without
        ' reading it there, or the other way round, leaves the two out of step.
        vColunas = ""
        vColunas &= "Empresa, Data, Periodo, [Codigo da Bomba], Quantidade, [Preco de Custo], [Preco de Venda], "
        vColunas &= "[Valor Total], [Tipo de Combustivel], Transferencia, [Numero do Movimento do Caixa Credito], "
        vColunas &= "[Numero do Movimento do Caixa Debito]"
        '
        PreparaSQL = Trim("SELECT " & vColunas & " FROM " & mNomeTabela & " " & pCondicao & " " & pTipoOrdem)
        '
    End Function

End Class
