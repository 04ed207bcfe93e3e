' Reads and writes rows of the Movimento_Vale_Abastecimento_Emitido table through OleDb, holding
' one record at a time in the class's private fields. Callers either set the properties and call
' Incluir, or call Alterar or Excluir with the stored key of Empresa, Numero and Data. The lookup
' methods fill the properties from the database through Localizar and AtribuiValor. All SQL is
' built in the shared gSQL string and run on the shared gConn connection. Numbers and dates are
' appended to the SQL as text, and the six text columns are bound as positional OleDb parameters.
Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Each instance holds one voucher row. The key used by Alterar, Excluir and LocalizarCodigo is
''' Empresa plus Numero plus Data, as their WHERE clauses show.
''' </summary>
Public Class cMovValeAbastecimentoEmitido
    Private mEmpresa As Short
    Private mData As Date
    Private mTipoMovimento As Short
    Private mPeriodo As Short
    Private mNumero As Integer
    Private mValor As Decimal
    Private mCodigoFuncionario As Integer
    Private mNumeroMovimentoCaixa As Integer
    Private mNumeroIlha As Short
    Private mNominalA As String
    Private mTipoDocumentoOrigem As Short
    Private mNumeroDocumentoOrigem As String
    Private mNomeEmitenteOrigem As String
    Private mValorDocumentoOrigem As Decimal
    Private mVeiculoOrigem As String
    Private mPlacaOrigem As String
    Private mNomeMotoristaOrigem As String

    ''' <summary>
    ''' These fields are shared by the methods below. Localizar leaves drTabela and cmd set, and the
    ''' calling method reads from drTabela, then closes it and disposes cmd.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    Property TipoMovimento() As Short
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As Short)
            mTipoMovimento = Value
        End Set
    End Property

    Property Periodo() As Short
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
        End Set
    End Property

    Property Numero() As Integer
        Get
            Numero = mNumero
        End Get
        Set(ByVal Value As Integer)
            mNumero = Value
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

    Property CodigoFuncionario() As Integer
        Get
            CodigoFuncionario = mCodigoFuncionario
        End Get
        Set(ByVal Value As Integer)
            mCodigoFuncionario = Value
        End Set
    End Property

    Property NumeroMovimentoCaixa() As Integer
        Get
            NumeroMovimentoCaixa = mNumeroMovimentoCaixa
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoCaixa = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is Integer but the backing field is Short, so a value outside the Short range
    ''' raises an overflow error on set.
    ''' </summary>
    Property NumeroIlha() As Integer
        Get
            NumeroIlha = mNumeroIlha
        End Get
        Set(ByVal Value As Integer)
            mNumeroIlha = Value
        End Set
    End Property

    Property NominalA() As String
        Get
            NominalA = mNominalA
        End Get
        Set(ByVal Value As String)
            mNominalA = Value
        End Set
    End Property

    Property TipoDocumentoOrigem() As Short
        Get
            TipoDocumentoOrigem = mTipoDocumentoOrigem
        End Get
        Set(ByVal Value As Short)
            mTipoDocumentoOrigem = Value
        End Set
    End Property

    Property NumeroDocumentoOrigem() As String
        Get
            NumeroDocumentoOrigem = mNumeroDocumentoOrigem
        End Get
        Set(ByVal Value As String)
            mNumeroDocumentoOrigem = Value
        End Set
    End Property

    Property NomeEmitenteOrigem() As String
        Get
            NomeEmitenteOrigem = mNomeEmitenteOrigem
        End Get
        Set(ByVal Value As String)
            mNomeEmitenteOrigem = Value
        End Set
    End Property

    Property ValorDocumentoOrigem() As Decimal
        Get
            ValorDocumentoOrigem = mValorDocumentoOrigem
        End Get
        Set(ByVal Value As Decimal)
            mValorDocumentoOrigem = Value
        End Set
    End Property

    Property VeiculoOrigem() As String
        Get
            VeiculoOrigem = mVeiculoOrigem
        End Get
        Set(ByVal Value As String)
            mVeiculoOrigem = Value
        End Set
    End Property

    Property PlacaOrigem() As String
        Get
            PlacaOrigem = mPlacaOrigem
        End Get
        Set(ByVal Value As String)
            mPlacaOrigem = Value
        End Set
    End Property

    Property NomeMotoristaOrigem() As String
        Get
            NomeMotoristaOrigem = mNomeMotoristaOrigem
        End Get
        Set(ByVal Value As String)
            mNomeMotoristaOrigem = Value
        End Set
    End Property

    ''' <summary>
    ''' The SET list writes every current property, while the WHERE clause uses the arguments. The
    ''' arguments must therefore be the row's key as stored, and the key columns themselves can be
    ''' changed. The result is True when at least one row was updated; on an error it shows the
    ''' message and stays False.
    ''' </summary>
    Public Function Alterar(ByVal nEmpresa As Short, ByVal nNumero As Integer, ByVal nData As Date) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE Movimento_Vale_Abastecimento_Emitido SET "
            ' With mode 2 each helper is given the SQL fragment first and the value second. In
            ' Incluir, mode 1 takes the value first and the separator second.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlNumero(2, ", [Tipo de Movimento] = ", mTipoMovimento)
            sqlNumero(2, ", Periodo = ", mPeriodo)
            sqlNumero(2, ", Numero = ", mNumero)
            sqlValor(2, ", Valor = ", mValor)
            sqlNumero(2, ", [Codigo do Funcionario] = ", mCodigoFuncionario)
            sqlNumero(2, ", [Numero do Movimento do Caixa] = ", mNumeroMovimentoCaixa)
            sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha)
            ' Text columns get ? placeholders. OleDb matches parameters by position, not by name,
            ' so these ? marks must follow the order in which AdicionaParametrosTexto adds its
            ' values.
            gSQL = gSQL & ", [Nominal a] = ?"
            sqlNumero(2, ", [Tipo do Documento de Origem] = ", mTipoDocumentoOrigem)
            gSQL = gSQL & ", [Numero do Documento de Origem] = ?"
            gSQL = gSQL & ", [Nome do Emitente da Origem] = ?"
            sqlValor(2, ", [Valor do Documento de Origem] = ", mValorDocumentoOrigem)
            gSQL = gSQL & ", [Veiculo da Origem] = ?"
            gSQL = gSQL & ", [Placa da Origem] = ?"
            gSQL = gSQL & ", [Nome do Motorista da Origem] = ?"
            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Numero = " & nNumero
            gSQL = gSQL & " AND Data = " & PreparaData(nData)
            cmd = New OleDbCommand(gSQL, gConn)
            AdicionaParametrosTexto(cmd)
            If cmd.ExecuteNonQuery() > 0 Then Alterar = True

        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the same three-part key as Alterar. The result is True when at least one row was
    ''' removed.
    ''' </summary>
    Public Function Excluir(ByVal nEmpresa As Short, ByVal nNumero As Integer, ByVal nData As Date) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Movimento_Vale_Abastecimento_Emitido"
            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Numero = " & nNumero
            gSQL = gSQL & " AND Data = " & PreparaData(nData)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then Excluir = True

        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The VALUES entries follow the column list order, so a new column has to be added to both
    ''' lists at the same position.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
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
            sqlValor(1, mValor, ", ")
            sqlNumero(1, mCodigoFuncionario, ", ")
            sqlNumero(1, mNumeroMovimentoCaixa, ", ")
            sqlNumero(1, mNumeroIlha, ", ")
            ' This is the placeholder for Nominal a. The later ? marks take the other five text
            ' values in the order AdicionaParametrosTexto adds them.
            gSQL = gSQL & "?, "
            sqlNumero(1, mTipoDocumentoOrigem, ", ")
            gSQL = gSQL & "?, "
            gSQL = gSQL & "?, "
            sqlValor(1, mValorDocumentoOrigem, ", ")
            gSQL = gSQL & "?, "
            gSQL = gSQL & "?, "
            gSQL = gSQL & "? )"

            cmd = New OleDbCommand(gSQL, gConn)
            AdicionaParametrosTexto(cmd)

            If cmd.ExecuteNonQuery() > 0 Then Incluir = True

        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Rows on or before the current date are read newest first. The row right after the current
    ''' one (same Data and Numero) is the previous voucher. All those rows are read, so the current
    ''' row is always reached. When there is no previous voucher, the result
    ''' is False and the properties are left unchanged.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim pCondicao As String
        Dim primeira As Boolean
        LocalizarAnterior = False
        primeira = False

        pCondicao = " WHERE Empresa = " & mEmpresa
        pCondicao = pCondicao & " AND Data <= " & PreparaData(mData)

        gSQL = PreparaSQL(pCondicao, "ORDER BY Data DESC, Numero DESC")

        ' A count of 0 skips the Top clause, and the False flags leave the reader open and unread,
        ' so the loop below walks it row by row.
        If Localizar(0, False, False, False) Then

            While drTabela.Read()
                If Not primeira Then
                    ' Matches the current voucher by Data and Numero only, since the WHERE clause
                    ' already fixes Empresa.
                    If drTabela.Item("Data") = mData And drTabela.Item("Numero") = mNumero Then primeira = True
                Else
                    LocalizarAnterior = True
                    Exit While
                End If
            End While
        End If

        ' Exit While leaves the reader on the row after the match, so AtribuiValor copies that row
        ' into the properties before the reader is closed.
        If LocalizarAnterior Then AtribuiValor()
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the row with this key into the properties using Localizar's defaults (Top 1, read,
    ''' assign, close). The result is False when no row matches.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal nEmpresa As Short, ByVal nNumero As Integer, ByVal nData As Date) As Boolean
        Dim pCondicao As String
        LocalizarCodigo = False

        pCondicao = " WHERE Empresa = " & nEmpresa
        pCondicao = pCondicao & " AND Numero = " & nNumero
        pCondicao = pCondicao & " AND Data = " & PreparaData(nData)

        gSQL = PreparaSQL(pCondicao, "")

        If Localizar() Then LocalizarCodigo = True

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Counts the rows with this Empresa and Numero on any date and returns that count. When there
    ''' is at least one, the row with the latest Data is also loaded into the properties. Example:
    ''' Numero 15 stored on two dates gives 2, and the properties hold the later row.
    ''' </summary>
    Public Function LocalizarCodigoExistente(ByVal nEmpresa As Short, ByVal nNumero As Integer) As Integer
        LocalizarCodigoExistente = 0

        ' SUM(1) over no rows gives NULL rather than 0, so the IsDBNull check below keeps the
        ' result at 0.
        gSQL = "SELECT SUM(1) as Total FROM Movimento_Vale_Abastecimento_Emitido"
        gSQL = gSQL & " WHERE Empresa = " & nEmpresa
        gSQL = gSQL & " AND Numero = " & nNumero

        ' This call adds no Top, reads the first row and keeps the reader open, so Total can be
        ' read here.
        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela.Item("Total")) Then LocalizarCodigoExistente = drTabela.Item("Total")
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        If LocalizarCodigoExistente > 0 Then
            Dim pCondicao As String

            pCondicao = " WHERE Empresa = " & nEmpresa
            pCondicao = pCondicao & " AND Numero = " & nNumero
            gSQL = PreparaSQL(pCondicao, "ORDER BY Data DESC")

            If Localizar() Then
            End If
            drTabela.Close()
            cmd.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Loads the earliest row of the current Empresa, taking the lowest Numero on ties. The
    ''' properties are left unchanged when there is no row.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim pCondicao As String
        LocalizarPrimeiro = False

        pCondicao = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(pCondicao, "ORDER BY Data ASC, Numero ASC")

        If Localizar() Then LocalizarPrimeiro = True

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior, in ascending order. It reads all rows the same way and returns
    ''' False when the current voucher is the last one.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim pCondicao As String
        Dim primeira As Boolean
        LocalizarProximo = False
        primeira = False

        pCondicao = " WHERE Empresa = " & mEmpresa
        pCondicao = pCondicao & " AND Data >= " & PreparaData(mData)

        gSQL = PreparaSQL(pCondicao, "ORDER BY Data ASC, Numero ASC")

        If Localizar(0, False, False, False) Then

            While drTabela.Read()
                If Not primeira Then
                    If drTabela.Item("Data") = mData And drTabela.Item("Numero") = mNumero Then primeira = True
                Else
                    LocalizarProximo = True
                    Exit While
                End If
            End While
        End If

        ' As in LocalizarAnterior, the reader is still positioned on the row after the match at
        ' this point.
        If LocalizarProximo Then AtribuiValor()
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Unlike LocalizarPrimeiro, this takes Empresa as an argument. It loads the latest row, taking
    ''' the highest Numero on ties.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean
        Dim pCondicao As String
        LocalizarUltimo = False

        pCondicao = " WHERE Empresa = " & nEmpresa
        gSQL = PreparaSQL(pCondicao, "ORDER BY Data DESC, Numero DESC")

        If Localizar() Then LocalizarUltimo = True

    End Function

    ''' <summary>
    ''' Runs the caller's SELECT into a new DataSet whose table is named
    ''' Movimento_Vale_Abastecimento_Emitido. On an error it shows the message, and the function
    ''' returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim lista As New DataSet
        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(lista, "Movimento_Vale_Abastecimento_Emitido")

            Return lista
        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the earliest Data for the Empresa as a string, or an empty string when there are no
    ''' rows. Localizar adds Top 1 and reads the row without copying it into the properties.
    ''' </summary>
    Public Function PrimeiraData(ByVal pEmpresa As Short) As String
        PrimeiraData = ""
        gSQL = "SELECT Data"
        gSQL = gSQL & "  FROM Movimento_Vale_Abastecimento_Emitido"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & " ORDER BY Data ASC"

        If Localizar(1, True, False, False) Then
            ' The Date is converted to String by Visual Basic's implicit conversion, so the text
            ' follows that conversion's date format.
            PrimeiraData = drTabela.Item("Data")
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Mirror of PrimeiraData in descending order, returning the latest Data or an empty string.
    ''' </summary>
    Public Function UltimaData(ByVal pEmpresa As Short) As String
        UltimaData = ""
        gSQL = "SELECT Data"
        gSQL = gSQL & "  FROM Movimento_Vale_Abastecimento_Emitido"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & " ORDER BY Data DESC"

        If Localizar(1, True, False, False) Then
            UltimaData = drTabela.Item("Data")
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Copies the reader's current row into the properties by column name, so the reader must be on
    ''' a row. A NULL in any column cannot be converted to these property types and raises an error.
    ''' </summary>
    Private Sub AtribuiValor()
        Me.Empresa = drTabela.Item("Empresa")
        Me.Data = drTabela.Item("Data")
        Me.TipoMovimento = drTabela.Item("Tipo de Movimento")
        Me.Periodo = drTabela.Item("Periodo")
        Me.Numero = drTabela.Item("Numero")
        Me.Valor = drTabela.Item("Valor")
        Me.CodigoFuncionario = drTabela.Item("Codigo do Funcionario")
        Me.NumeroMovimentoCaixa = drTabela.Item("Numero do Movimento do Caixa")
        Me.NumeroIlha = drTabela.Item("Numero da Ilha")
        Me.NominalA = drTabela.Item("Nominal a")
        Me.TipoDocumentoOrigem = drTabela.Item("Tipo do Documento de Origem")
        Me.NumeroDocumentoOrigem = drTabela.Item("Numero do Documento de Origem")
        Me.NomeEmitenteOrigem = drTabela.Item("Nome do Emitente da Origem")
        Me.ValorDocumentoOrigem = drTabela.Item("Valor do Documento de Origem")
        Me.VeiculoOrigem = drTabela.Item("Veiculo da Origem")
        Me.PlacaOrigem = drTabela.Item("Placa da Origem")
        Me.NomeMotoristaOrigem = drTabela.Item("Nome do Motorista da Origem")


    End Sub

    ''' <summary>
    ''' pQtdRegistro adds a Top clause when above zero, pLeRegistro reads the first row,
    ''' pAtribuiValor copies it into the properties, and pFecha closes the reader and disposes the
    ''' command. The result is False on an error.
    ''' </summary>
    Private Function Localizar(Optional ByVal pQtdRegistro As Short = 1, Optional ByVal pLeRegistro As Boolean = True, Optional ByVal pAtribuiValor As Boolean = True, Optional ByVal pFecha As Boolean = True) As Boolean
        Dim wLen As Short
        Localizar = False
        wLen = Len(gSQL)

        ' gSQL must start with SELECT, because the first six characters are kept and Top n is
        ' inserted after them. Example: with 1, "SELECT Data FROM ..." becomes "SELECT Top 1 Data
        ' FROM ...".
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, wLen - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            ' When pLeRegistro is False, the result is True as soon as the query runs, even if it
            ' returns no rows, and the caller reads the rows itself.
            If pLeRegistro Then
                If drTabela.Read() Then
                    Localizar = True
                    If pAtribuiValor Then AtribuiValor()
                End If
            Else
                Localizar = True
            End If
        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' With pFecha False, the reader and command stay open in the fields, and the caller
            ' must close and dispose them.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If

        End Try
    End Function

    ''' <summary>
    ''' Adds the six text values in the order of the ? marks in Alterar and Incluir. A Nothing
    ''' string is sent as an empty string.
    ''' </summary>
    Private Sub AdicionaParametrosTexto(ByVal pCmd As OleDbCommand)
        pCmd.Parameters.AddWithValue("@NominalA", If(mNominalA, String.Empty))
        pCmd.Parameters.AddWithValue("@NumeroDocumentoOrigem", If(mNumeroDocumentoOrigem, String.Empty))
        pCmd.Parameters.AddWithValue("@NomeEmitenteOrigem", If(mNomeEmitenteOrigem, String.Empty))
        pCmd.Parameters.AddWithValue("@VeiculoOrigem", If(mVeiculoOrigem, String.Empty))
        pCmd.Parameters.AddWithValue("@PlacaOrigem", If(mPlacaOrigem, String.Empty))
        pCmd.Parameters.AddWithValue("@NomeMotoristaOrigem", If(mNomeMotoristaOrigem, String.Empty))
    End Sub

    ''' <summary>
    ''' Builds a SELECT of all seventeen columns with the given WHERE and ORDER BY parts, and Trim
    ''' drops the trailing space when no order is given. The result begins with SELECT, which
    ''' Localizar needs in order to insert Top.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        PreparaSQL = Trim("SELECT Empresa, Data, [Tipo de Movimento], Periodo, Numero, Valor, [Codigo do Funcionario], [Numero do Movimento do Caixa], [Numero da Ilha], [Nominal a], [Tipo do Documento de Origem], [Numero do Documento de Origem], [Nome do Emitente da Origem], [Valor do Documento de Origem], [Veiculo da Origem], [Placa da Origem], [Nome do Motorista da Origem] FROM Movimento_Vale_Abastecimento_Emitido " & pCondicao & " " & pTipoOrdem)
    End Function

End Class
