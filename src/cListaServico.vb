' Loads and saves single ListaServico rows (Codigo, Nome, Descricao) through the shared connection
' gConn, building each statement in the shared string gSQL. Incluir, Alterar and Excluir return
' True only when at least one row is affected, and otherwise log through CriaLogRN. Each
' Localizar* method builds a SELECT with PreparaSQL, and Localizar limits it to the first row and
' copies that row into the properties through AtribuiValor. LocalizarAnterior and LocalizarProximo
' start from the current Codigo, so a row should be loaded first. MontaDS fills a DataSet from any
' SQL text.
Imports System.Windows.Forms

Public Class cListaServico

    Private mCodigo As Short
    Private mNome As String
    Private mDescricao As String

    Private daTabela As OleDb.OleDbDataAdapter
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand
    ''' <summary>
    ''' Carries the searched name from LocalizarNome into Localizar, which reads and clears it so a
    ''' later search never binds a stale parameter.
    ''' </summary>
    Private mNomeBusca As String

    Public Property Codigo() As Short
        Get
            Return mCodigo
        End Get

        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property
    Public Property Nome() As String
        Get
            Return mNome
        End Get

        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property
    Public Property Descricao() As String
        Get
            Return mDescricao
        End Get

        Set(ByVal Value As String)
            mDescricao = Value
        End Set
    End Property
    Public Function Alterar(ByVal pCodigo As Short) As Boolean

        ' Starts False; only an affected-row count above zero sets True, and a caught exception
        ' leaves it False.
        Alterar = False

        Try
            gSQL = "UPDATE ListaServico SET "
            sqlNumero(2, "Codigo = ", mCodigo.ToString)

            ' OleDb binds ? placeholders by position, so the two AdicionaTexto calls below must
            ' stay in the order Nome, Descricao.
            gSQL = gSQL & ", Nome = ?, Descricao = ?"

            ' pCodigo picks the row to update while mCodigo supplies the new value, so a row's
            ' code can be changed by loading it, setting Codigo, and passing the old code here.
            gSQL = gSQL & " WHERE Codigo = " & pCodigo

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            AdicionaTexto(cmd, "Nome", mNome)
            AdicionaTexto(cmd, "Descricao", mDescricao)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", "Err.Description", gSQL)
            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)

        Finally
            cmd.Dispose()
        End Try

    End Function
    Public Function Excluir(ByVal pCodigo As Short) As Boolean

        Excluir = False

        Try
            gSQL = "DELETE FROM ListaServico"
            gSQL = gSQL & " WHERE Codigo = " & pCodigo

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", "Err.Description", gSQL)
            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)

        Finally
            cmd.Dispose()
        End Try

    End Function
    Public Function Incluir() As Boolean

        Incluir = False

        Try
            gSQL = "INSERT INTO ListaServico ( Codigo, Nome, Descricao ) VALUES ( "
            ' Codigo goes into the SQL text through sqlNumero, while the two text columns remain
            ' parameters, so the statement must keep exactly two ? marks.
            sqlNumero(1, mCodigo.ToString, ", ")
            gSQL = gSQL & "?, ? )"

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            AdicionaTexto(cmd, "Nome", mNome)
            AdicionaTexto(cmd, "Descricao", mDescricao)

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "Err.Description", gSQL)
            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)

        Finally
            cmd.Dispose()
        End Try

    End Function
    Public Function LocalizarAnterior() As Boolean

        LocalizarAnterior = False

        ' With mCodigo = 5 this selects codes below 5 in descending order, and Top 1 gives the
        ' nearest lower code, such as 3 when 4 does not exist.
        Dim xCondicao As String = " WHERE Codigo < " & mCodigo

        gSQL = PreparaSQL(xCondicao, "ORDER BY Codigo DESC")
        LocalizarAnterior = Localizar(1, True, True, True)

    End Function
    Public Function LocalizarCodigo(ByVal pCodigo As Short) As Boolean

        LocalizarCodigo = False

        Dim xCondicao As String = " WHERE Codigo = " & pCodigo

        gSQL = PreparaSQL(xCondicao, "")
        LocalizarCodigo = Localizar(1, True, True, True)

    End Function
    Public Function LocalizarNome(ByVal pNome As String) As Boolean

        LocalizarNome = False

        gSQL = PreparaSQL(" WHERE Nome = ?", "")
        ' Mapping Nothing to an empty string keeps mNomeBusca non-Nothing, so Localizar still
        ' binds the ? parameter.
        mNomeBusca = If(pNome, String.Empty)
        LocalizarNome = Localizar(1, True, True, True)

    End Function
    Public Function LocalizarPrimeiro() As Boolean

        LocalizarPrimeiro = False

        gSQL = PreparaSQL("", "ORDER BY Codigo ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)

    End Function
    Public Function LocalizarProximo() As Boolean

        LocalizarProximo = False

        Dim xCondicao As String = " WHERE Codigo > " & mCodigo

        gSQL = PreparaSQL(xCondicao, "ORDER BY Codigo ASC")
        LocalizarProximo = Localizar(1, True, True, True)

    End Function
    Public Function LocalizarUltimo() As Boolean

        LocalizarUltimo = False

        gSQL = PreparaSQL("", "ORDER BY Codigo DESC")
        LocalizarUltimo = Localizar(1, True, True, True)

    End Function
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim xDs As New DataSet

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(xDs, "ListaServico")
            Return xDs
        Catch
            ' After an exception the function ends without a Return, so the caller receives
            ' Nothing.
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            daTabela.Dispose()
            xDs.Dispose()
        End Try
    End Function
    Private Sub AtribuiValor()
        Dim xLocal As Short

        Try
            ' xLocal records which column step was running and is written to the log if a
            ' conversion fails.
            xLocal = 1
            Codigo = drTabela.Item("Codigo")
            xLocal = 2
            ' A DBNull column becomes Nothing, which AdicionaTexto later writes back as a database
            ' NULL.
            Nome = If(IsDBNull(drTabela.Item("Nome")), Nothing, CStr(drTabela.Item("Nome")))
            xLocal = 3
            Descricao = If(IsDBNull(drTabela.Item("Descricao")), Nothing, CStr(drTabela.Item("Descricao")))
        Catch erro As Exception
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
        End Try
    End Sub
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim wLen As Short
        ' Copy and clear the search name first, so the value is consumed exactly once even if the
        ' query fails.
        Dim xNomeBusca As String = mNomeBusca
        mNomeBusca = Nothing
        Localizar = False

        wLen = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Inserts the row limit after the first six characters, so "SELECT Codigo, ..."
            ' becomes "SELECT Top 1 Codigo, ...". This relies on gSQL beginning with SELECT.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, wLen - 6)
        End If

        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If xNomeBusca IsNot Nothing Then
                AdicionaTexto(cmd, "Nome", xNomeBusca)
            End If
            drTabela = cmd.ExecuteReader()

            If pLeRegistro Then
                ' Only the first row is read; when nothing matches, the result stays False and the
                ' properties keep their previous values.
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
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' With pFecha False the reader would stay open in drTabela, but every caller here
            ' passes True.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function
    Private Sub AdicionaTexto(ByVal pComando As OleDb.OleDbCommand, ByVal pNome As String, ByVal pValor As String)
        ' A Nothing string is stored as a database NULL rather than as a text value.
        If pValor Is Nothing Then
            pComando.Parameters.AddWithValue(pNome, DBNull.Value)
        Else
            pComando.Parameters.AddWithValue(pNome, pValor)
        End If
    End Sub
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        Dim xSQL As String = "SELECT Codigo, Nome, Descricao FROM ListaServico " & pCondicao & " " & pTipoOrdem
        ' Trim removes the trailing space left when pTipoOrdem is empty, so LocalizarCodigo(7)
        ' yields text ending in "WHERE Codigo = 7".
        Return Trim(xSQL)

    End Function
End Class
