''' <summary>
''' Reads and writes rows of the GrupoTipoMovimentoCaixa table, whose key is the pair Tipo do
''' Movimento and Codigo do Grupo, and holds the current row in the TipoMovimento and CodigoGrupo
''' properties. Every statement is written as text into the shared sbSQL builder and run on gConn.
''' Errors and zero-row results are logged through CriaLogRN with the SQL text rather than raised.
''' Each lookup calls PreparaSbSQL to write the SELECT, then Localizar to add TOP, open a reader and
''' copy a row through AtribuiValor. LocalizarAnterior and LocalizarProximo need the properties to
''' hold an existing key, since they scan for it and load the row after it.
''' </summary>
Public Class cGrupoTipoMovimentoCaixa

#Region " Declaração "

    Private mTipoMovimento As Short
    Private mCodigoGrupo As Short

    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Reader shared with Localizar; LocalizarAnterior and LocalizarProximo keep reading it after
    ''' Localizar returns, so it must stay open until they finish.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    ''' <summary>
    ''' Command of the latest operation; each method replaces it and disposes it when done.
    ''' </summary>
    Private cmd As OleDb.OleDbCommand

#End Region

#Region " Propriedades "

    Public Property TipoMovimento() As Short
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As Short)
            mTipoMovimento = Value
        End Set
    End Property

    Public Property CodigoGrupo() As Short
        Get
            CodigoGrupo = mCodigoGrupo
        End Get
        Set(ByVal Value As Short)
            mCodigoGrupo = Value
        End Set
    End Property

#End Region

#Region " Métodos "

    ''' <summary>
    ''' Updates the row keyed by the parameters and writes the current property values into both key
    ''' columns, so a row is rekeyed by setting the new key in the properties and passing the old
    ''' one here. Returns True only when at least one row changed; no match or an exception logs the
    ''' statement and returns False.
    ''' </summary>
    Public Function Alterar(ByVal pTipoMovimento As Short, ByVal pCodigoGrupo As Short) As Boolean
        Alterar = False
        Try
            ' sbSQL is shared by every method, so it is emptied before a new statement is written.
            sbSQL.Remove(0, sbSQL.Length)
            sbSQL.Append("UPDATE GrupoTipoMovimentoCaixa SET ")
            sqlNumeroSB(2, "[Tipo do Movimento] = ", mTipoMovimento)
            sqlNumeroSB(2, ", [Codigo do Grupo] = ", mCodigoGrupo)
            sbSQL.Append(" WHERE [Tipo do Movimento] = ")
            sbSQL.Append(pTipoMovimento)
            sbSQL.Append(" AND [Codigo do Grupo] = ")
            sbSQL.Append(pCodigoGrupo)
            cmd = New OleDb.OleDbCommand(sbSQL.ToString, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar.", Err.Description, sbSQL.ToString)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, sbSQL.ToString)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row with the given key; True only if a row was removed, otherwise the statement
    ''' is logged and False returned.
    ''' </summary>
    Public Function Excluir(ByVal pTipoMovimento As Short, ByVal pCodigoGrupo As Short) As Boolean
        Excluir = False
        Try
            sbSQL.Remove(0, sbSQL.Length)
            sbSQL.Append("DELETE FROM GrupoTipoMovimentoCaixa")
            sbSQL.Append(" WHERE [Tipo do Movimento] = ")
            sbSQL.Append(pTipoMovimento)
            sbSQL.Append(" AND [Codigo do Grupo] = ")
            sbSQL.Append(pCodigoGrupo)
            cmd = New OleDb.OleDbCommand(sbSQL.ToString, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Não foi possível excluir.", Err.Description, sbSQL.ToString)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, sbSQL.ToString)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Inserts a row from the current properties; a rejected insert is logged and gives False.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            sbSQL.Remove(0, sbSQL.Length)
            sbSQL.Append("INSERT INTO GrupoTipoMovimentoCaixa ( [Tipo do Movimento], [Codigo do Grupo] ) VALUES ( ")
            sqlNumeroSB(1, mTipoMovimento, ", ")
            sqlNumeroSB(1, mCodigoGrupo, " )")
            cmd = New OleDb.OleDbCommand(sbSQL.ToString, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir.", Err.Description, sbSQL.ToString)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, sbSQL.ToString)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Moves to the key just before the current one in ascending order. Rows with Tipo do Movimento
    ''' up to the current value are read in descending order, and the scan loads the row right after
    ''' the current key. Example: rows (1,5), (2,3) and (2,7) with current (2,7) are read as (2,7),
    ''' (2,3), (1,5), so (2,3) is loaded. At the first key, or when the key is absent, it returns
    ''' False and the properties stay unchanged.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim xAchei As Boolean

        Dim xCondicao As String

        LocalizarAnterior = False

        xCondicao = "WHERE [Tipo do Movimento] <= " & mTipoMovimento

        PreparaSbSQL(xCondicao, "ORDER BY [Tipo do Movimento] DESC, [Codigo do Grupo] DESC")

        ' Count 0 keeps TOP off so every candidate row comes back, and the reader is left open and
        ' unread for the loop.
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If Not xAchei Then
                    If drTabela.Item("Tipo do Movimento") = mTipoMovimento And drTabela.Item("Codigo do Grupo") = mCodigoGrupo Then
                        xAchei = True
                    End If
                Else
                    LocalizarAnterior = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If

        ' Localizar was told not to close, so the reader and command are released here.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    Public Function LocalizarCodigo(ByVal pTipoMovimento As Short, ByVal pCodigoGrupo As Short) As Boolean
        Dim xCondicao As String

        LocalizarCodigo = False

        xCondicao = "WHERE [Tipo do Movimento] = " & pTipoMovimento
        xCondicao = xCondicao & " AND [Codigo do Grupo] = " & pCodigoGrupo

        PreparaSbSQL(xCondicao, "")

        ' Count 1 makes the query SELECT TOP 1, and the flags read the row, copy it and close the
        ' reader.
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False

        PreparaSbSQL("", "ORDER BY [Tipo do Movimento] ASC, [Codigo do Grupo] ASC")

        LocalizarPrimeiro = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Mirrors LocalizarAnterior in ascending order. With rows (1,5), (2,3) and (2,7) and current
    ''' (2,3), it passes (2,3) and loads (2,7). The last key, or a key not in the table, returns
    ''' False.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim xAchei As Boolean

        Dim xCondicao As String

        LocalizarProximo = False

        xCondicao = "WHERE [Tipo do Movimento] >= " & mTipoMovimento

        PreparaSbSQL(xCondicao, "ORDER BY [Tipo do Movimento] ASC, [Codigo do Grupo] ASC")

        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If Not xAchei Then
                    If drTabela.Item("Tipo do Movimento") = mTipoMovimento And drTabela.Item("Codigo do Grupo") = mCodigoGrupo Then
                        xAchei = True
                    End If
                Else
                    LocalizarProximo = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    Public Function LocalizarUltimo() As Boolean
        LocalizarUltimo = False

        PreparaSbSQL("", "ORDER BY [Tipo do Movimento] DESC, [Codigo do Grupo] DESC")

        LocalizarUltimo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Fills a new DataSet table named GrupoTipoMovimentoCaixa from any query; on error it logs the
    ''' query and returns Nothing, since the return value is never assigned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "GrupoTipoMovimentoCaixa")
            MontaDS = ds
        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro inesperado", Err.Description, pSQL)
        Finally

        End Try
    End Function

