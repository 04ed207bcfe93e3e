Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Holds one row of the Movimento_Cheque table in its private fields and keeps it paired with a
''' cash movement through MovCaixa. A row is identified by Empresa, Data de Emissao, Numero da Conta
''' and Numero do Cheque, and every update, delete and single-row lookup filters on these four
''' columns. The Localizar methods load the fields from the shared reader, and Incluir, Alterar and
''' Excluir write the fields back.
''' </summary>
Public Class cMovimentoCheque

    '------------------------------------------------------------
    '  Movimento de Cheque
    '
    '  Criada em 06/07/2001
    '------------------------------------------------------------

    Private mEmpresa As Short
    Private mDataEmissao As Date
    Private mNumeroConta As String
    Private mNumeroCheque As String
    Private mPeriodo As String
    Private mTipoMovimento As String
    Private mValor As Decimal
    Private mDataVencimento As Date
    Private mEmitente As String
    ''' <summary>
    ''' Sequence number within a company, day, period and movement type. LocalizarOrdemDigitacao
    ''' returns the highest value already stored, and the browsing methods use this field as a sort
    ''' key.
    ''' </summary>
    Private mOrdemDigitacao As Short
    Private mCodigoBarra1 As String
    Private mCodigoBarra2 As String
    Private mCodigoBarra3 As String
    Private mBancoAgencia As String
    Private mTelefone As String
    ''' <summary>
    ''' Number of the linked cash movement. A value above zero means a linked movement exists and is
    ''' altered or deleted along with the cheque; zero or less means there is none.
    ''' IncluiMovimentoCaixa and AlteraMovimentoCaixa set it from MovCaixa.
    ''' </summary>
    Private mNumeroMovimentoCaixa As Integer
    Private mCodigoVendedor As Short
    Private mCPFCNPJ As String
    Private mNumeroIlha As Short
    Private mDataCustodia As Date

    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared by all queries. When a caller asks Localizar or AtualizaRecordsetB to leave the
    ''' reader open, it stays in drTabela and the command stays in cmd. That caller must then close
    ''' drTabela and dispose cmd before the next query reuses them.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand


    ''' <summary>
    ''' A single cash movement object reused by every insert, alter and delete. AtualizaMovCaixa
    ''' overwrites its properties before each Incluir or Alterar call on it.
    ''' </summary>
    Private MovCaixa As New cMovimentoCaixa


    'Propriedades---------------------------------------------------------------
    Public Property Empresa() As Short
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property DataEmissao() As Date
        Get
            Return mDataEmissao
        End Get
        Set(ByVal Value As Date)
            mDataEmissao = Value
        End Set
    End Property

    Public Property NumeroConta() As String
        Get
            Return mNumeroConta
        End Get
        Set(ByVal Value As String)
            mNumeroConta = Value
        End Set
    End Property

    Public Property NumeroCheque() As String
        Get
            Return mNumeroCheque
        End Get
        Set(ByVal Value As String)
            mNumeroCheque = Value
        End Set
    End Property

    Public Property Periodo() As String
        Get
            Return mPeriodo
        End Get
        Set(ByVal Value As String)
            mPeriodo = Value
        End Set
    End Property

    Public Property TipoMovimento() As String
        Get
            Return mTipoMovimento
        End Get
        Set(ByVal Value As String)
            mTipoMovimento = Value
        End Set
    End Property

    Public Property Valor() As Decimal
        Get
            Return mValor
        End Get
        Set(ByVal Value As Decimal)
            mValor = Value
        End Set
    End Property

    Public Property DataVencimento() As Date
        Get
            Return mDataVencimento
        End Get
        Set(ByVal Value As Date)
            mDataVencimento = Value
        End Set
    End Property

    Public Property Emitente() As String
        Get
            Return mEmitente
        End Get
        Set(ByVal Value As String)
            mEmitente = Value
        End Set
    End Property

    Public Property OrdemDigitacao() As Short
        Get
            Return mOrdemDigitacao
        End Get
        Set(ByVal Value As Short)
            mOrdemDigitacao = Value
        End Set
    End Property

    Public Property CodigoBarra1() As String
        Get
            Return mCodigoBarra1
        End Get
        Set(ByVal Value As String)
            mCodigoBarra1 = Value
        End Set
    End Property

    Public Property CodigoBarra2() As String
        Get
            Return mCodigoBarra2
        End Get
        Set(ByVal Value As String)
            mCodigoBarra2 = Value
        End Set
    End Property

    Public Property CodigoBarra3() As String
        Get
            Return mCodigoBarra3
        End Get
        Set(ByVal Value As String)
            mCodigoBarra3 = Value
        End Set
    End Property

    Public Property BancoAgencia() As String
        Get
            Return mBancoAgencia
        End Get
        Set(ByVal Value As String)
            mBancoAgencia = Value
        End Set
    End Property

    Public Property Telefone() As String
        Get
            Return mTelefone
        End Get
        Set(ByVal Value As String)
            mTelefone = Value
        End Set
    End Property

    Public Property NumeroMovimentoCaixa() As Integer
        Get
            Return mNumeroMovimentoCaixa
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoCaixa = Value
        End Set
    End Property

    Public Property CodigoVendedor() As Short
        Get
            Return mCodigoVendedor
        End Get
        Set(ByVal Value As Short)
            mCodigoVendedor = Value
        End Set
    End Property

    Public Property CPFCNPJ() As String
        Get
            Return mCPFCNPJ
        End Get
        Set(ByVal Value As String)
            mCPFCNPJ = Value
        End Set
    End Property

    Public Property NumeroIlha() As Short
        Get
            Return mNumeroIlha
        End Get
        Set(ByVal Value As Short)
            mNumeroIlha = Value
        End Set
    End Property

    Public Property DataCustodia() As Date
        Get
            Return mDataCustodia
        End Get
        Set(ByVal Value As Date)
            mDataCustodia = Value
        End Set
    End Property

    'Métodos--------------------------------------------------------------------

    Public Function Alterar(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pNumeroConta As String, ByVal pNumeroCheque As String) As Boolean
        'Finalidade: Alterar o Movimento de Cheque

        Dim flgRetorno As Boolean = False

        ' The linked cash movement is altered first. If that fails, the cheque row is not updated
        ' and False is returned.
        If AlteraMovimentoCaixa() Then

            Try
                gSQL = "UPDATE Movimento_Cheque SET "
                ' The first assignment carries no leading comma; each later literal starts with ",
                ' ", which builds the SET list in column order.
                sqlNumero(2, "Empresa = ", mEmpresa)
                sqlData(2, ", [Data de Emissao] = ", mDataEmissao)
                sqlTexto(2, ", [Numero da Conta] = ", mNumeroConta)
                sqlTexto(2, ", [Numero do Cheque] = ", mNumeroCheque)
                sqlTexto(2, ", Periodo = ", mPeriodo)
                sqlTexto(2, ", [Tipo do Movimento] = ", mTipoMovimento)
                sqlValor(2, ", Valor = ", mValor)
                sqlData(2, ", [Data do Vencimento] = ", mDataVencimento)
                sqlTexto(2, ", Emitente = ", mEmitente)
                sqlNumero(2, ", [Ordem da Digitacao] = ", mOrdemDigitacao)
                sqlTexto(2, ", [Codigo de Barra 1] = ", mCodigoBarra1)
                sqlTexto(2, ", [Codigo de Barra 2] = ", mCodigoBarra2)
                sqlTexto(2, ", [Codigo de Barra 3] = ", mCodigoBarra3)
                sqlTexto(2, ", [Banco Agencia] = ", mBancoAgencia)
                sqlTexto(2, ", Telefone = ", mTelefone)
                sqlNumero(2, ", [Numero do Movimento do Caixa] = ", mNumeroMovimentoCaixa)
                sqlNumero(2, ", [Codigo do Vendedor] = ", mCodigoVendedor)
                sqlTexto(2, ", [CPF CNPJ] = ", mCPFCNPJ)
                sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha)
                sqlData(2, ", [Data da Custodia] = ", mDataCustodia)
                ' The parameters identify the row as it is stored, while the SET list writes the
                ' current field values. The key columns can therefore be changed: load a row with
                ' cheque "100", set NumeroCheque to "101", and call Alterar with "100" to renumber
                ' that row.
                gSQL = gSQL & " WHERE Empresa = " & pEmpresa
                gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
                gSQL = gSQL & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
                gSQL = gSQL & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)

                cmd = New OleDbCommand(gSQL, gConn)
                ' True only when at least one row matched the four-part key. Zero matches leaves
                ' False and shows no message.
                If cmd.ExecuteNonQuery > 0 Then flgRetorno = True

            Catch
                ' Errors are shown in a message box and reported as False rather than rethrown, as
                ' in AlterarCustodia, Excluir and Incluir.
                MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Finally
                cmd.Dispose()

            End Try

        End If

        Return flgRetorno

    End Function

    Public Function AlterarCustodia(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pNumeroConta As String, ByVal pNumeroCheque As String) As Boolean
        'Finalidade: Altera a data da custódia

        Dim flgRetorno As Boolean = False

        Try
            gSQL = "UPDATE Movimento_Cheque SET "
            ' Only the custody date is written, taken from mDataCustodia, so DataCustodia must be
            ' set before the call. The other columns and the cash movement are left as they are.
            sqlData(2, "[Data da Custodia] = ", mDataCustodia)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
            gSQL = gSQL & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
            gSQL = gSQL & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then flgRetorno = True

        Catch
            MessageBox.Show(Err.Description, "Erro: AlterarCustodia", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

        Return flgRetorno

    End Function

    Public Function Excluir(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pNumeroConta As String, ByVal pNumeroCheque As String) As Boolean
        'Finalidade: Excluir um registro

        Dim flgRetorno As Boolean = False

        Try
            ' Called for its side effect. When the row exists, this call loads it into the fields,
            ' so mNumeroMovimentoCaixa below holds the cash number saved with this cheque rather
            ' than whatever the object held before.
            If LocalizarRegistro(pEmpresa, pDataEmissao, pNumeroConta, pNumeroCheque) Then
            End If

            gSQL = "DELETE FROM Movimento_Cheque"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
            gSQL = gSQL & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
            gSQL = gSQL & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ' After the cheque row is deleted, any linked cash movement is deleted too, and
                ' True requires both deletions to succeed. Without a link, deleting the cheque row
                ' alone is enough.
                If mNumeroMovimentoCaixa > 0 Then
                    'Excluir o movimento no caixa
                    If MovCaixa.Excluir(pEmpresa, pDataEmissao, mNumeroMovimentoCaixa) Then flgRetorno = True
                Else
                    flgRetorno = True
                End If
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

        Return flgRetorno

    End Function

    Public Function ExisteRegistro(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pNumeroConta As String, ByVal pNumeroCheque As String) As Boolean
        'Finalidade: Verificar se existe o registro

        Dim flgRetorno As Boolean = False
        ' This condition uses the same full-key WHERE clause as LocalizarRegistro. PreparaSQL
        ' places it after the column list.
        Dim sCondicao As String = " WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        sCondicao = sCondicao & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
        sCondicao = sCondicao & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)

        gSQL = PreparaSQL(sCondicao, "")
        ' Localizar is told not to load the fields, so checking existence leaves the object's
        ' current values untouched. The reader is closed inside Localizar.
        flgRetorno = Localizar(1, True, False, True)

        Return flgRetorno

    End Function

    Public Function LocalizarAnterior() As Boolean
        'Finalidade: Localizar o registro Anterior

        Dim flgRetorno As Boolean = False
        Dim flgPassou As Boolean = False
        Dim sCondicao, sTipoOrdem As String

        ' Navigation starts from the record currently held in the fields. Only rows of the same
        ' company dated on or before it are fetched, sorted in the reverse of the order
        ' LocalizarProximo uses.
        sCondicao = "WHERE Empresa = " & mEmpresa
        sCondicao = sCondicao & " AND [Data de Emissao] <= " & PreparaData(mDataEmissao)

        sTipoOrdem = " ORDER BY Empresa DESC, [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC,"
        sTipoOrdem += " [Ordem da Digitacao] DESC, [Numero da Conta] DESC, [Numero do Cheque] DESC"

        gSQL = PreparaSQL(sCondicao, sTipoOrdem)
        ' With 0 rows requested and no read, every matching row comes back and the reader stays
        ' open for the scan below. That is why the reader is closed and the command disposed at
        ' the end of this method.
        If Localizar(0, False, False, False) Then

            ' Rows are walked until the one matching the current field values is found; the next
            ' row in descending order is the previous record and is loaded. Example: with orders
            ' 1, 2 and 3 on one day and the object on order 2, the scan sees 3, then 2 (flag set),
            ' then loads 1. If the current row is never found, or no row follows it, False is
            ' returned and the fields stay unchanged.
            While drTabela.Read()
                If Not flgPassou Then
                    If drTabela("Data de Emissao") = mDataEmissao And _
                       drTabela("Tipo do Movimento") = mTipoMovimento And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("Ordem da Digitacao") = mOrdemDigitacao And _
                       drTabela("Numero da Conta") = mNumeroConta And _
                       drTabela("Numero do Cheque") = mNumeroCheque Then
                        flgPassou = True
                    End If
                Else
                    flgRetorno = True
                    AtribuiValor()
                    Exit While
                End If  'IF FLG PASSOU

            End While   'WHILE DRTABELA.READ()

        End If  'IF LOCALIZAR

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return flgRetorno

    End Function

    ''' <summary>
    ''' Returns the issuer and phone last recorded for an account, as Emitente &amp; "|@|" &amp;
    ''' Telefone &amp; "|@|", taken from the newest Movimento_Cheque row. A newer Baixa_Cheque row
    ''' replaces this with the bare issuer, and an empty string is returned when no row exists in
    ''' either table.
    ''' </summary>
    Public Function LocalizarConta(ByVal pConta As String) As String
        'Finalidade: Localizar o Emitente

        Dim sRetorno As String = ""
        ' Stays at the Date default when Movimento_Cheque has no row for the account, so any
        ' Baixa_Cheque row found below counts as newer.
        Dim mDtEmissaoMovimentoCheque As Date

        gSQL = "SELECT Emitente, [Data de Emissao], Telefone FROM Movimento_Cheque"
        gSQL = gSQL & " WHERE [Numero da Conta] = " & PreparaTexto(pConta)
        gSQL = gSQL & " ORDER BY [Data de Emissao] DESC"

        ' Top 1 with a descending issue date makes the single row read the most recent one. The
        ' reader is left open so its columns can be read, and it is closed just after.
        If Localizar(1, True, False, False) Then
            sRetorno = drTabela("Emitente") & "|@|"
            sRetorno = sRetorno & drTabela("Telefone") & "|@|"
            mDtEmissaoMovimentoCheque = drTabela("Data de Emissao")
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        gSQL = "SELECT Emitente, [Data de Emissao] FROM Baixa_Cheque"
        gSQL = gSQL & " WHERE [Numero da Conta] = " & PreparaTexto(pConta)
        gSQL = gSQL & " ORDER BY [Data de Emissao] DESC"

        If LocalizarB(1, True) Then
            ' The newer source wins, and on equal dates the Movimento_Cheque result is kept. The
            ' replacement holds only the issuer, with no separator or phone, so a caller splitting
            ' on "|@|" gets a single part in that case.
            If mDtEmissaoMovimentoCheque < drTabela("Data de Emissao") Then
                sRetorno = drTabela("Emitente")
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return sRetorno

    End Function

    Public Function LocalizarRegistro(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pNumeroConta As String, ByVal pNumeroCheque As String) As Boolean
        'Finalidade: Localizar o registro

        Dim flgRetorno As Boolean = False
        Dim sCondicao As String = " WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        sCondicao = sCondicao & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
        sCondicao = sCondicao & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)

        gSQL = PreparaSQL(sCondicao, "")
        ' Loads the stored row into the fields when found. When it is not found, the fields keep
        ' their previous values and False is returned.
        flgRetorno = Localizar(1, True, True, True)

        Return flgRetorno

    End Function

    ''' <summary>
    ''' Returns the highest Ordem da Digitacao already stored for the company, day, period and
    ''' movement type, or 0 when there is none. The descending sort on that column combined with Top
    ''' 1 picks this value.
    ''' </summary>
    Public Function LocalizarOrdemDigitacao(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pPeriodo As String, ByVal pTipoMovimento As String) As Short
        'Finalidade: Localizar a proxima Ordem da Digitacao

        Dim nRetorno As Short = 0
        Dim sCondicao As String = " WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        sCondicao = sCondicao & " AND Periodo = " & PreparaTexto(pPeriodo)
        sCondicao = sCondicao & " AND [Tipo do Movimento] = " & PreparaTexto(pTipoMovimento)

        Dim sTipoOrdem As String = " ORDER BY Empresa, [Data de Emissao], Periodo, [Tipo do Movimento],"
        sTipoOrdem += " [Ordem da Digitacao] DESC"

        gSQL = PreparaSQL(sCondicao, sTipoOrdem)

        If Localizar(1, True, False, False) Then
            nRetorno = drTabela("Ordem da Digitacao")
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return nRetorno

    End Function

    ''' <summary>
    ''' Loads the first record of a company, sorting ascending on date, period, movement type and
    ''' typing order and taking Top 1.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal pEmpresa As Short) As Boolean
        'Finalidade: Localizar o Primeiro registro

        Dim flgRetorno As Boolean = False
        Dim sCondicao, sTipoOrdem As String

        sCondicao = "WHERE Empresa = " & pEmpresa

        sTipoOrdem = " ORDER BY Empresa, [Data de Emissao], Periodo, [Tipo do Movimento],"
        sTipoOrdem += " [Ordem da Digitacao] ASC"

        gSQL = PreparaSQL(sCondicao, sTipoOrdem)
        flgRetorno = Localizar(1, True, True, True)

        Return flgRetorno

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: rows are sorted ascending and only dates on or after the
    ''' current one are fetched. With orders 1, 2 and 3 and the object on order 2, the fields move
    ''' to order 3; on the last record False is returned.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        'Finalidade: Localizar o próximo

        Dim flgRetorno As Boolean = False
        Dim flgPassou As Boolean = False
        Dim sCondicao, sTipoOrdem As String

        sCondicao = "WHERE Empresa = " & mEmpresa
        sCondicao = sCondicao & " AND [Data de Emissao] >= " & PreparaData(mDataEmissao)

        sTipoOrdem = " ORDER BY Empresa, [Data de Emissao], Periodo, [Tipo do Movimento],"
        sTipoOrdem += " [Ordem da Digitacao] ASC, [Numero da Conta] ASC, [Numero do Cheque] ASC"

        gSQL = PreparaSQL(sCondicao, sTipoOrdem)
        If Localizar(0, False, False, False) Then

            While drTabela.Read()
                If Not flgPassou Then
                    If drTabela("Data de Emissao") = mDataEmissao And _
                       drTabela("Tipo do Movimento") = mTipoMovimento And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("Ordem da Digitacao") = mOrdemDigitacao And _
                       drTabela("Numero da Conta") = mNumeroConta And _
                       drTabela("Numero do Cheque") = mNumeroCheque Then
                        flgPassou = True
                    End If
                Else
                    flgRetorno = True

                    Exit While
                End If  'IF flgPassou

            End While   'WHILE DRTABELA.READ()

        End If  'IF LOCALIZAR

        ' Runs after the loop but before the reader is closed, while drTabela is still positioned
        ' on the following row.
        If flgRetorno Then AtribuiValor()

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return flgRetorno

    End Function

    ''' <summary>
    ''' Loads the last record of a company by sorting every key column descending and taking Top 1.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        'Finalidade: Localiza o último movimento

        Dim flgRetorno As Boolean = False
        Dim sCondicao, sTipoOrdem As String

        sCondicao = "WHERE Empresa = " & pEmpresa

        sTipoOrdem = " ORDER BY Empresa DESC, [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC,"
        sTipoOrdem += " [Ordem da Digitacao] DESC"

        gSQL = PreparaSQL(sCondicao, sTipoOrdem)
        flgRetorno = Localizar(1, True, True, True)

        Return flgRetorno

    End Function

    ''' <summary>
    ''' Same as LocalizarUltimo but limited to rows with one CPF or CNPJ, giving that customer's
    ''' most recent cheque for the company.
    ''' </summary>
    Public Function LocalizarUltimoCpfCnpj(ByVal pEmpresa As Short, ByVal pCpfCnpj As String) As Boolean
        'Finalidade: Localizar o último por CPF/CNPJ

        Dim flgRetorno As Boolean = False
        Dim sCondicao, sTipoOrdem As String

        sCondicao = "WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & " AND [CPF CNPJ] = " & PreparaTexto(pCpfCnpj)

        sTipoOrdem = " ORDER BY Empresa DESC, [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC,"
        sTipoOrdem += " [Ordem da Digitacao] DESC"

        gSQL = PreparaSQL(sCondicao, sTipoOrdem)
        flgRetorno = Localizar(1, True, True, True)

        Return flgRetorno

    End Function

    ''' <summary>
    ''' Copies the cheque fields into MovCaixa and inserts the cash movement. When Incluir returns a
    ''' nonzero value, this keeps the number MovCaixa now holds so it can be stored in the cheque
    ''' row.
    ''' </summary>
    Public Function IncluiMovimentoCaixa() As Boolean
        'Finalidade: Incluir o Movimento do Caixa

        Dim flgRetorno As Boolean = False

        AtualizaMovCaixa()
        If MovCaixa.Incluir <> 0 Then
            flgRetorno = True
            mNumeroMovimentoCaixa = MovCaixa.NumeroMovimento
        End If

        Return flgRetorno

    End Function

    Public Function Incluir() As Boolean
        'Finalidade: Incluir um novo registro

        Dim flgRetorno As Boolean = False

        ' The cash movement is created first so its number is available for the Numero do
        ' Movimento do Caixa column. If creating it fails, nothing is inserted and False is
        ' returned.
        If IncluiMovimentoCaixa() Then

            Try
                gSQL = "INSERT INTO Movimento_Cheque ( Empresa, [Data de Emissao], [Numero da Conta], [Numero do Cheque], Periodo, "
                gSQL += "[Tipo do Movimento], Valor, [Data do Vencimento], Emitente, [Ordem da Digitacao], "
                gSQL += "[Codigo de Barra 1], [Codigo de Barra 2], [Codigo de Barra 3], [Banco Agencia], Telefone, "
                gSQL += "[Numero do Movimento do Caixa], [Codigo do Vendedor], [CPF CNPJ], [Numero da Ilha], "
                gSQL += "[Data da Custodia] ) VALUES ( "
                ' The values follow the order of the column list above. Each call supplies one
                ' value plus its trailing separator, and the last call closes the parenthesis.
                sqlNumero(1, mEmpresa, ", ")
                sqlData(1, mDataEmissao, ", ")
                sqlTexto(1, mNumeroConta, ", ")
                sqlTexto(1, mNumeroCheque, ", ")
                sqlTexto(1, mPeriodo, ", ")
                sqlTexto(1, mTipoMovimento, ", ")
                sqlValor(1, mValor, ", ")
                sqlData(1, mDataVencimento, ", ")
                sqlTexto(1, mEmitente, ", ")
                sqlNumero(1, mOrdemDigitacao, ", ")
                sqlTexto(1, mCodigoBarra1, ", ")
                sqlTexto(1, mCodigoBarra2, ", ")
                sqlTexto(1, mCodigoBarra3, ", ")
                sqlTexto(1, mBancoAgencia, ", ")
                sqlTexto(1, mTelefone, ", ")
                sqlNumero(1, mNumeroMovimentoCaixa, ", ")
                sqlNumero(1, mCodigoVendedor, ", ")
                sqlTexto(1, mCPFCNPJ, ", ")
                sqlNumero(1, mNumeroIlha, ", ")
                sqlData(1, mDataCustodia, " )")

                cmd = New OleDbCommand(gSQL, gConn)

                If cmd.ExecuteNonQuery > 0 Then
                    flgRetorno = True
                End If

            Catch
                MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                cmd.Dispose()
            End Try

            'Remove o movimento do caixa quando o cheque não foi gravado
            If Not flgRetorno Then MovCaixa.Excluir(mEmpresa, mDataEmissao, mNumeroMovimentoCaixa)

        End If

        Return flgRetorno

    End Function

    ''' <summary>
    ''' Sums Valor over one company, day, period and movement type.
    ''' </summary>
    Public Function TotalPeriodo(ByVal pEmpresa As Short, ByVal pDataEmissao As Date, ByVal pPeriodo As String, ByVal pTipoMovimento As String) As Decimal
        'Finalidade: Totaliza o período

        Dim dRetorno As Decimal = 0

        gSQL = "SELECT SUM(Valor) as Total FROM Movimento_Cheque"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
        gSQL = gSQL & " AND [Tipo do Movimento] = " & PreparaTexto(pTipoMovimento)

        ' With 0 no TOP is inserted, and the aggregate query yields one row. SUM over no matching
        ' rows is NULL, which the IsDBNull test turns into a result of 0.
        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela("Total")) Then
                dRetorno = drTabela("Total")
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return dRetorno

    End Function

    Public Function TotalAbertoCpf(ByVal pCpfCnpj As String, ByVal pDataBase As Date) As Decimal
        'Finalidade: Totaliza em aberto por CPF ou CNPJ

        Dim dRetorno As Decimal = 0

        gSQL = "SELECT SUM(Valor) AS Total FROM Movimento_Cheque"
        gSQL = gSQL & " WHERE [CPF CNPJ] = " & PreparaTexto(pCpfCnpj)
        ' Only cheques due strictly after the base date are summed, so one due on the base date
        ' itself is excluded. There is no Empresa condition, so the total spans all companies.
        gSQL = gSQL & " AND [Data do Vencimento] > " & PreparaData(pDataBase)

        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela("Total")) Then
                dRetorno = drTabela("Total")
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return dRetorno

    End Function

    ''' <summary>
    ''' Fills a DataSet with whatever query is passed and names the table Movimento_Cheque. On an
    ''' error the message is shown and the function returns Nothing, because MontaDS is assigned
    ''' only after Fill succeeds.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        'Finalidade: Montar um dataset

        Dim dsTabela As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "Movimento_Cheque")
            MontaDS = dsTabela

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
        End Try

    End Function

    '------------------------------------------------------- 
    'Métodos Priváveis
    '-------------------------------------------------------

    Private Function AlteraMovimentoCaixa() As Boolean
        'Finalidade: Alterar o Movimento do Caixa

        Dim flgRetorno As Boolean = False

        ' Without a linked cash movement there is nothing to alter, and returning True lets
        ' Alterar proceed with the cheque row.
        If mNumeroMovimentoCaixa > 0 Then
            AtualizaMovCaixa()
            If MovCaixa.Alterar(mEmpresa, mDataEmissao, mNumeroMovimentoCaixa) Then
                flgRetorno = True
                mNumeroMovimentoCaixa = MovCaixa.NumeroMovimento
            End If
        Else
            flgRetorno = True
        End If

        Return flgRetorno

    End Function

    ''' <summary>
    ''' Copies the current row of drTabela into the properties. The reader must be open, positioned
    ''' on a row, and built from the full column list of PreparaSQL, since all twenty columns are
    ''' read by name.
    ''' </summary>
    Private Sub AtribuiValor()
        'Finalidade: Atualizar as propriedades do objeto

        Empresa = drTabela("Empresa")
        DataEmissao = drTabela("Data de Emissao")
        NumeroConta = drTabela("Numero da Conta")
        NumeroCheque = drTabela("Numero do Cheque")
        Periodo = drTabela("Periodo")
        TipoMovimento = drTabela("Tipo do Movimento")
        Valor = drTabela("Valor")
        ' Only the two dates are tested for DBNull; a missing date becomes CDate("00:00:00"), a
        ' midnight time on the default date. The other columns are expected to hold values.
        If IsDBNull(drTabela("Data do Vencimento")) Then
            DataVencimento = CDate("00:00:00")
        Else
            DataVencimento = drTabela("Data do Vencimento")
        End If
        Emitente = drTabela("Emitente")
        OrdemDigitacao = drTabela("Ordem da Digitacao")
        CodigoBarra1 = drTabela("Codigo de Barra 1")
        CodigoBarra2 = drTabela("Codigo de Barra 2")
        CodigoBarra3 = drTabela("Codigo de Barra 3")
        BancoAgencia = drTabela("Banco Agencia")
        Telefone = drTabela("Telefone")
        NumeroMovimentoCaixa = drTabela("Numero do Movimento do Caixa")
        CodigoVendedor = drTabela("Codigo do Vendedor")
        CPFCNPJ = drTabela("CPF CNPJ")
        NumeroIlha = drTabela("Numero da Ilha")
        If IsDBNull(drTabela("Data da Custodia")) Then
            DataCustodia = CDate("00:00:00")
        Else
            DataCustodia = drTabela("Data da Custodia")
        End If

    End Sub

    ''' <summary>
    ''' Fills MovCaixa from the cheque fields before each insert or alter. The history code, credit
    ''' account and movement type are fixed values, and the debit account is left blank.
    ''' </summary>
    Private Sub AtualizaMovCaixa()
        'Finalidade: Atualizar as propriedades do Movimento do Caixa

        MovCaixa.Empresa = mEmpresa
        MovCaixa.Data = mDataEmissao
        MovCaixa.NumeroMovimento = mNumeroMovimentoCaixa
        MovCaixa.Valor = mValor
        MovCaixa.NumeroDocumento = mNumeroCheque
        MovCaixa.CodigoHistorico = 4
        ' The complement is the due date as text, then " - ", then at most the first 37 characters
        ' of the issuer. A shorter issuer is returned whole by Mid.
        MovCaixa.Complemento = mDataVencimento & " - " & Mid(mEmitente, 1, 37)
        MovCaixa.NumeroContaDebito = ""
        MovCaixa.NumeroContaCredito = 1109
        MovCaixa.TipoMovimento = 2

    End Sub

    ''' <summary>
    ''' Same TOP insertion and first read as Localizar, but it never loads the fields or closes
    ''' anything. LocalizarConta reads Baixa_Cheque columns through it, which AtribuiValor does not
    ''' map.
    ''' </summary>
    Private Function AtualizaRecordsetB(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
        'Finalidade: Atualiza um novo recordset

        Dim flgRetorno As Boolean = False
        Dim nLen As Short = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' gSQL must begin with SELECT: the first six characters are kept and " TOP n" is
            ' inserted after them. For example, "SELECT Emitente FROM ..." with 1 becomes "SELECT
            ' TOP 1 Emitente FROM ...", and gSQL itself is rewritten.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & pQtdRegistro & Mid(gSQL, 7, nLen - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then
                    flgRetorno = True
                End If
            Else
                flgRetorno = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordsetB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return flgRetorno

    End Function

    ''' <summary>
    ''' Runs gSQL as a reader, controlled by four flags. pQtdRegistro above zero limits the rows,
    ''' and pLeRegistro reads the first row so that True means a row exists. pAtribuiValor loads
    ''' that row into the fields, and pFecha closes the reader and disposes the command before
    ''' returning.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, _
                               ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        'Finalidade: Atualiza um novo recordset

        Dim flgRetorno As Boolean = False
        Dim nLen As Short = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Same insertion as in AtualizaRecordsetB. PreparaSQL and every query in this class
            ' start with SELECT, so the six-character split always falls right after that keyword.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, nLen - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then
                    flgRetorno = True
                    If pAtribuiValor Then AtribuiValor()

                End If
            Else
                ' Without a read, True only means the query ran; callers then read or scan
                ' drTabela themselves.
                flgRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' When pFecha is False, the reader and command stay open for the caller. The caller
            ' must close them before another query replaces drTabela and cmd.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If

        End Try

        Return flgRetorno

    End Function

    ''' <summary>
    ''' Thin wrapper that returns the result of AtualizaRecordsetB unchanged.
    ''' </summary>
    Private Function LocalizarB(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
        'Finalidade: Atualiza um novo recordset

        Dim flgRetorno As Boolean = False

        If AtualizaRecordsetB(pQtdRegistro, pLeRegistro) Then
            flgRetorno = True
        End If

        Return flgRetorno

    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        'Finalidade: Montar o SQL

        Dim flgRetorno As String
        Dim sConsultaSQL, sCampos As String

        ' The column list matches the twenty names AtribuiValor reads, so any column added here or
        ' there must be added to both.
        sCampos = "Empresa, [Data de Emissao], [Numero da Conta], [Numero do Cheque], Periodo, "
        sCampos += "[Tipo do Movimento], Valor, [Data do Vencimento], Emitente, [Ordem da Digitacao], "
        sCampos += "[Codigo de Barra 1], [Codigo de Barra 2], [Codigo de Barra 3], [Banco Agencia], "
        sCampos += "Telefone, [Numero do Movimento do Caixa], [Codigo do Vendedor], [CPF CNPJ], "
        sCampos += "[Numero da Ilha], [Data da Custodia] "

        sConsultaSQL = "SELECT " & sCampos & " FROM Movimento_Cheque " & pCondicao & " " & pTipoOrdem

        ' Trim removes the trailing space left when no ordering is given. The result starts with
        ' "SELECT", which the TOP insertion in Localizar relies on.
        flgRetorno = Trim(sConsultaSQL)

        Return flgRetorno

    End Function


End Class
