''' <summary>
''' Keeps one Tipo_Movimento row (code and name) in memory and reads or writes it through the shared
''' gConn connection and gSQL string. The public lookups only build a WHERE and ORDER BY with
''' PreparaSQL. The private Localizar runs the query through AtualizaRecordset, which adds TOP 1 and
''' reads one row, then copies that row into the fields and releases the reader and command.
''' Anterior and Proximo step from the Codigo already held, so they depend on an earlier successful
''' lookup. Incluir, Alterar and Excluir report success when at least one row is affected.
''' </summary>
Public Class cTipoMovimento
    'Variaveis Internas
    Dim mCodigo As Short
    Dim mNome As String
    'Variaveis com acesso ao Banco de Dados
    Dim daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' AtualizaRecordset fills drTabela and cmd, and Localizar closes and disposes them after the
    ''' values are copied out.
    ''' </summary>
    Dim drTabela As OleDb.OleDbDataReader
    Dim cmd As OleDb.OleDbCommand

    'Propriedades com permissao de escrita, leitura ou ambos
    Public Property Codigo() As Short
        Get
            ' The held Codigo is also the reference point for LocalizarAnterior and
            ' LocalizarProximo.
            Codigo = mCodigo
        End Get
        Set(ByVal Valor As Short)
            mCodigo = Valor
        End Set
    End Property

    Public Property Nome() As String
        Get
            Nome = mNome
        End Get
        Set(ByVal Valor As String)
            mNome = Valor
        End Set
    End Property

    Public Function LocalizarCodigo(ByVal nCodigo As Short) As Boolean

        Dim bRetorno As Boolean = False
        ' A miss returns False and leaves the fields holding the previous record.
        Dim xCondicao As String = " WHERE Codigo = " & nCodigo

        gSQL = PreparaSQL(xCondicao, "")
        bRetorno = Localizar()
        Return bRetorno

    End Function

    Public Function LocalizarAnterior() As Boolean

        Dim bRetorno As Boolean = False
        ' With held Codigo 5 and rows 1, 4 and 8, the descending order with TOP 1 yields 4; at the
        ' first record it returns False.
        Dim pCondicao As String = " WHERE Codigo < " & mCodigo
        Dim pOrdem As String = "ORDER BY Codigo DESC"

        gSQL = PreparaSQL(pCondicao, pOrdem)
        bRetorno = Localizar()
        Return bRetorno

    End Function

    Public Function LocalizarNome(ByVal nNome As String) As Boolean

        Dim bRetorno As Boolean = False

        ' Compares the whole name after PreparaTexto, so only an exact match is loaded.
        gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(nNome), "")
        bRetorno = Localizar()
        Return bRetorno

    End Function

    Public Function LocalizarPrimeiro() As Boolean

        Dim bRetorno As Boolean = False
        ' Rows with code 0 or below are never reached as the first record.
        Dim pCondicao As String = " WHERE Codigo > 0"
        Dim pOrdem As String = "ORDER BY Codigo ASC"

        gSQL = PreparaSQL(pCondicao, pOrdem)
        bRetorno = Localizar()
        Return bRetorno

    End Function
    Public Function LocalizarProximo() As Boolean

        Dim bRetorno As Boolean = False
        ' With held Codigo 5 and rows 1, 4 and 8 this yields 8.
        Dim pCondicao As String = " WHERE Codigo > " & mCodigo
        Dim pOrdem As String = "ORDER BY Codigo ASC"

        gSQL = PreparaSQL(pCondicao, pOrdem)
        bRetorno = Localizar()
        Return bRetorno

    End Function
    Public Function LocalizarUltimo() As Boolean

        Dim bRetorno As Boolean = False
        ' Codes of 9999 and above are excluded, so the last record is the highest code below 9999.
        Dim pCondicao As String = " WHERE Codigo < " & 9999
        Dim pOrdem As String = "ORDER BY Codigo DESC"

        gSQL = PreparaSQL(pCondicao, pOrdem)
        bRetorno = Localizar()
        Return bRetorno

    End Function
    Public Function Incluir() As Boolean

        Dim bRetorno As Boolean = False

        Try
            gSQL = "INSERT INTO Tipo_Movimento ( Codigo, Nome ) VALUES ( "

            ' The values follow the column order Codigo then Nome, with ' )' closing the list.
            sqlNumero(1, mCodigo, ", ")
            sqlTexto(1, mNome, " )")
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                bRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return bRetorno

    End Function

    ''' <summary>
    ''' nCodigo picks the row and mCodigo is written into it, so a row can be renumbered: nCodigo 3
    ''' with mCodigo 6 turns row 3 into row 6.
    ''' </summary>
    Public Function Alterar(ByVal nCodigo As Short) As Boolean

        Dim bRetorno As Boolean = False
        Try
            gSQL = "UPDATE Tipo_Movimento SET "

            sqlNumero(2, "Codigo = ", mCodigo)
            sqlTexto(2, ", Nome = ", mNome)
            gSQL &= " WHERE Codigo = " & nCodigo

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                bRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return bRetorno

    End Function

    ''' <summary>
    ''' Deletes by the code passed in, not the held one, and returns False when no row had it.
    ''' </summary>
    Public Function Excluir(ByVal nCodigo As Short) As Boolean

        Dim bRetorno As Boolean = False

        Try
            gSQL = "DELETE FROM Tipo_Movimento"
            gSQL &= " WHERE Codigo = " & nCodigo

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                bRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return bRetorno

    End Function

    ''' <summary>
    ''' On error it shows the message and ends without a Return, so the caller receives Nothing
    ''' instead of a DataSet.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As New DataSet

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Tipo_Movimento")
            Return ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        Dim xSQL As String
        ' Trim removes the trailing space left when the order is empty.
        xSQL = "SELECT Codigo, Nome FROM Tipo_Movimento " & xCondicao & " " & xTipoOrdem
        Return Trim(xSQL)
    End Function

    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean

        Dim bRetorno As Boolean = False
        Dim posT As Short = Len(gSQL)

        If (xQtdRegistro > 0) Then
            ' Relies on gSQL starting with SELECT: 'SELECT Codigo, Nome FROM ...' becomes 'SELECT
            ' TOP 1 Codigo, Nome FROM ...'.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, posT - 6)
        End If

        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            ' Success means a first row was read, and the reader is left open for AtribuiValor.
            If drTabela.Read Then
                bRetorno = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return bRetorno

    End Function

    Private Sub AtribuiValor()

        ' A DBNull in either column would make the implicit conversion to Short or String throw.
        Codigo = drTabela.Item("Codigo")
        Nome = drTabela.Item("Nome")

    End Sub

    Private Function Localizar() As Boolean

        Dim bRetorno As Boolean = False

        If AtualizaRecordset(1) Then
            bRetorno = True
            AtribuiValor()
        End If
        ' The reader is closed only after AtribuiValor has copied its values.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return bRetorno

    End Function


End Class
