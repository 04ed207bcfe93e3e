Imports System.Windows.Forms

''' <summary>
''' Represents one MovimentoLocalizacaoProduto row keyed by Empresa, Codigo da Localizacao and
''' Codigo do Produto. It provides insert, update, delete and navigation in key order, and shows
''' errors in a message box instead of logging them.
''' </summary>
Public Class cMovimentoLocalizacaoProduto

    Private mEmpresa As Short
    Private mCodigoLocalizacao As Short
    Private mCodigoProduto As Integer
    Private daTabela As OleDb.OleDbDataAdapter
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property CodigoLocalizacao() As Short
        Get
            CodigoLocalizacao = mCodigoLocalizacao
        End Get
        Set(ByVal Value As Short)
            mCodigoLocalizacao = Value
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

#Region "Metodos Alterar, Excluir e Incluir"
    ''' <summary>
    ''' The three parameters identify the existing row and the fields supply its new key, so any of
    ''' the three key columns can be changed in one call.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigoLocalizacao As Short, ByVal pCodigoProduto As Integer) As Boolean
        Alterar = False
        Try
            ' Montagem dos dados
            gSQL = "UPDATE MovimentoLocalizacaoProduto SET "
            Call sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            Call sqlNumero(2, ", [Codigo da Localizacao] = ", CStr(mCodigoLocalizacao))
            Call sqlNumero(2, ", [Codigo do Produto] = ", CStr(mCodigoProduto))
            ' All three key columns must match, so at most the single row with that combination is
            ' updated.
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND [Codigo da Localizacao] = " & CStr(pCodigoLocalizacao)
            gSQL = gSQL & "   AND [Codigo do Produto] = " & CStr(pCodigoProduto)
            ' Execução
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch
            ' Errors are reported to the user and the method returns False; the command is still
            ' disposed in Finally.
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigoLocalizacao As Short, ByVal pCodigoProduto As Integer) As Boolean
        Excluir = False
        Try
            ' Montagem dos dados
            gSQL = "DELETE FROM MovimentoLocalizacaoProduto"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND [Codigo da Localizacao] = " & CStr(pCodigoLocalizacao)
            gSQL = gSQL & "   AND [Codigo do Produto] = " & CStr(pCodigoProduto)
            ' Execução
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Removes every product linked to one location of one company. It returns True when at least
    ''' one row was deleted and False when the location had none.
    ''' </summary>
    Public Function ExcluirLocalizacao(ByVal pEmpresa As Short, ByVal pCodigoLocalizacao As Short) As Boolean
        ExcluirLocalizacao = False
        Try
            ' Montagem dos dados
            gSQL = "DELETE FROM MovimentoLocalizacaoProduto"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND [Codigo da Localizacao] = " & CStr(pCodigoLocalizacao)
            ' Execução
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ExcluirLocalizacao = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registros.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Inserts the three fields as a new row. A duplicate key or any other database error shows a
    ''' message box and returns False.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            ' Montagem dos dados
            gSQL = "INSERT INTO MovimentoLocalizacaoProduto ( Empresa, [Codigo da Localizacao], [Codigo do Produto] ) VALUES ( "
            Call sqlNumero(1, CStr(mEmpresa), ", ")
            Call sqlNumero(1, CStr(mCodigoLocalizacao), ", ")
            Call sqlNumero(1, CStr(mCodigoProduto), " )")
            ' Execução
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
#End Region

#Region "Metodos Localizar"
    ''' <summary>
    ''' Steps backwards from the row now held in the fields, within the same Empresa, using the
    ''' location and then the product code as a combined sort key.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False
        Dim vCondicao As String = " WHERE Empresa = " & CStr(mEmpresa)
        ' With the current row at location 3, product 100, this matches locations below 3 or
        ' location 3 with products below 100. The descending order and TOP 1 then pick the nearest
        ' such row.
        vCondicao = vCondicao & "  AND ([Codigo da Localizacao] < " & CStr(mCodigoLocalizacao) & " OR ([Codigo da Localizacao] = " & CStr(mCodigoLocalizacao)
        vCondicao = vCondicao & "  AND [Codigo do Produto] < " & CStr(mCodigoProduto) & "))"
        ' Montagem do select
        gSQL = PreparaSQL(vCondicao, "ORDER BY [Codigo da Localizacao] DESC, [Codigo do Produto] DESC")
        ' Execução
        If Localizar(1, True, True, True) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' The condition has no leading space, but PreparaSQL inserts one before it. The function
    ''' returns False without touching the fields when no row matches.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigoLocalizacao As Short, ByVal pCodigoProduto As Integer) As Boolean
        LocalizarCodigo = False
        Dim vCondicao As String = "WHERE Empresa = " & CStr(pEmpresa)
        vCondicao = vCondicao & " AND [Codigo da Localizacao] = " & CStr(pCodigoLocalizacao)
        vCondicao = vCondicao & " AND [Codigo do Produto] = " & CStr(pCodigoProduto)
        ' Montagem do select
        gSQL = PreparaSQL(vCondicao)
        ' Execução
        If Localizar(1, True, True, True) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Uses the Empresa already in the field, so Empresa must be set before the call, unlike
    ''' LocalizarUltimo, which takes it as a parameter.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False
        Dim vCondicao As String = " WHERE Empresa = " & CStr(mEmpresa)
        ' Montagem do select
        gSQL = PreparaSQL(vCondicao, "ORDER BY [Codigo da Localizacao] ASC, [Codigo do Produto] ASC")
        ' Execução
        If Localizar(1, True, True, True) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior, e.g. from location 3, product 100 it matches location 3 with
    ''' products above 100 or any location above 3, taking the smallest in ascending order. It
    ''' returns False at the last row.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False
        Dim vCondicao As String = " WHERE Empresa = " & CStr(mEmpresa)
        vCondicao = vCondicao & "  AND ([Codigo da Localizacao] > " & CStr(mCodigoLocalizacao) & " OR ([Codigo da Localizacao] = " & CStr(mCodigoLocalizacao)
        vCondicao = vCondicao & "  AND [Codigo do Produto] > " & CStr(mCodigoProduto) & "))"
        ' Montagem do select
        gSQL = PreparaSQL(vCondicao, "ORDER BY [Codigo da Localizacao] ASC, [Codigo do Produto] ASC")
        ' Execução
        If Localizar(1, True, True, True) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Descending order on both key columns with TOP 1 gives the highest location and, within it,
    ''' the highest product for that company.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        LocalizarUltimo = False
        Dim vCondicao As String = " WHERE Empresa = " & CStr(pEmpresa)
        ' Montagem do select
        gSQL = PreparaSQL(vCondicao, "ORDER BY [Codigo da Localizacao] DESC, [Codigo do Produto] DESC")
        ' Execução
        If Localizar(1, True, True, True) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' On failure the error text is shown and the function returns Nothing instead of a DataSet.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim dsTabela As New DataSet
        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "MovimentoLocalizacaoProduto")
            Return dsTabela
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The reader values are assigned to the Short and Integer properties through implicit
    ''' conversion.
    ''' </summary>
    Private Sub AtribuiValor()
        Me.Empresa = drTabela("Empresa")
        Me.CodigoLocalizacao = drTabela("Codigo da Localizacao")
        Me.CodigoProduto = drTabela("Codigo do Produto")
    End Sub

    ''' <summary>
    ''' The same flags as elsewhere: TOP n when pQtdRegistro is above 0, read one row, copy it into
    ''' the fields, and close the reader and command when pFecha is set.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim vQtd As Short
        Localizar = False
        vQtd = Len(gSQL)
        ' Teste para captura de 'Top'
        If pQtdRegistro > 0 Then
            ' Works as "SELECT" plus " Top n" plus the rest of the text from position 7, so gSQL
            ' must start with SELECT.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, vQtd - 6)
        End If
        Try
            ' Execução
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then
                        Call AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Only when pFecha is set are the reader and command released; otherwise the caller
            ' keeps them open.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' An empty order argument leaves trailing spaces, which Trim removes before the text is
    ''' returned.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, Optional ByVal pTipoOrdem As String = "") As String
        Dim vSQL As String
        vSQL = "SELECT Empresa, [Codigo da Localizacao], [Codigo do Produto]"
        vSQL = vSQL & " FROM MovimentoLocalizacaoProduto"
        vSQL = vSQL & " " & pCondicao
        vSQL = vSQL & " " & pTipoOrdem
        PreparaSQL = Trim(vSQL)
    End Function
#End Region

End Class
