' Keeps one row of the Movimento_Desconto_Personalizado table in private fields exposed as
' properties; a row is identified by its pair of client code and product code. The Localizar
' methods build a SELECT with PreparaSQL and run it through Localizar and AtualizaRecordset into
' the shared reader drTabela. AtribuiValor then copies the found row into the fields. Incluir and
' Alterar write the fields back, and Excluir deletes by pair. SQL text is assembled in the global
' gSQL and run on the global connection gConn, so every method overwrites gSQL.
Option Strict Off
Option Explicit On

Public Class cMovDescontoPersonalizado


    ' ************ Variaveis privadas ************

    Private mCodigoCliente As Integer
    Private mCodigoProduto As Integer
    Private mPercentualaDescontar As Decimal
    Private mValoraDescontar As Decimal
    Private mDesconto As Boolean
    Private mPrecoFixo As Decimal
    Private mPrecoParaECF As Decimal

    ''' <summary>
    ''' daTabela, drTabela and cmd are shared by the methods: AtualizaRecordset leaves drTabela open
    ''' and cmd alive, and the calling lookup method reads from them, then closes and disposes them.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand

    Public Property CodigoCliente() As Integer
        Get
            CodigoCliente = mCodigoCliente
        End Get
        Set(ByVal Value As Integer)
            mCodigoCliente = Value
        End Set
    End Property

    Public Property CodigoProduto() As Integer
        Get
            CodigoProduto = mCodigoProduto
        End Get
        Set(ByVal Value As Integer)
            mCodigoProduto = Value
        End Set
    End Property

    Public Property PercentualaDescontar() As Decimal
        Get
            PercentualaDescontar = mPercentualaDescontar
        End Get
        Set(ByVal Value As Decimal)
            mPercentualaDescontar = Value
        End Set
    End Property

    Public Property ValoraDescontar() As Decimal
        Get
            ValoraDescontar = mValoraDescontar
        End Get
        Set(ByVal Value As Decimal)
            mValoraDescontar = Value
        End Set
    End Property

    Public Property Desconto() As Boolean
        Get
            Desconto = mDesconto
        End Get
        Set(ByVal Value As Boolean)
            mDesconto = Value
        End Set
    End Property

    Public Property PrecoFixo() As Decimal
        Get
            PrecoFixo = mPrecoFixo
        End Get
        Set(ByVal Value As Decimal)
            mPrecoFixo = Value
        End Set
    End Property

    Public Property PrecoParaECF() As Decimal
        Get
            PrecoParaECF = mPrecoParaECF
        End Get
        Set(ByVal Value As Decimal)
            mPrecoParaECF = Value
        End Set
    End Property

#Region "Alterar Desconto Personalizado"

    ''' <summary>
    ''' Updates the row found by the old pair pCodigoCliente and pCodigoProduto with the current
    ''' property values. The SET list also writes both key columns, so the same call can move a row
    ''' to a new pair. Returns True only when at least one row changed. A missing row gives False
    ''' without a message, while a database error shows a message box and also gives False.
    ''' </summary>
    Public Function Alterar(ByVal pCodigoCliente As Integer, ByVal pCodigoProduto As Integer) As Boolean

        Alterar = False

        Try

            gSQL = "UPDATE Movimento_Desconto_Personalizado SET "
            sqlNumero(2, "[Codigo do Cliente] = ", CStr(mCodigoCliente))
            sqlNumero(2, ", [Codigo do Produto] = ", CStr(mCodigoProduto))
            sqlValor(2, ", [Percentual a Descontar] = ", CStr(mPercentualaDescontar))
            sqlValor(2, ", [Valor a Descontar] = ", CStr(mValoraDescontar))
            sqlBoolean(2, ", Desconto = ", CStr(mDesconto))
            sqlValor(2, ", [Preco Fixo] = ", CStr(mPrecoFixo))
            sqlValor(2, ", [Preco para ECF] = ", CStr(mPrecoParaECF))
            ' The WHERE uses the parameters, not the fields, so the fields may already hold the
            ' new key while the old key still locates the row.
            gSQL = gSQL & " WHERE [Codigo do Cliente] = " & CStr(pCodigoCliente)
            gSQL = gSQL & " AND [Codigo do Produto] = " & CStr(pCodigoProduto)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If

        Catch

            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            cmd.Dispose()

        End Try

    End Function

#End Region

#Region "Exclui Desconto Personalizado"

    ''' <summary>
    ''' Deletes the row with the given pair and returns True only if a row was removed. If no row
    ''' matched, or an error was shown, it returns False.
    ''' </summary>
    Public Function Excluir(ByVal pCodigoCliente As Integer, ByVal pCodigoProduto As Integer) As Boolean

        Excluir = False

        Try

            gSQL = "DELETE FROM Movimento_Desconto_Personalizado"
            gSQL = gSQL & " WHERE [Codigo do Cliente] = " & CStr(pCodigoCliente)
            gSQL = gSQL & " AND [Codigo do Produto] = " & CStr(pCodigoProduto)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If

        Catch

            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            cmd.Dispose()

        End Try

    End Function

#End Region

#Region "Inclui Desconto Personalizado"

    ''' <summary>
    ''' True when any row, for any client, has the given product. lStr starts as Nothing, which
    ''' concatenation treats as an empty string, so the condition is just the WHERE clause.
    ''' Localizar(1, True) asks for TOP 1 and reads it, and the fields are not changed.
    ''' </summary>
    Public Function ExisteProduto(ByVal pCodigoProduto As Integer) As Boolean

        Dim lStr As String

        ExisteProduto = False

        lStr = lStr & " WHERE [Codigo do Produto] = " & CStr(pCodigoProduto)
        gSQL = PreparaSQL(lStr, "")

        ExisteProduto = Localizar(1, True)

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Inserts a new row from the current property values. The helper calls supply the values in
    ''' the same order as the column list, and the last one closes the VALUES parenthesis. A
    ''' duplicate pair or other database error shows a message and returns False.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try

            gSQL = "INSERT INTO Movimento_Desconto_Personalizado ( [Codigo do Cliente], [Codigo do Produto], [Percentual a Descontar], [Valor a Descontar], Desconto, "
            gSQL = gSQL & "[Preco Fixo], [Preco para ECF] ) VALUES ( "
            sqlNumero(1, CStr(mCodigoCliente), ", ")
            sqlNumero(1, CStr(mCodigoProduto), ", ")
            sqlValor(1, CStr(mPercentualaDescontar), ", ")
            sqlValor(1, CStr(mValoraDescontar), ", ")
            sqlBoolean(1, CStr(mDesconto), ", ")
            sqlValor(1, CStr(mPrecoFixo), ", ")
            sqlValor(1, CStr(mPrecoParaECF), " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If

        Catch

            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            cmd.Dispose()

        End Try

    End Function

#End Region

#Region "Localizar Desconto Personalizado"

    ''' <summary>
    ''' Moves to the pair just before the current one in client-then-product order. The &lt;= keeps
    ''' the current pair in the result, and the descending order puts it first; the loop skips to
    ''' that pair and takes the row read after it. Example: rows (1,5), (1,7), (2,3) with current
    ''' (2,3) come back as (2,3), (1,7), (1,5), so (1,7) is loaded. If the current pair is no longer
    ''' in the table, lAchou never turns True and nothing is loaded.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim lStr As String
        Dim lAchou, lEncontrou As Boolean

        LocalizarAnterior = False
        lAchou = False

        lStr = " WHERE ([Codigo do Cliente] < " & CStr(mCodigoCliente) & " OR ([Codigo do Cliente] = " & CStr(mCodigoCliente) & " AND [Codigo do Produto] <= " & CStr(mCodigoProduto) & "))"
        gSQL = PreparaSQL(lStr, "ORDER BY [Codigo do Cliente] DESC, [Codigo do Produto] DESC")

        ' Only 20 rows are read, starting at the current pair. If it is the last pair, nothing is
        ' found and the properties stay unchanged.
        If Localizar(20, False) Then

            Do While drTabela.Read

                If Not lAchou Then

                    If drTabela.Item("Codigo do Cliente") = mCodigoCliente And drTabela.Item("Codigo do Produto") = mCodigoProduto Then
                        lAchou = True
                    End If

                Else

                    lEncontrou = True
                    ' Exit Do leaves the reader on the row just found, which AtribuiValor then
                    ' copies; another Read would move past it.
                    Exit Do

                End If

            Loop

        End If

        ' lEncontrou stays False when the query failed, returned no rows, or the current pair had
        ' no row after it.
        If lEncontrou Then
            LocalizarAnterior = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the row with the given pair into the fields. The ORDER BY only sorts rows that all
    ''' share the same product code, so it never picks a different pair, and the method gives the
    ''' same result as LocalizarCodigo.
    ''' </summary>
    Public Function LocalizarCliente(ByVal pCodigoCliente As Integer, ByVal pCodigoProduto As Integer) As Boolean

        Dim lStr As String

        LocalizarCliente = False

        lStr = " WHERE [Codigo do Cliente] = " & CStr(pCodigoCliente)
        lStr = lStr & " AND [Codigo do Produto] = " & CStr(pCodigoProduto)
        gSQL = PreparaSQL(lStr, "ORDER BY [Codigo do Produto] ASC")

        If Localizar(1, True) Then
            LocalizarCliente = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    Public Function LocalizarCodigo(ByVal pCodigoCliente As Integer, ByVal pCodigoProduto As Integer) As Boolean

        Dim lStr As String

        LocalizarCodigo = False

        lStr = " WHERE [Codigo do Cliente] = " & CStr(pCodigoCliente)
        lStr = lStr & " AND [Codigo do Produto] = " & CStr(pCodigoProduto)
        gSQL = PreparaSQL(lStr, "")

        If Localizar(1, True) Then
            LocalizarCodigo = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the lowest pair, ordered by client then product. Only codes above zero qualify, so a
    ''' row with a zero or negative code in either column is never reached by this method.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim lStr As String

        LocalizarPrimeiro = False

        lStr = " WHERE [Codigo do Cliente] > " & CStr(0)
        lStr = lStr & " AND [Codigo do Produto] > " & CStr(0)
        gSQL = PreparaSQL(lStr, "ORDER BY [Codigo do Cliente] ASC, [Codigo do Produto] ASC")

        If Localizar(1, True) Then
            LocalizarPrimeiro = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Mirrors LocalizarAnterior in ascending order: the &gt;= keeps the current pair first, and
    ''' the row read after it is the next pair. Example: with rows (1,5), (1,7), (2,3) and current
    ''' (1,7), the reader returns (1,7), (2,3), so (2,3) is loaded. At the last pair, or when the
    ''' current pair is gone, nothing is loaded and False is returned.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim lStr As String
        Dim lAchou, lEncontrou As Boolean

        LocalizarProximo = False
        lAchou = False

        lStr = " WHERE ([Codigo do Cliente] > " & CStr(mCodigoCliente) & " OR ([Codigo do Cliente] = " & CStr(mCodigoCliente) & " AND [Codigo do Produto] >= " & CStr(mCodigoProduto) & "))"
        gSQL = PreparaSQL(lStr, "ORDER BY [Codigo do Cliente] ASC, [Codigo do Produto] ASC")

        If Localizar(20, False) Then

            Do While drTabela.Read

                If Not lAchou Then

                    If drTabela.Item("Codigo do Cliente") = mCodigoCliente And drTabela.Item("Codigo do Produto") = mCodigoProduto Then
                        lAchou = True
                    End If

                Else

                    lEncontrou = True
                    Exit Do

                End If

            Loop

        End If

        If lEncontrou Then
            LocalizarProximo = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the highest pair by reading TOP 1 in descending order. The bound 999999999 is
    ''' exclusive, so rows whose codes reach it in either column are skipped.
    ''' </summary>
    Public Function LocalizarUltimo() As Boolean

        Dim lStr As String

        LocalizarUltimo = False

        lStr = " WHERE [Codigo do Cliente] < " & CStr(999999999)
        lStr = lStr & " AND [Codigo do Produto] < " & CStr(999999999)
        gSQL = PreparaSQL(lStr, "ORDER BY [Codigo do Cliente] DESC, [Codigo do Produto] DESC")

        If Localizar(1, True) Then
            LocalizarUltimo = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

#End Region

#Region "Carrega Grade"

    ''' <summary>
    ''' Runs a caller-supplied SELECT and fills a new DataSet under the table name
    ''' Movimento_Desconto_Personalizado. On error a message is shown and the function returns
    ''' Nothing, because MontaDS is never assigned, so callers must check for that.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim lDataSet As New DataSet

        Try

            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)

            daTabela.Fill(lDataSet, "Movimento_Desconto_Personalizado")

            MontaDS = lDataSet

        Catch

            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

        End Try

    End Function

#End Region

#Region "Funçoes Internas"

    ''' <summary>
    ''' Copies the current row of drTabela into the properties, so drTabela must already be
    ''' positioned on a row. Option Strict Off lets the Object values convert implicitly, but a
    ''' DBNull in any column raises a cast error here.
    ''' </summary>
    Private Sub AtribuiValor()

        CodigoCliente = drTabela.Item("Codigo do Cliente")
        CodigoProduto = drTabela.Item("Codigo do Produto")
        PercentualaDescontar = drTabela.Item("Percentual a Descontar")
        ValoraDescontar = drTabela.Item("Valor a Descontar")
        Desconto = drTabela.Item("Desconto")
        PrecoFixo = drTabela.Item("Preco Fixo")
        PrecoParaECF = drTabela.Item("Preco para ECF")

    End Sub

    ''' <summary>
    ''' Runs gSQL as a reader into drTabela. With pLeRegistro True it also reads the first row and
    ''' returns True only if one exists. With False it returns True as soon as the reader opens and
    ''' leaves all reading to the caller. The reader stays open and cmd undisposed for the caller to
    ''' close. Errors show a message and return False.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean

        AtualizaRecordset = False

        ' insere o TOP na sentença para limitar a quantidade de registros
        Dim lTamanho As Short
        lTamanho = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Needs gSQL to start with the six letters SELECT. For example, 'SELECT [Codigo...'
            ' with pQtdRegistro 20 becomes 'SELECT TOP 20 [Codigo...'. A pQtdRegistro of zero or
            ' less leaves the query unlimited.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & pQtdRegistro & Mid(gSQL, 7, lTamanho - 6)
        End If

        Try

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read Then
                    AtualizaRecordset = True
                End If
            Else
                AtualizaRecordset = True
            End If

        Catch

            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function

    ''' <summary>
    ''' Passes its arguments to AtualizaRecordset and returns the same result.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean

        Localizar = False

        If AtualizaRecordset(pQtdRegistro, pLeRegistro) Then
            Localizar = True
        End If

    End Function

    ''' <summary>
    ''' Joins the fixed SELECT of all seven columns with the condition and order text. Trim drops
    ''' the trailing space left when xTipoOrdem is empty, as in LocalizarCodigo and ExisteProduto.
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT [Codigo do Cliente], [Codigo do Produto], [Percentual a Descontar], [Valor a Descontar], Desconto, [Preco Fixo], [Preco para ECF]" & _
        " FROM Movimento_Desconto_Personalizado " & xCondicao & " " & xTipoOrdem)

    End Function

#End Region

End Class
