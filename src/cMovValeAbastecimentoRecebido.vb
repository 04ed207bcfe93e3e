' Maps one row of Movimento_Vale_Abastecimento_Recebido onto the properties of this class and
' moves vouchers between that table and Movimento_Vale_Abastecimento_Emitido. Writes build SQL
' text in the shared gSQL, with numbers and dates placed inline and the six text columns bound as
' positional OleDb parameters. Incluir inserts a received row and then deletes the matching
' emitted row, while Excluir deletes a received row and copies the current fields back into the
' emitted table. Lookups run through Localizar, which executes gSQL on gConn and can copy the
' first row into the fields through AtribuiValor. The reader and command are class fields, so
' callers that ask Localizar to keep them open must close them afterwards, and Excluir needs the
' fields to already hold the row being removed.
Imports System.data.oleDb
Imports System.Windows.Forms
Public Class cMovValeAbastecimentoRecebido
    ''' <summary>
    ''' Together with mNumero and mDataRecebimento this forms the key that Alterar, Excluir and
    ''' LocalizarCodigo match on.
    ''' </summary>
    Private mEmpresa As Short
    ''' <summary>
    ''' ExcluirEmitido finds the emitted row by Empresa, Numero and this value, not by the receipt
    ''' date.
    ''' </summary>
    Private mData As Date
    Private mTipoMovimento As Short
    Private mPeriodo As Short
    Private mNumero As Integer
    Private mValor As Decimal
    Private mCodigoFuncionario As Integer
    Private mDataRecebimento As Date
    Private mTipoMovimentoRecebimento As Short
    Private mPeriodoRecebimento As Short
    Private mNumeroMovimentoCaixa As Integer
    Private mNumeroMovimentoCaixaRecebido As Integer
    Private mNumeroIlha As Short
    Private mNumeroIlhaRecebimento As Short
    Private mTipoDocumentoOrigem As Short
    Private mNumeroDocumentoOrigem As String
    Private mNomeEmitenteOrigem As String
    Private mValorDocumentoOrigem As Decimal
    Private mVeiculoOrigem As String
    Private mPlacaOrigem As String
    Private mNomeMotoristaOrigem As String
    ''' <summary>
    ''' For this and the other five string fields, Nothing is written as DBNull by
    ''' AdicionaParametroTexto, and LeTexto turns a null column back into Nothing, so nulls survive
    ''' a read and write cycle.
    ''' </summary>
    Private mNominalA As String
    ''' <summary>
    ''' Used only by MontaDS, which replaces it on every call.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared by Localizar, AtribuiValor, LeTexto and the navigation methods; AtribuiValor and
    ''' LeTexto read its current row, so it must be open and positioned on a row when they run.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Replaced by each statement; when Localizar is called with pFecha False it stays live until
    ''' the calling method disposes it.
    ''' </summary>
    Private cmd As oleDbCommand

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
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
    Public Property TipoMovimento() As Short
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As Short)
            mTipoMovimento = Value
        End Set
    End Property
    Public Property Periodo() As Short
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
        End Set
    End Property
    Public Property Numero() As Integer
        Get
            Numero = mNumero
        End Get
        Set(ByVal Value As Integer)
            mNumero = Value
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
    Public Property CodigoFuncionario() As Integer
        Get
            CodigoFuncionario = mCodigoFuncionario
        End Get
        Set(ByVal Value As Integer)
            mCodigoFuncionario = Value
        End Set
    End Property
    Public Property DataRecebimento() As Date
        Get
            DataRecebimento = mDataRecebimento
        End Get
        Set(ByVal Value As Date)
            mDataRecebimento = Value
        End Set
    End Property
    Public Property TipoMovimentoRecebimento() As Short
        Get
            TipoMovimentoRecebimento = mTipoMovimentoRecebimento
        End Get
        Set(ByVal Value As Short)
            mTipoMovimentoRecebimento = Value
        End Set
    End Property
    Public Property PeriodoRecebimento() As Short
        Get
            PeriodoRecebimento = mPeriodoRecebimento
        End Get
        Set(ByVal Value As Short)
            mPeriodoRecebimento = Value
        End Set
    End Property
    Public Property NumeroMovimentoCaixa() As Integer
        Get
            NumeroMovimentoCaixa = mNumeroMovimentoCaixa
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoCaixa = Value
        End Set
    End Property
    Public Property NumeroMovimentoCaixaRecebido() As Integer
        Get
            NumeroMovimentoCaixaRecebido = mNumeroMovimentoCaixaRecebido
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoCaixaRecebido = Value
        End Set
    End Property
    Public Property NumeroIlha() As Short
        Get
            NumeroIlha = mNumeroIlha
        End Get
        Set(ByVal Value As Short)
            mNumeroIlha = Value
        End Set
    End Property
    Public Property NumeroIlhaRecebimento() As Short
        Get
            NumeroIlhaRecebimento = mNumeroIlhaRecebimento
        End Get
        Set(ByVal Value As Short)
            mNumeroIlhaRecebimento = Value
        End Set
    End Property
    Public Property TipoDocumentoOrigem() As Short
        Get
            TipoDocumentoOrigem = mTipoDocumentoOrigem
        End Get
        Set(ByVal Value As Short)
            mTipoDocumentoOrigem = Value
        End Set
    End Property
    Public Property NumeroDocumentoOrigem() As String
        Get
            NumeroDocumentoOrigem = mNumeroDocumentoOrigem
        End Get
        Set(ByVal Value As String)
            mNumeroDocumentoOrigem = Value
        End Set
    End Property
    Public Property NomeEmitenteOrigem() As String
        Get
            NomeEmitenteOrigem = mNomeEmitenteOrigem
        End Get
        Set(ByVal Value As String)
            mNomeEmitenteOrigem = Value
        End Set
    End Property
    Public Property ValorDocumentoOrigem() As Decimal
        Get
            ValorDocumentoOrigem = mValorDocumentoOrigem
        End Get
        Set(ByVal Value As Decimal)
            mValorDocumentoOrigem = Value
        End Set
    End Property
    Public Property VeiculoOrigem() As String
        Get
            VeiculoOrigem = mVeiculoOrigem
        End Get
        Set(ByVal Value As String)
            mVeiculoOrigem = Value
        End Set
    End Property
    Public Property PlacaOrigem() As String
        Get
            PlacaOrigem = mPlacaOrigem
        End Get
        Set(ByVal Value As String)
            mPlacaOrigem = Value
        End Set
    End Property
    Public Property NomeMotoristaOrigem() As String
        Get
            NomeMotoristaOrigem = mNomeMotoristaOrigem
        End Get
        Set(ByVal Value As String)
            mNomeMotoristaOrigem = Value
        End Set
    End Property
    Public Property NominalA() As String
        Get
            NominalA = mNominalA
        End Get
        Set(ByVal Value As String)
            mNominalA = Value
        End Set
    End Property
    ''' <summary>
    ''' The SET list comes from the fields but the WHERE clause from the arguments, so the key can
    ''' be changed. For example, load with LocalizarCodigo(1, 10, d), set Numero = 11 and call
    ''' Alterar(1, 10, d). The method returns True only when at least one row was updated.
    ''' </summary>
    Public Function Alterar(ByVal nEmpresa As Short, ByVal nNumero As Integer, _
         ByVal nDataRecebimento As Date) As Boolean
        Dim Ret As Boolean = False
        Try
            gSQL = "UPDATE Movimento_Vale_Abastecimento_Recebido SET "
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlNumero(2, ", [Tipo de Movimento] = ", mTipoMovimento)
            sqlNumero(2, ", Periodo = ", mPeriodo)
            sqlNumero(2, ", Numero = ", mNumero)
            sqlvalor(2, ", Valor = ", mValor)
            sqlNumero(2, ", [Codigo do Funcionario] = ", mCodigoFuncionario)
            sqlData(2, ", [Data do Recebimento] = ", mDataRecebimento)
            sqlNumero(2, ", [Tipo de Movimento do Recebimento] = ", mTipoMovimentoRecebimento)
            sqlNumero(2, ", [Periodo do Recebimento] = ", mPeriodoRecebimento)
            sqlNumero(2, ", [Numero do Movimento do Caixa] = ", mNumeroMovimentoCaixa)
            sqlNumero(2, ", [Numero do Movimento do Caixa Recebido] = ", mNumeroMovimentoCaixaRecebido)
            sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha)
            sqlNumero(2, ", [Numero da Ilha do Recebimento] = ", mNumeroIlhaRecebimento)
            sqlNumero(2, ", [Tipo do Documento de Origem] = ", mTipoDocumentoOrigem)
            ' OleDb binds ? placeholders by position, so the AdicionaParametroTexto calls below
            ' must follow the order in which these placeholders appear in the statement.
            gSQL = gSQL & ", [Numero do Documento de Origem] = ?"
            gSQL = gSQL & ", [Nome do Emitente da Origem] = ?"
            sqlvalor(2, ", [Valor do Documento de Origem] = ", mValorDocumentoOrigem)
            gSQL = gSQL & ", [Veiculo da Origem] = ?"
            gSQL = gSQL & ", [Placa da Origem] = ?"
            gSQL = gSQL & ", [Nome do Motorista da Origem] = ?"
            gSQL = gSQL & ", [Nominal a] = ?"

            ' The original key from the arguments, so the row is still found after its key fields
            ' were edited.
            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Numero = " & nNumero
            gSQL = gSQL & " AND [Data do Recebimento] = " & PreparaData(nDataRecebimento)

            cmd = New OleDbCommand(gSQL, gConn)
            AdicionaParametroTexto(cmd, mNumeroDocumentoOrigem)
            AdicionaParametroTexto(cmd, mNomeEmitenteOrigem)
            AdicionaParametroTexto(cmd, mVeiculoOrigem)
            AdicionaParametroTexto(cmd, mPlacaOrigem)
            AdicionaParametroTexto(cmd, mNomeMotoristaOrigem)
            AdicionaParametroTexto(cmd, mNominalA)
            If cmd.ExecuteNonQuery > 0 Then Ret = True

        Catch ex As Exception
            ' Any failure shows the message and returns False; Finally still disposes the command.
            MessageBox.Show(Err.Description, "Erro: Alterar", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Alterar = Ret
    End Function
    ''' <summary>
    ''' The delete uses the arguments, but IncluirEmitido then inserts a row built from the fields,
    ''' so the fields must hold the row being removed, for example after LocalizarCodigo. If the
    ''' delete fails or matches nothing, no insert happens. If the insert fails, the delete has
    ''' already run and the result is False.
    ''' </summary>
    Public Function Excluir(ByVal nEmpresa As Short, ByVal nNumero As Integer, _
             ByVal nDataRecebimento As Date) As Boolean
        Dim Ret As Boolean = False
        Try
            gSQL = "DELETE FROM Movimento_Vale_Abastecimento_Recebido"
            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Numero = " & nNumero
            gSQL = gSQL & " AND [Data do Recebimento] = " & PreparaData(nDataRecebimento)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery = 0 Then
                ' Leaves with the default False; Finally still disposes cmd before returning.
                Exit Function
            End If
        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        Finally
            cmd.Dispose()
        End Try
        If IncluirEmitido() Then Ret = True
        Excluir = Ret
    End Function
    ''' <summary>
    ''' Inserts the received row from the fields, then ExcluirEmitido removes the emitted row with
    ''' the same Empresa, Numero and Data. The result is True only if both statements affect a row.
    ''' </summary>
    Public Function Incluir() As Boolean
        Dim Ret As Boolean = False
        Try
            gSQL = "INSERT INTO Movimento_Vale_Abastecimento_Recebido ( Empresa, Data, [Tipo de Movimento], Periodo, Numero, "
            gSQL = gSQL & "Valor, [Codigo do Funcionario], [Data do Recebimento], [Tipo de Movimento do Recebimento], [Periodo do Recebimento], "
            gSQL = gSQL & "[Numero do Movimento do Caixa], [Numero do Movimento do Caixa Recebido], [Numero da Ilha], [Numero da Ilha do Recebimento], [Tipo do Documento de Origem], "
            gSQL = gSQL & "[Numero do Documento de Origem], [Nome do Emitente da Origem], [Valor do Documento de Origem], [Veiculo da Origem], [Placa da Origem], "
            gSQL = gSQL & "[Nome do Motorista da Origem], [Nominal a] ) VALUES ( "
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlNumero(1, mTipoMovimento, ", ")
            sqlNumero(1, mPeriodo, ", ")
            sqlNumero(1, mNumero, ", ")
            sqlvalor(1, mValor, ", ")
            sqlNumero(1, mCodigoFuncionario, ", ")
            sqlData(1, mDataRecebimento, ", ")
            sqlNumero(1, mTipoMovimentoRecebimento, ", ")
            sqlNumero(1, mPeriodoRecebimento, ", ")
            sqlNumero(1, mNumeroMovimentoCaixa, ", ")
            sqlNumero(1, mNumeroMovimentoCaixaRecebido, ", ")
            sqlNumero(1, mNumeroIlha, ", ")
            sqlNumero(1, mNumeroIlhaRecebimento, ", ")
            sqlNumero(1, mTipoDocumentoOrigem, ", ")
            ' These two placeholders are the document number and issuer name; the document value
            ' follows inline, and the last four placeholders are vehicle, plate, driver and
            ' Nominal a, matching the parameter order below.
            gSQL = gSQL & "?, "
            gSQL = gSQL & "?, "
            sqlvalor(1, mValorDocumentoOrigem, ", ")
            gSQL = gSQL & "?, "
            gSQL = gSQL & "?, "
            gSQL = gSQL & "?, "
            gSQL = gSQL & "? )"

            cmd = New OleDbCommand(gSQL, gConn)
            AdicionaParametroTexto(cmd, mNumeroDocumentoOrigem)
            AdicionaParametroTexto(cmd, mNomeEmitenteOrigem)
            AdicionaParametroTexto(cmd, mVeiculoOrigem)
            AdicionaParametroTexto(cmd, mPlacaOrigem)
            AdicionaParametroTexto(cmd, mNomeMotoristaOrigem)
            AdicionaParametroTexto(cmd, mNominalA)
            If cmd.ExecuteNonQuery = 0 Then
                Exit Function
            End If

        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: Incluir", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        Finally
            cmd.Dispose()
        End Try
        ' Returns False when no emitted row matches, even though the insert above has already run
        ' as a separate statement.
        If ExcluirEmitido() Then Ret = True
        Incluir = Ret
    End Function
    ''' <summary>
    ''' Copies only the columns the emitted table has; the receipt date, receipt movement type and
    ''' period, received cash movement number and receipt island are not carried over. Returns True
    ''' when the insert affects a row, otherwise False.
    ''' </summary>
    Public Function IncluirEmitido() As Boolean
        Try
            gSQL = "INSERT INTO Movimento_Vale_Abastecimento_Emitido ( Empresa, Data, [Tipo de Movimento], Periodo, Numero, "
            gSQL = gSQL & "Valor, [Codigo do Funcionario], [Numero do Movimento do Caixa], [Numero da Ilha], [Nominal a], "
            gSQL = gSQL & "[Tipo do Documento de Origem], [Numero do Documento de Origem], [Nome do Emitente da Origem], [Valor do Documento de Origem], [Veiculo da Origem], "
            gSQL = gSQL & "[Placa da Origem], [Nome do Motorista da Origem] ) VALUES ( "
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlNumero(1, mTipoMovimento, ", ")
            sqlNumero(1, mPeriodo, ", ")
            sqlNumero(1, mNumero, ", ")
            sqlvalor(1, mValor, ", ")
            sqlNumero(1, mCodigoFuncionario, ", ")
            sqlNumero(1, mNumeroMovimentoCaixa, ", ")
            sqlNumero(1, mNumeroIlha, ", ")
            ' Nominal a is tenth in this column list, ahead of the document fields, so its
            ' parameter is added first here, unlike in Alterar and Incluir.
            gSQL = gSQL & "?, "
            sqlNumero(1, mTipoDocumentoOrigem, ", ")
            gSQL = gSQL & "?, "
            gSQL = gSQL & "?, "
            sqlvalor(1, mValorDocumentoOrigem, ", ")
            gSQL = gSQL & "?, "
            gSQL = gSQL & "?, "
            gSQL = gSQL & "? )"

            cmd = New OleDbCommand(gSQL, gConn)
            AdicionaParametroTexto(cmd, mNominalA)
            AdicionaParametroTexto(cmd, mNumeroDocumentoOrigem)
            AdicionaParametroTexto(cmd, mNomeEmitenteOrigem)
            AdicionaParametroTexto(cmd, mVeiculoOrigem)
            AdicionaParametroTexto(cmd, mPlacaOrigem)
            AdicionaParametroTexto(cmd, mNomeMotoristaOrigem)
            If cmd.ExecuteNonQuery > 0 Then IncluirEmitido = True

        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: IncluirEmitido", _
         MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns True and loads the record that comes just before the current one in receipt date and
    ''' Numero order within mEmpresa. It relies on mDataRecebimento and mNumero identifying the
    ''' current row.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False
        Dim mCondicao As String
        Dim mAchou As Boolean = False

        mCondicao = " WHERE Empresa = " & mEmpresa
        mCondicao = mCondicao & " AND [Data do Recebimento] <= " & PreparaData(mDataRecebimento)

        gSQL = PreparaSQL(mCondicao, "ORDER BY [Data do Recebimento] DESC, Numero DESC")

        ' Reads the rows ending at the current receipt date, newest first, and takes the row
        ' right after the current one.
        If Localizar(0, False, False, False) Then
            ' Example: the rows (d1,5), (d2,3) and (d2,7) with current (d2,3) are read as (d2,7),
            ' (d2,3), (d1,5). The first row is skipped, the second matches, and the third, (d1,5),
            ' is the result.
            Do While drTabela.Read
                If Not mAchou Then
                    If drTabela("Data do Recebimento") = mDataRecebimento And drTabela("Numero") = mNumero Then mAchou = True
                Else
                    LocalizarAnterior = True
                    Exit Do
                End If
            Loop
        End If
        ' The fields change only when a previous row exists; otherwise they stay on the current
        ' record and the result is False.
        If LocalizarAnterior Then
            AtribuiValor()
        End If
        ' Localizar was told not to close, so the reader and command are released here.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Top 1 exact-key lookup; on a hit the fields are loaded and the reader is closed inside
    ''' Localizar.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal nEmpresa As Short, ByVal nNumero As Integer, _
                                    ByVal nDataRecebimento As Date) As Boolean
        LocalizarCodigo = False
        Dim mCondicao As String

        mCondicao = " WHERE Empresa = " & nEmpresa
        mCondicao = mCondicao & " AND Numero = " & nNumero
        mCondicao = mCondicao & " AND [Data do Recebimento] = " & PreparaData(nDataRecebimento)

        gSQL = PreparaSQL(mCondicao, "")

        If Localizar(1, True, True, True) Then LocalizarCodigo = True
    End Function
    ''' <summary>
    ''' Returns how many received rows share Empresa and Numero. When there is at least one, the
    ''' fields are loaded with the row that has the latest Data. For example, three matches return
    ''' 3, with the fields holding the newest of them.
    ''' </summary>
    Public Function LocalizarCodigoExistente(ByVal nEmpresa As Short, ByVal nNumero As Integer) As Integer
        LocalizarCodigoExistente = 0
        Dim mCondicao As String

        ' SUM(1) yields the row count, and it gives NULL rather than 0 when nothing matches, which
        ' is why the result is checked with IsDBNull.
        gSQL = "SELECT SUM(1) as Total FROM Movimento_Vale_Abastecimento_Recebido"
        gSQL = gSQL & " WHERE Empresa = " & nEmpresa
        gSQL = gSQL & " AND Numero = " & nNumero

        ' A count of 0 keeps Top out of the aggregate query; the single row is read without
        ' AtribuiValor and the reader stays open, so Total can be read next.
        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela("Total")) Then LocalizarCodigoExistente = drTabela("Total")
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        If LocalizarCodigoExistente > 0 Then
            mCondicao = " WHERE Empresa = " & nEmpresa
            mCondicao = mCondicao & " AND Numero = " & nNumero

            ' The result of this lookup is ignored; the function still returns the count found
            ' above.
            gSQL = PreparaSQL(mCondicao, "ORDER BY Data DESC")

            If Localizar(1, True, True, True) Then
            End If
        End If
    End Function
    ''' <summary>
    ''' Matches on the Data column instead of Data do Recebimento, so it finds a row by its original
    ''' date.
    ''' </summary>
    Public Function LocalizarNumeroData(ByVal nEmpresa As Short, ByVal nNumero As Integer, _
            ByVal nData As Date) As Boolean
        LocalizarNumeroData = False

        Dim mCondicao As String

        mCondicao = " WHERE Empresa = " & nEmpresa
        mCondicao = mCondicao & " AND Numero = " & nNumero
        mCondicao = mCondicao & " AND Data = " & PreparaData(nData)

        gSQL = PreparaSQL(mCondicao, "")

        If Localizar(1, True, True, True) Then LocalizarNumeroData = True
    End Function
    ''' <summary>
    ''' Filters on the mEmpresa field, so Empresa must be set before the call, whereas
    ''' LocalizarUltimo takes the company as an argument.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False
        Dim mCondicao As String

        mCondicao = " WHERE Empresa = " & mEmpresa

        gSQL = PreparaSQL(mCondicao, "ORDER BY [Data do Recebimento] ASC, Numero ASC")

        If Localizar(1, True, True, True) Then LocalizarPrimeiro = True
    End Function
    ''' <summary>
    ''' Mirror of LocalizarAnterior with an ascending order and &gt;= on the receipt date.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False
        Dim mCondicao As String
        Dim mAchou As Boolean = False

        mCondicao = " WHERE Empresa = " & mEmpresa
        mCondicao = mCondicao & " AND [Data do Recebimento] >= " & PreparaData(mDataRecebimento)

        gSQL = PreparaSQL(mCondicao, "ORDER BY [Data do Recebimento] ASC, Numero ASC")

        If Localizar(0, False, False, False) Then
            ' Example: with current (d2,3), the filtered rows (d2,3) and (d2,7) are read in that
            ' order; the first matches, so (d2,7) is loaded.
            Do While drTabela.Read
                If Not mAchou Then
                    If drTabela("Data do Recebimento") = mDataRecebimento And drTabela("Numero") = mNumero Then mAchou = True
                Else
                    LocalizarProximo = True
                    Exit Do
                End If
            Loop
        End If
        If LocalizarProximo Then
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
    End Function
    ''' <summary>
    ''' Top 1 in descending receipt date and Numero order gives the newest record of nEmpresa.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean
        LocalizarUltimo = False
        Dim mCondicao As String

        mCondicao = " WHERE Empresa = " & nEmpresa

        gSQL = PreparaSQL(mCondicao, "ORDER BY [Data do Recebimento] DESC, Numero DESC")

        If Localizar(1, True, True, True) Then LocalizarUltimo = True
    End Function
    ''' <summary>
    ''' Runs whatever SQL the caller passes and names the filled table
    ''' Movimento_Vale_Abastecimento_Recebido. On failure MontaDS is never assigned, so the caller
    ''' receives Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Movimento_Vale_Abastecimento_Recebido")
            MontaDS = ds
        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Requires drTabela to be positioned on a row with every column that PreparaSQL selects. Only
    ''' Data gets a null fallback and the text columns go through LeTexto; every other column is
    ''' assigned directly, so a null there raises a conversion error.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela("Empresa")
        If IsDBNull(drTabela("Data")) Then
            ' The string converts to a Date with only a midnight time part, leaving the date at
            ' the Date type's default.
            Data = "00:00:00"
        Else
            Data = drTabela("Data")
        End If
        TipoMovimento = drTabela("Tipo de Movimento")
        Periodo = drTabela("Periodo")
        Numero = drTabela("Numero")
        Valor = drTabela("Valor")
        CodigoFuncionario = drTabela("Codigo do Funcionario")
        DataRecebimento = drTabela("Data do Recebimento")
        TipoMovimentoRecebimento = drTabela("Tipo de Movimento do Recebimento")
        PeriodoRecebimento = drTabela("Periodo do Recebimento")
        NumeroMovimentoCaixa = drTabela("Numero do Movimento do Caixa")
        NumeroMovimentoCaixaRecebido = drTabela("Numero do Movimento do Caixa Recebido")
        NumeroIlha = drTabela("Numero da Ilha")
        NumeroIlhaRecebimento = drTabela("Numero da Ilha do Recebimento")
        TipoDocumentoOrigem = drTabela("Tipo do Documento de Origem")
        NumeroDocumentoOrigem = LeTexto("Numero do Documento de Origem")
        NomeEmitenteOrigem = LeTexto("Nome do Emitente da Origem")
        ValorDocumentoOrigem = drTabela("Valor do Documento de Origem")
        VeiculoOrigem = LeTexto("Veiculo da Origem")
        PlacaOrigem = LeTexto("Placa da Origem")
        NomeMotoristaOrigem = LeTexto("Nome do Motorista da Origem")
        NominalA = LeTexto("Nominal a")
    End Sub
    ''' <summary>
    ''' Reads one column of the current reader row, returning Nothing for DBNull and the column
    ''' converted with CStr otherwise.
    ''' </summary>
    Private Function LeTexto(ByVal pCampo As String) As String
        If IsDBNull(drTabela(pCampo)) Then Return Nothing
        Return CStr(drTabela(pCampo))
    End Function
    ''' <summary>
    ''' Runs gSQL, optionally limiting it with Top pQtdRegistro. With pLeRegistro it reads the first
    ''' row and, with pAtribuiValor, loads it into the fields. With pFecha it closes the reader and
    ''' command. The result is False if the query throws, or if a requested read finds no row.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, _
                ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim mPos As Short
        Dim mAchou As Boolean = False
        mPos = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Text is spliced after the first six characters, which assumes gSQL starts with
            ' SELECT. For example, with a count of 1, "SELECT Empresa, ..." becomes "SELECT Top 1
            ' Empresa, ...", because Mid from character 7 keeps the following space.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, mPos - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                If drTabela.Read Then
                    mAchou = True
                    If pAtribuiValor Then AtribuiValor()
                End If
            Else
                ' Without a read, True only means the query ran; the caller walks drTabela itself.
                mAchou = True
            End If
        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' With pFecha False, both the reader and the command are left open for the caller to
            ' close.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
        Localizar = mAchou
    End Function
    ''' <summary>
    ''' Trim drops the trailing space left when pTipoOrdem is empty. The result always begins with
    ''' SELECT, which the Top splice in Localizar depends on.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim mSQL As String
        mSQL = Trim("SELECT Empresa, Data, [Tipo de Movimento], Periodo, Numero, Valor, [Codigo do Funcionario], [Data do Recebimento], [Tipo de Movimento do Recebimento], [Periodo do Recebimento], [Numero do Movimento do Caixa], [Numero do Movimento do Caixa Recebido], [Numero da Ilha], [Numero da Ilha do Recebimento], [Tipo do Documento de Origem], [Numero do Documento de Origem], [Nome do Emitente da Origem], [Valor do Documento de Origem], [Veiculo da Origem], [Placa da Origem], [Nome do Motorista da Origem], [Nominal a] FROM Movimento_Vale_Abastecimento_Recebido " & pCondicao & " " & pTipoOrdem)
        Return mSQL
    End Function

    ''' <summary>
    ''' Appends one VarWChar parameter; its name is irrelevant because OleDb binds by position, so
    ''' calls must follow placeholder order. Nothing is stored as DBNull.
    ''' </summary>
    Private Sub AdicionaParametroTexto(ByVal pComando As OleDbCommand, ByVal pValor As String)
        Dim mParametro As OleDbParameter = pComando.Parameters.Add("?", OleDbType.VarWChar)
        If pValor Is Nothing Then
            mParametro.Value = DBNull.Value
        Else
            mParametro.Value = pValor
        End If
    End Sub

    ''' <summary>
    ''' Removes the emitted row that matches mEmpresa, mNumero and mData, returning True only when
    ''' at least one row is deleted.
    ''' </summary>
    Private Function ExcluirEmitido() As Boolean
        ExcluirEmitido = False
        Try
            gSQL = "DELETE FROM Movimento_Vale_Abastecimento_Emitido"
            gSQL = gSQL & " WHERE Empresa = " & mEmpresa
            gSQL = gSQL & " AND Numero = " & mNumero
            gSQL = gSQL & " AND Data = " & PreparaData(mData)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ExcluirEmitido = True
            End If
        Catch
            ' On error the message shows both the description and the error number, and the result
            ' stays False.
            MessageBox.Show(Err.Description & " - " & Err.Number, "ExcluirEmitido")
        End Try
    End Function
End Class
