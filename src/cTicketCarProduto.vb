''' <summary>
''' Keeps one TicketCarProduto row (code, name, group code, group name) in memory and moves it to
''' and from the database through the shared connection gConn and the shared SQL string gSQL. Each
''' lookup builds a SELECT with PreparaSQL, then AtualizaRecordset adds Top 1 and opens a reader.
''' AtribuiValor copies the first row into the fields, and the calling method closes the reader and
''' disposes the command. LocalizarAnterior and LocalizarProximo start from the Codigo already held,
''' so a record must be loaded first for them to step from it. Incluir, Alterar and Excluir report
''' success when at least one row is affected.
''' </summary>
Public Class cTicketCarProduto
    'Variaveis Internas
    Private mCodigo As Integer
    Private mNome As String
    Private mCodigoGrupo As Short
    Private mNomeGrupo As String
    'Variaveis com acesso ao Banco de Dados
    Dim daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' drTabela and cmd are shared by every lookup: AtualizaRecordset opens them, and the public
    ''' Localizar method that called it closes the reader and disposes the command.
    ''' </summary>
    Dim drTabela As OleDb.OleDbDataReader
    Dim cmd As OleDb.OleDbCommand

    ''' <summary>
    ''' The held Codigo is also where LocalizarAnterior and LocalizarProximo start, so setting it by
    ''' hand moves the point that stepping begins from.
    ''' </summary>
    Public Property Codigo() As Integer
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Valor As Integer)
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

    Public Property CodigoGrupo() As Short
        Get
            CodigoGrupo = mCodigoGrupo

        End Get
        Set(ByVal Valor As Short)
            mCodigoGrupo = Valor
        End Set
    End Property

    Public Property NomeGrupo() As String
        Get
            NomeGrupo = mNomeGrupo
        End Get
        Set(ByVal Valor As String)
            mNomeGrupo = Valor
        End Set
    End Property

    ''' <summary>
    ''' Loads the record whose Codigo equals pCodigo; when none matches it returns False and leaves
    ''' the fields unchanged.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pCodigo As Integer) As Boolean

        Dim bRetorno As Boolean = False
        Dim xCondicao As String = " WHERE Codigo = " & pCodigo

        gSQL = PreparaSQL(xCondicao, "")
        If Localizar(1, True) Then
            bRetorno = True
            AtribuiValor()
        End If
        ' The reader is closed here, not in Localizar, because AtribuiValor has to read from it
        ' first.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return bRetorno

    End Function
    Public Function LocalizarAnterior() As Boolean

        Dim bRetorno As Boolean = False
        ' Steps back from the held code: with held Codigo 10 and rows 3, 7 and 12, the DESC order
        ' with Top 1 picks 7.
        Dim xCondicao As String = " WHERE Codigo < " & mCodigo
        Dim xOrdem As String = "ORDER BY Codigo DESC"
        gSQL = PreparaSQL(xCondicao, xOrdem)
        If Localizar(1, True) Then
            bRetorno = True
            AtribuiValor()
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return bRetorno

    End Function

    Public Function LocalizarNome(ByVal pNome As String) As Boolean

        Dim bRetorno As Boolean = False

        ' The name goes through PreparaTexto before it is joined into the WHERE clause, and only
        ' an exact match is found.
        gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(pNome), "")
        If Localizar(1, True) Then
            bRetorno = True
            AtribuiValor()
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return bRetorno

    End Function

    Public Function LocalizarPrimeiro() As Boolean

        Dim bRetorno As Boolean = False
        ' Codigo > 0 skips rows with zero or negative codes, so the first record is the smallest
        ' positive code.
        Dim pCondicao As String = " WHERE Codigo > 0"
        Dim pOrdem As String = "ORDER BY Codigo ASC"

        gSQL = PreparaSQL(pCondicao, pOrdem)
        If Localizar(1, True) Then
            bRetorno = True
            AtribuiValor()
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return bRetorno

    End Function
    Public Function LocalizarProximo() As Boolean

        Dim bRetorno As Boolean = False
        ' With held Codigo 7 and rows 3, 7 and 12 this picks 12; at the last record it returns
        ' False and the fields stay on 7.
        Dim pCondicao As String = " WHERE Codigo > " & mCodigo
        Dim pOrdem As String = "ORDER BY Codigo ASC"

        gSQL = PreparaSQL(pCondicao, pOrdem)
        If Localizar(1, True) Then
            bRetorno = True
            AtribuiValor()
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return bRetorno

    End Function
    Public Function LocalizarUltimo(ByVal pCodigo As Integer) As Boolean

        Dim bRetorno As Boolean = False
        ' The condition matches only Codigo = pCodigo, so the descending order cannot change which
        ' row comes back, and the result is the same as LocalizarCodigo(pCodigo).
        Dim xCondicao As String = " WHERE Codigo = " & pCodigo
        Dim xOrdem As String = "ORDER BY Codigo DESC"

        gSQL = PreparaSQL(xCondicao, xOrdem)
        If Localizar(1, True) Then
            bRetorno = True
            AtribuiValor()
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return bRetorno

    End Function

    Public Function Incluir() As Boolean

        Dim bRetorno As Boolean = False

        Try
            ' The column list and the value calls after it must stay in the same order: Codigo,
            ' Nome, Codigo do Grupo, Nome do Grupo. The bracketed names contain spaces.
            gSQL = "INSERT INTO TicketCarProduto ( Codigo, Nome, [Codigo do Grupo], [Nome do Grupo] ) VALUES ( "
            sqlNumero(1, mCodigo, ", ")
            sqlTexto(1, mNome, ", ")
            sqlNumero(1, mCodigoGrupo, ", ")
            ' The ' )' separator closes the VALUES list after the last value.
            sqlTexto(1, mNomeGrupo, " )")
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                bRetorno = True
            End If

        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return bRetorno

    End Function

    ''' <summary>
    ''' pCodigo selects the row and mCodigo is written into it, so a record can be renumbered: with
    ''' pCodigo 5 and mCodigo 7, row 5 becomes row 7.
    ''' </summary>
    Public Function Alterar(ByVal pCodigo As Integer) As Boolean

        Dim bRetorno As Boolean = False
        Try
            gSQL = "UPDATE TicketCarProduto SET "
            sqlNumero(2, "Codigo = ", mCodigo)
            sqlTexto(2, ", Nome = ", mNome)
            sqlNumero(2, ", [Codigo do Grupo] = ", mCodigoGrupo)
            sqlTexto(2, ", [Nome do Grupo] = ", mNomeGrupo)
            gSQL &= " WHERE Codigo = " & pCodigo
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                bRetorno = True
            End If

        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return bRetorno

    End Function

    ''' <summary>
    ''' Deletes by the code passed in, not by the held one, and returns False when no row had that
    ''' code.
    ''' </summary>
    Public Function Excluir(ByVal pCodigo As Integer) As Boolean

        Dim bRetorno As Boolean = False

        Try
            gSQL = "DELETE FROM TicketCarProduto"
            gSQL &= " WHERE Codigo = " & pCodigo
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                bRetorno = True
            End If

        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return bRetorno

    End Function

    ''' <summary>
    ''' Runs any SELECT the caller supplies and fills a table named TicketCarProduto in a new
    ''' DataSet. On error it shows the message and ends without a Return, so the caller gets
    ''' Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As New DataSet

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "TicketCarProduto")
            Return ds

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim xSQL As String
        ' Trim removes the trailing space left when no order is given.
        xSQL = "SELECT Codigo, Nome, [Codigo do Grupo], [Nome do Grupo] FROM TicketCarProduto " & pCondicao & " " & pTipoOrdem
        Return Trim(xSQL)
    End Function

    ''' <summary>
    ''' An xQtdRegistro above zero limits the query to that many rows. With xLeRegistro True,
    ''' success depends on reading a first row; with False, success only means the reader opened,
    ''' even if it holds no rows.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        Dim bRetorno As Boolean = False
        Dim posT As Short = Len(gSQL)

        If (xQtdRegistro > 0) Then
            ' Splits gSQL after the six letters of SELECT, so 'SELECT Codigo, Nome FROM ...' with
            ' 1 becomes 'SELECT Top 1 Codigo, Nome FROM ...'. gSQL must begin with SELECT for Top
            ' to land in the right place.
            gSQL = Mid(gSQL, 1, 6) & " Top " & xQtdRegistro & Mid(gSQL, 7, posT - 6)
        End If

        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' The reader is still open when this returns; the caller closes it.
            drTabela = cmd.ExecuteReader
            If xLeRegistro Then
                If drTabela.Read Then
                    bRetorno = True
                End If
            Else
                bRetorno = True
            End If
        Catch
            ' On error the message is shown and False is returned, so callers treat the failure as
            ' not found.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return bRetorno

    End Function

    Private Sub AtribuiValor()

        ' Item returns Object, which is converted implicitly to each property's type. A DBNull in
        ' any column would make that conversion throw, and the callers do not catch it.
        Codigo = drTabela.Item("Codigo")
        Nome = drTabela.Item("Nome")
        CodigoGrupo = drTabela.Item("Codigo do Grupo")
        NomeGrupo = drTabela.Item("Nome do Grupo")

    End Sub

    ''' <summary>
    ''' Passes its arguments straight through, so its result is exactly what AtualizaRecordset
    ''' returns.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        Dim bRetorno As Boolean = False
        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
            bRetorno = True
        End If
        Return bRetorno

    End Function


End Class