#End Region

#Region " Rotinas Diversas "

    Private Sub AtribuiValor()
        ' Works only while drTabela is open and positioned on a row.
        TipoMovimento = drTabela.Item("Tipo do Movimento")
        CodigoGrupo = drTabela.Item("Codigo do Grupo")
    End Sub

    ''' <summary>
    ''' Runs the SELECT in sbSQL. A positive pQtdRegistro adds TOP n. pLeRegistro reads the first
    ''' row and returns whether one exists; without it, True means only that the reader opened.
    ''' pAtribuiValor copies the row, and pFecha closes the reader and command, which otherwise the
    ''' caller must close.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim xTamanho As Short

        Dim xStr As System.Text.StringBuilder

        Localizar = False

        xTamanho = Len(gSQL)

        If pQtdRegistro > 0 Then
            xStr = New System.Text.StringBuilder
            xStr.Append("SELECT TOP ")
            xStr.Append(pQtdRegistro)

            ' Replace acts on every SELECT in the text, and PreparaSbSQL writes only one, so count
            ' 1 gives SELECT TOP 1 [Tipo do Movimento], ...
            sbSQL.Replace("SELECT", xStr.ToString)
        End If

        Try
            cmd = New OleDb.OleDbCommand(sbSQL.ToString, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True

                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro inesperado", Err.Description, sbSQL.ToString)
        Finally
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Rewrites sbSQL as a SELECT of both key columns, followed by the condition and the order;
    ''' either part may be empty.
    ''' </summary>
    Private Sub PreparaSbSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String)
        sbSQL.Remove(0, sbSQL.Length)
        sbSQL.Append("SELECT [Tipo do Movimento], [Codigo do Grupo] FROM GrupoTipoMovimentoCaixa ")
        sbSQL.Append(pCondicao)
        sbSQL.Append(" ")
        sbSQL.Append(pTipoOrdem)
    End Sub

#End Region

End Class
