' Reads and writes rows of the MovimentoObservacao table through OLE DB, keyed by Empresa, Tipo de
' Observacao and Codigo do Produto. The four properties hold the current row: Incluir and Alterar
' write them, and the Localizar* methods fill them. Every query is built in the shared gSQL string
' and run on gConn. The navigation methods build a WHERE and ORDER BY clause, pass it through
' PreparaSQL, and hand it to Localizar, which keeps only the first row and copies it into the
' properties through AtribuiValor. Errors are logged with CriaLogRN and the method returns False.
Imports System.Data.OleDb

Public Class cMovimentoObservacao

    Private mEmpresa As Short
    Private mTipoObservacao As Short
    Private mCodigoProduto As Integer
    Private mObservacao As String

    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Each Localizar call replaces this reader, and AtribuiValor reads the current row from it.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' One command field is shared by every method, and each call replaces it.
    ''' </summary>
    Private cmd As OleDbCommand

#Region "Propriedades"
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    Public Property TipoObservacao() As Short
        Get
            TipoObservacao = mTipoObservacao
        End Get
        Set(ByVal Value As Short)
            mTipoObservacao = Value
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
    Public Property Observacao() As String
        Get
            Observacao = mObservacao
        End Get
        Set(ByVal Value As String)
            mObservacao = Value
        End Set
    End Property
#End Region

#Region "Comandos SQL"
    ''' <summary>
    ''' The SET list writes the key columns from the properties, while the WHERE clause finds the
    ''' row by the parameters. This lets a row be moved to a new key. It returns True only if at
    ''' least one row changed, and False if nothing matched or an error was logged.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pTipoObservacao As Short, ByVal pCodigoProduto As Integer) As Boolean

        Try

            gSQL = "UPDATE MovimentoObservacao" & _
                   " SET "

            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", [Tipo de Observacao] = ", CStr(mTipoObservacao))
            sqlNumero(2, ", [Codigo do Produto] = ", CStr(mCodigoProduto))

            ' The observation text goes in as a positional OLE DB parameter, not as concatenated
            ' text, so it fills the only ? placeholder in this statement.
            gSQL = gSQL & ", Observacao = ?"

            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND [Tipo de Observacao] = " & CStr(pTipoObservacao)
            gSQL = gSQL & "   AND [Codigo do Produto] = " & CStr(pCodigoProduto)

            cmd = New OleDbCommand(gSQL, gConn)
            cmd.Parameters.Add(ParametroObservacao())

            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", "", gSQL)
            End If

        Catch

            Call CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)

        Finally

            cmd.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' Deletes by the given key, not by the properties, and returns False when no row matched.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pTipoObservacao As Short, ByVal pCodigoProduto As Integer) As Boolean

        Try

            gSQL = "DELETE FROM MovimentoObservacao"

            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND [Tipo de Observacao] = " & CStr(pTipoObservacao)
            gSQL = gSQL & "   AND [Codigo do Produto] = " & CStr(pCodigoProduto)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", "", gSQL)
            End If

        Catch

            Call CriaLogRN(Me.GetType.Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)

        Finally

            cmd.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' The three keys are taken from the properties and the text is passed as the single ?
    ''' parameter. It returns True when the insert affects a row.
    ''' </summary>
    Public Function Incluir() As Boolean

        Try

            gSQL = "INSERT INTO MovimentoObservacao" & _
                   " ( Empresa, [Tipo de Observacao], [Codigo do Produto], Observacao )" & _
                   " VALUES ( "

            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mTipoObservacao), ", ")
            sqlNumero(1, CStr(mCodigoProduto), ", ")
            gSQL = gSQL & "? )"

            cmd = New OleDbCommand(gSQL, gConn)
            cmd.Parameters.Add(ParametroObservacao())

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "", gSQL)
            End If

        Catch

            Call CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)

        Finally

            cmd.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' A property value of Nothing is stored as SQL NULL. AtribuiValor turns NULL back into
    ''' Nothing, so an empty observation makes the round trip unchanged.
    ''' </summary>
    Private Function ParametroObservacao() As OleDbParameter

        Dim p As New OleDbParameter
        p.ParameterName = "Observacao"
        If mObservacao Is Nothing Then
            p.Value = DBNull.Value
        Else
            p.Value = mObservacao
        End If
        Return p

    End Function
#End Region

#Region "Lista de dados"
    ''' <summary>
    ''' Moves to the nearest lower product code within the current company and type. For example,
    ''' with current code 50 and stored codes 10, 40 and 70, the condition &lt; 50 plus the DESC
    ''' order and Top 1 gives 40, which is loaded into the properties. If no row qualifies, it
    ''' returns False and the properties are unchanged.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim lCondicao As String

        lCondicao &= " WHERE Empresa = " & CStr(mEmpresa)
        lCondicao &= "   AND [Tipo de Observacao] = " & CStr(mTipoObservacao)
        lCondicao &= "   AND [Codigo do Produto] < " & CStr(mCodigoProduto)

        gSQL = PreparaSQL(lCondicao, "ORDER BY [Codigo do Produto] DESC")

        LocalizarAnterior = Localizar(1, True, True, True)

    End Function
    ''' <summary>
    ''' The exact-key lookup needs no ORDER BY, so it passes an empty order string and PreparaSQL
    ''' trims the leftover space.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pTipoObservacao As Short, ByVal pCodigoProduto As Integer) As Boolean

        Dim lCondicao As String = ""
        LocalizarCodigo = False

        lCondicao &= " WHERE Empresa = " & CStr(pEmpresa)
        lCondicao &= "   AND [Tipo de Observacao] = " & CStr(pTipoObservacao)
        lCondicao &= "   AND [Codigo do Produto] = " & CStr(pCodigoProduto)

        gSQL = PreparaSQL(lCondicao, "")

        LocalizarCodigo = Localizar(1, True, True, True)

    End Function
    ''' <summary>
    ''' With no code condition and ASC order, Top 1 returns the lowest product code for the current
    ''' company and type.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim lCondicao As String

        lCondicao &= " WHERE Empresa = " & CStr(mEmpresa)
        lCondicao &= "   AND [Tipo de Observacao] = " & CStr(mTipoObservacao)

        gSQL = PreparaSQL(lCondicao, "ORDER BY [Codigo do Produto] ASC")

        LocalizarPrimeiro = Localizar(1, True, True, True)

    End Function
    ''' <summary>
    ''' This mirrors LocalizarAnterior. With current code 50 and stored codes 10, 40 and 70, the
    ''' condition &gt; 50 with ASC order gives 70.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim lCondicao As String

        lCondicao &= " WHERE Empresa = " & CStr(mEmpresa)
        lCondicao &= "   AND [Tipo de Observacao] = " & CStr(mTipoObservacao)
        lCondicao &= "   AND [Codigo do Produto] > " & CStr(mCodigoProduto)

        gSQL = PreparaSQL(lCondicao, "ORDER BY [Codigo do Produto] ASC")

        LocalizarProximo = Localizar(1, True, True, True)

    End Function
    ''' <summary>
    ''' Unlike First, Previous and Next, this takes the company and type as parameters instead of
    ''' reading the properties.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short, ByVal pTipoObservacao As Short) As Boolean

        Dim lCondicao As String

        lCondicao &= " WHERE Empresa = " & CStr(pEmpresa)
        lCondicao &= "   AND [Tipo de Observacao] = " & CStr(pTipoObservacao)

        gSQL = PreparaSQL(lCondicao, "ORDER BY [Codigo do Produto] DESC")

        LocalizarUltimo = Localizar(1, True, True, True)

    End Function
    ''' <summary>
    ''' Runs any SQL it is given into a table named MovimentoObservacao. On an error it logs and
    ''' returns Nothing, so callers must check for that.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As New DataSet

        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)

            daTabela.Fill(ds, "MovimentoObservacao")

            MontaDS = ds

        Catch

            Call CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)

        Finally

        End Try

    End Function
    Private Sub AtribuiValor()

        ' Records which column was being read, so the log entry shows which field failed to
        ' convert.
        Dim xLocal As Short

        Try

            xLocal = 1
            Me.Empresa = drTabela.Item("Empresa")
            xLocal = 2
            Me.TipoObservacao = drTabela.Item("Tipo de Observacao")
            xLocal = 3
            Me.CodigoProduto = drTabela.Item("Codigo do Produto")
            xLocal = 4
            Me.Observacao = If(IsDBNull(drTabela.Item("Observacao")), Nothing, CStr(drTabela.Item("Observacao")))

        Catch ex As Exception

            Call CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)

        End Try

    End Sub
    ''' <summary>
    ''' It only loads properties when pLeRegistro and pAtribuiValor are both True and a row exists.
    ''' The reader is closed only when pFecha is True, and all callers here pass True.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Dim xTamanho As Short

        Localizar = False

        xTamanho = CShort(Len(gSQL))

        If pQtdRegistro > 0 Then
            ' Inserts a row limit right after the first six characters, the SELECT keyword. For
            ' example, "SELECT Empresa, ..." becomes "SELECT Top 1 Empresa, ...". This depends on
            ' gSQL starting with SELECT, which PreparaSQL guarantees.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, xTamanho - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)

            drTabela = cmd.ExecuteReader

            If pLeRegistro Then

                If drTabela.Read = True Then

                    Localizar = True

                    If pAtribuiValor = True Then
                        Call AtribuiValor()
                    End If

                End If

            Else

                ' Without reading, success only means the reader opened.
                Localizar = True

            End If

        Catch

            Call CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)

        Finally

            If pFecha = True Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If

        End Try

    End Function
    ''' <summary>
    ''' Trim removes the trailing space left when the order clause is empty, so the text still
    ''' starts with SELECT for the Top insertion in Localizar.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, [Tipo de Observacao], [Codigo do Produto], Observacao" & _
            " FROM MovimentoObservacao " & pCondicao & " " & pTipoOrdem)

    End Function
#End Region

End Class
