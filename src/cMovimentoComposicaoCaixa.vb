' Reads and writes rows of the Movimento_Composicao_Caixa table over OleDb, one row at a time,
' through nine properties that mirror its columns. Each lookup builds a SELECT with PreparaSQL
' into the shared gSQL string and runs it through Localizar and AtualizaRecordset, which leave an
' open reader in drTabela. AtribuiValor then copies the current row into the properties, and the
' caller closes the reader and disposes cmd. A row is keyed by Empresa, Data, Numero da Ilha,
' Periodo, Tipo do Movimento and Codigo da Composicao, and the first five of these group the
' composition rows of one movement. Incluir, Alterar, Excluir and ExcluirRegistros build and run
' their own statements on gConn and report errors in a message box instead of raising them.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cMovimentoComposicaoCaixa

    ''' <summary>
    ''' The nine fields hold the current row. Lookups overwrite all of them through AtribuiValor,
    ''' and Incluir and Alterar write all of them back, so every property should be set before
    ''' calling either.
    ''' </summary>
    Private mEmpresa As Short                           'local copy
    Private mData As Date                               'local copy
    Private mPeriodo As Short                           'local copy
    Private mNumeroIlha As Short                        'local copy
    Private mTipoMovimento As Short                     'local copy
    Private mCodigoFuncionario As Short                 'local copy
    Private mCodigoComposicao As Short                  'local copy
    Private mValor As Decimal                           'local copy
    Private mNumeroMovimentoCaixa As Integer            'local copy

    ''' <summary>
    ''' daTabela is used only by MontaDS. drTabela and cmd are reassigned by every query, and each
    ''' public lookup closes drTabela and disposes cmd before returning.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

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

    Public Property Periodo() As Short
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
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

    Public Property TipoMovimento() As Short
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As Short)
            mTipoMovimento = Value
        End Set
    End Property

    Public Property CodigoFuncionario() As Short
        Get
            CodigoFuncionario = mCodigoFuncionario
        End Get
        Set(ByVal Value As Short)
            mCodigoFuncionario = Value
        End Set
    End Property

    Public Property CodigoComposicao() As Short
        Get
            CodigoComposicao = mCodigoComposicao
        End Get
        Set(ByVal Value As Short)
            mCodigoComposicao = Value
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

    Public Property NumeroMovimentoCaixa() As Integer
        Get
            NumeroMovimentoCaixa = mNumeroMovimentoCaixa
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoCaixa = Value
        End Set
    End Property

    ''' <summary>
    ''' Looks up one row by its full six-part key with a TOP 1 query. On a hit the properties take
    ''' the row's values. On a miss they keep their previous values and the result is False.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal nEmpresa As Short, ByVal nData As Date, _
                                    ByVal nNumeroIlha As Short, ByVal nPeriodo As Short, _
                                    ByVal nTipoMovimento As Short, _
                                    ByVal nCodigoComposicao As Short) As Boolean

        Dim xCondicao As String

        LocalizarCodigo = False

        xCondicao = " WHERE Empresa = " & nEmpresa
        ' PreparaData formats the date for the SQL text, while the numeric key parts are
        ' concatenated as plain numbers.
        xCondicao = xCondicao & " AND Data = " & PreparaData(nData)
        xCondicao = xCondicao & " AND [Numero da Ilha] = " & nNumeroIlha
        xCondicao = xCondicao & " AND Periodo = " & nPeriodo
        xCondicao = xCondicao & " AND [Tipo do Movimento] = " & nTipoMovimento
        xCondicao = xCondicao & " AND [Codigo da Composicao] = " & nCodigoComposicao

        gSQL = PreparaSQL(xCondicao, "")

        If Localizar(1, True) Then
            LocalizarCodigo = True
            AtribuiValor()
        End If

        ' The reader is closed and the command disposed on a hit and a miss alike, since both
        ' fields are reassigned by the next lookup.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Steps to the previous group, where a group is the set of rows sharing Data, Numero da Ilha,
    ''' Periodo and Tipo do Movimento. It reads every row of the company dated on or before the
    ''' current Data, newest first. It skips rows until it reaches the current group, then stops at
    ''' the first row outside it. Example: with groups (day 5, ilha 1) and (day 5, ilha 2), and the
    ''' current group at ilha 2, the scan passes ilha 2's rows and lands on ilha 1's row with the
    ''' highest Codigo da Composicao.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim xCondicao, xTipoOrdem As String
        Dim xSair As Boolean

        LocalizarAnterior = False
        xSair = False

        xCondicao = " WHERE Empresa = " & Me.mEmpresa
        xCondicao = xCondicao & " AND Data <= " & PreparaData(Me.mData)

        xTipoOrdem = "ORDER BY Empresa DESC, Data DESC, [Numero da Ilha] DESC, Periodo DESC, [Tipo do Movimento] DESC, [Codigo da Composicao] DESC"

        gSQL = PreparaSQL(xCondicao, xTipoOrdem)

        ' Localizar(0, False) adds no TOP and reads no row, so the loop below sees every matching
        ' row from the first one.
        If Localizar(0, False) Then

            While drTabela.Read
                If xSair = False Then
                    ' Phase one: Codigo da Composicao is left out of the match, so any row of the
                    ' current group switches to phase two. Under Option Strict Off these column
                    ' values are compared late-bound.
                    If drTabela("Data") = Me.mData And _
                       drTabela("Numero da Ilha") = Me.mNumeroIlha And _
                       drTabela("Periodo") = Me.mPeriodo And _
                       drTabela("Tipo do Movimento") = Me.mTipoMovimento Then

                        xSair = True
                    End If
                Else
                    ' Phase two: the first row that differs in any of the four group fields
                    ' belongs to the neighbouring group. If the current group is never found, or
                    ' no row follows it, the result stays False and the properties are left
                    ' unchanged.
                    If drTabela("Data") <> Me.mData Or _
                       drTabela("Numero da Ilha") <> Me.mNumeroIlha Or _
                       drTabela("Periodo") <> Me.mPeriodo Or _
                       drTabela("Tipo do Movimento") <> Me.mTipoMovimento Then

                        LocalizarAnterior = True
                        Exit While
                    End If
                End If
            End While

        End If

        ' AtribuiValor runs only after Exit While, while drTabela still points at the row that
        ' ended the scan.
        If LocalizarAnterior = True Then
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Takes the first row whose Nome equals the given text, quoted by PreparaTexto, and loads it
    ''' into the properties.
    ''' </summary>
    Public Function LocalizarNome(ByVal nNome As String) As Boolean

        LocalizarNome = False

        gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(nNome), "")

        If Localizar(1, True) Then
            LocalizarNome = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the earliest row of the current Empresa property using TOP 1, ordered by date and then
    ''' by the remaining key parts.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim xCondicao As String

        LocalizarPrimeiro = False

        xCondicao = " WHERE Empresa = " & Me.mEmpresa

        gSQL = PreparaSQL(xCondicao, "ORDER BY Data ASC, [Numero da Ilha] ASC, Periodo ASC, [Tipo do Movimento] ASC, [Codigo da Composicao] ASC")

        If Localizar(1, True) Then
            LocalizarPrimeiro = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Steps to the next group after the current one. Rows dated before the current Data are
    ''' excluded, and the row loaded is the following group's lowest Codigo da Composicao.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim xCondicao, xTipoOrdem As String
        Dim xSair As Boolean

        LocalizarProximo = False
        xSair = False

        xCondicao = " WHERE Empresa = " & Me.mEmpresa
        xCondicao = xCondicao & " AND Data >= " & PreparaData(Me.mData)

        xTipoOrdem = "ORDER BY Empresa ASC, Data ASC, [Numero da Ilha] ASC, Periodo ASC, [Tipo do Movimento] ASC, [Codigo da Composicao] ASC"

        gSQL = PreparaSQL(xCondicao, xTipoOrdem)

        ' Same two-phase scan as LocalizarAnterior, in ascending order.
        If Localizar(0, False) Then

            While drTabela.Read
                If xSair = False Then
                    If drTabela("Data") = Me.mData And _
                       drTabela("Numero da Ilha") = Me.mNumeroIlha And _
                       drTabela("Periodo") = Me.mPeriodo And _
                       drTabela("Tipo do Movimento") = Me.mTipoMovimento Then

                        xSair = True
                    End If
                Else
                    If drTabela("Data") <> Me.mData Or _
                       drTabela("Numero da Ilha") <> Me.mNumeroIlha Or _
                       drTabela("Periodo") <> Me.mPeriodo Or _
                       drTabela("Tipo do Movimento") <> Me.mTipoMovimento Then

                        LocalizarProximo = True
                        Exit While
                    End If
                End If
            End While

        End If

        If LocalizarProximo = True Then
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Unlike LocalizarPrimeiro, it takes the company as an argument rather than reading the
    ''' Empresa property. The descending order with TOP 1 yields the newest group's row with the
    ''' highest Codigo da Composicao.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean

        Dim xCondicao As String

        LocalizarUltimo = False

        xCondicao = " WHERE Empresa = " & nEmpresa

        gSQL = PreparaSQL(xCondicao, "ORDER BY Empresa DESC, Data DESC, [Numero da Ilha] DESC, Periodo DESC, [Tipo do Movimento] DESC, [Codigo da Composicao] DESC")

        If Localizar(1, True) Then
            LocalizarUltimo = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row. It returns True when at least one row is
    ''' affected; an error shows a message and leaves the result False.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try
            gSQL = "INSERT INTO Movimento_Composicao_Caixa ( Empresa, Data, Periodo, [Numero da Ilha], [Tipo do Movimento], "
            gSQL = gSQL & "[Codigo do Funcionario], [Codigo da Composicao], Valor, [Numero do Movimento do Caixa] ) VALUES ( "

            ' The value calls follow the column list above in the same order, and each passes the
            ' text that follows its value. The last call passes the closing parenthesis, and
            ' reordering either list would put values in the wrong columns.
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlNumero(1, mPeriodo, ", ")
            sqlNumero(1, mNumeroIlha, ", ")
            sqlNumero(1, mTipoMovimento, ", ")
            sqlNumero(1, mCodigoFuncionario, ", ")
            sqlNumero(1, mCodigoComposicao, ", ")
            sqlValor(1, mValor, ", ")
            sqlNumero(1, mNumeroMovimentoCaixa, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the number of rows written, so a result of zero leaves
            ' Incluir False.
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If

        Catch e As Exception
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the row identified by the six key arguments with the current property values. The
    ''' arguments hold the old key and the properties the new one, so the key itself can be changed.
    ''' </summary>
    Public Function Alterar(ByVal nEmpresa As Short, ByVal nData As Date, ByVal nNumeroIlha As Short, _
                            ByVal nPeriodo As Short, ByVal nTipoMovimento As Short, ByVal nCodigoComposicao As Short) As Boolean

        Alterar = False

        Try
            gSQL = "UPDATE Movimento_Composicao_Caixa SET "
            ' In mode 2 each call receives the assignment text first and then the value. Every
            ' fragment after the first begins with its own comma.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlNumero(2, ", Periodo = ", mPeriodo)
            sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha)
            sqlNumero(2, ", [Tipo do Movimento] = ", mTipoMovimento)
            sqlNumero(2, ", [Codigo do Funcionario] = ", mCodigoFuncionario)
            sqlNumero(2, ", [Codigo da Composicao] = ", mCodigoComposicao)
            sqlValor(2, ", Valor = ", mValor)
            sqlNumero(2, ", [Numero do Movimento do Caixa] = ", mNumeroMovimentoCaixa)

            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(nData)
            gSQL = gSQL & " AND [Numero da Ilha] = " & nNumeroIlha
            ' The last three key parts use positional ? placeholders, which OleDb fills in the
            ' order the parameters are added, not by name. The three AddWithValue calls below must
            ' stay in this order.
            gSQL = gSQL & " AND Periodo = ? AND [Tipo do Movimento] = ? AND [Codigo da Composicao] = ?"

            cmd = New OleDbCommand(gSQL, gConn)
            cmd.Parameters.AddWithValue("?", nPeriodo)
            cmd.Parameters.AddWithValue("?", nTipoMovimento)
            cmd.Parameters.AddWithValue("?", nCodigoComposicao)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch e As Exception
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the single row matching all six key parts. It returns False both when an error
    ''' occurs and when no row matched.
    ''' </summary>
    Public Function Excluir(ByVal nEmpresa As Short, ByVal nData As Date, ByVal nNumeroIlha As Short, _
                            ByVal nPeriodo As Short, ByVal nTipoMovimento As Short, ByVal nCodigoComposicao As Short) As Boolean

        Excluir = False

        Try
            gSQL = "DELETE FROM Movimento_Composicao_Caixa"

            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(nData)
            gSQL = gSQL & " AND [Numero da Ilha] = " & nNumeroIlha
            gSQL = gSQL & " AND Periodo = " & nPeriodo
            gSQL = gSQL & " AND [Tipo do Movimento] = " & nTipoMovimento
            gSQL = gSQL & " AND [Codigo da Composicao] = " & nCodigoComposicao

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch e As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Codigo da Composicao is left out of the filter, so this removes every composition row of one
    ''' group. For example, a group with three composition codes loses all three in one statement,
    ''' and an empty group returns False.
    ''' </summary>
    Public Function ExcluirRegistros(ByVal nEmpresa As Short, ByVal nData As Date, ByVal nNumeroIlha As Short, _
                                     ByVal nPeriodo As Short, ByVal nTipoMovimento As Short) As Boolean

        ExcluirRegistros = False

        Try
            gSQL = "DELETE FROM Movimento_Composicao_Caixa"

            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(nData)
            gSQL = gSQL & " AND [Numero da Ilha] = " & nNumeroIlha
            gSQL = gSQL & " AND Periodo = " & nPeriodo
            gSQL = gSQL & " AND [Tipo do Movimento] = " & nTipoMovimento

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ExcluirRegistros = True
            End If
        Catch e As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Tells whether the group has at least one row, using a TOP 1 read. It does not call
    ''' AtribuiValor, so the properties keep their values.
    ''' </summary>
    Public Function ExisteRegistroData(ByVal nEmpresa As Short, ByVal nData As Date, ByVal nNumeroIlha As Short, _
                                       ByVal nPeriodo As Short, ByVal nTipoMovimento As Short) As Boolean

        Dim xCondicao As String

        ExisteRegistroData = False

        xCondicao = " WHERE Empresa = " & nEmpresa
        xCondicao = xCondicao & " AND Data = " & PreparaData(nData)
        xCondicao = xCondicao & " AND [Numero da Ilha] = " & nNumeroIlha
        xCondicao = xCondicao & " AND Periodo = " & nPeriodo
        xCondicao = xCondicao & " AND [Tipo do Movimento] = " & nTipoMovimento

        gSQL = PreparaSQL(xCondicao, "")

        ExisteRegistroData = Localizar(1, True)

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Runs any SELECT the caller supplies into a new DataSet under the table name
    ''' Movimento_Composicao_Caixa. The result is assigned only after Fill succeeds, so on an error
    ''' the message is shown and the function returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim dsAux As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsAux, "Movimento_Composicao_Caixa")

            MontaDS = dsAux
        Catch e As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Builds the SELECT used by every lookup, and its column names are the ones AtribuiValor
    ''' reads. Trim drops the trailing space left when no ORDER BY is given. The text must start
    ''' with SELECT so that AtualizaRecordset can insert TOP.
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, Data, Periodo, [Numero da Ilha], [Tipo do Movimento], [Codigo do Funcionario], [Codigo da Composicao], Valor, [Numero do Movimento do Caixa] FROM Movimento_Composicao_Caixa " & xCondicao & " " & xTipoOrdem)

    End Function

    ''' <summary>
    ''' Runs gSQL as a reader into drTabela. With xLeRegistro True it also reads the first row and
    ''' returns True only if one exists. With False it returns True as soon as the reader opens and
    ''' leaves reading to the caller.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        Dim xTamanho As Short

        AtualizaRecordset = False

        xTamanho = Len(gSQL)

        If xQtdRegistro > 0 Then
            ' Splices TOP in after the first six characters, the word SELECT. With xQtdRegistro 1,
            ' "SELECT Empresa, ..." becomes "SELECT TOP 1 Empresa, ...". Zero leaves the query
            ' unlimited.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, xTamanho - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If xLeRegistro Then

                If drTabela.Read Then
                    AtualizaRecordset = True
                End If

            Else
                AtualizaRecordset = True
            End If

        Catch e As Exception
            ' The error is shown and swallowed, so callers see only a False result.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Copies every column of the reader's current row into the properties. It needs drTabela
    ''' positioned on a row, which is why callers run it only after a successful Read. Values are
    ''' converted implicitly under Option Strict Off.
    ''' </summary>
    Private Sub AtribuiValor()

        Me.Empresa = drTabela("Empresa")
        Me.Data = drTabela("Data")
        Me.Periodo = drTabela("Periodo")
        Me.NumeroIlha = drTabela("Numero da Ilha")
        Me.TipoMovimento = drTabela("Tipo do Movimento")
        Me.CodigoFuncionario = drTabela("Codigo do Funcionario")
        Me.CodigoComposicao = drTabela("Codigo da Composicao")
        Me.Valor = drTabela("Valor")
        Me.NumeroMovimentoCaixa = drTabela("Numero do Movimento do Caixa")

    End Sub

    ''' <summary>
    ''' Passes its arguments to AtualizaRecordset and returns that result unchanged.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        Localizar = False

        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then Localizar = True

    End Function

End Class
