Imports System
Imports System.Windows.Forms

Public Class cPlanoConta

    Private mEmpresa As Short
    Private mCodigo As String
    Private mNome As String
    Private mCodigoGrupo As String
    Private mTipoConta As String
    Private mContaReduzida As Short
    Private daTabela As OleDb.OleDbDataAdapter
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand


#Region " Propriedades "


    Public Property Empresa() As Short
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property Codigo() As String
        Get
            Return mCodigo
        End Get
        Set(ByVal Value As String)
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

    Public Property CodigoGrupo() As String
        Get
            Return mCodigoGrupo
        End Get
        Set(ByVal Value As String)
            mCodigoGrupo = Value
        End Set
    End Property

    Public Property TipoConta() As String
        Get
            Return mTipoConta
        End Get
        Set(ByVal Value As String)
            mTipoConta = Value
        End Set
    End Property

    Public Property ContaReduzida() As Short
        Get
            Return mContaReduzida
        End Get
        Set(ByVal Value As Short)
            mContaReduzida = Value
        End Set
    End Property

#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' Writes the current field values over the row found by pEmpresa and pCodigo. Codigo is in the
    ''' SET list but the WHERE uses pCodigo, so passing the old code while mCodigo holds a new one
    ''' renames the account; Empresa is never changed here. Returns True only when a row was
    ''' affected. A missing row gives False with no message, while an exception shows its
    ''' description and also gives False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigo As String) As Boolean

        Dim bRetorno As Boolean = False

        Try

            ' gSQL is a shared string built over several statements, so these helper calls must
            ' stay in this order, before the WHERE clause is appended below.
            gSQL = "UPDATE Plano_Conta SET "
            sqlTexto(2, "Codigo = ", Me.mCodigo)
            sqlTexto(2, ", Nome = ", Me.mNome)
            sqlTexto(2, ", [Codigo do Grupo] = ", Me.mCodigoGrupo)
            sqlTexto(2, ", [Tipo da Conta] = ", Me.mTipoConta)
            sqlNumero(2, ", [Conta Reduzida] = ", Me.mContaReduzida)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND Codigo = " & PreparaTexto(pCodigo)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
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
    ''' Deletes the row matching both company and code. Returns False when no row matched or the
    ''' command raised an error, which is shown in a message box.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigo As String) As Boolean

        Dim bRetorno As Boolean = False

        Try

            gSQL = ""
            gSQL = gSQL & "DELETE"
            gSQL = gSQL & "  FROM Plano_Conta"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND Codigo = " & PreparaTexto(pCodigo)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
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
    ''' Copies each Plano_Conta row of pEmpresaOrigem into pEmpresaDestino one at a time, using this
    ''' instance as the buffer: a source row is loaded into the fields, Empresa is switched and
    ''' Incluir inserts it. Returns True only when the source runs out with every insert succeeding.
    ''' A failed insert or an exception stops the copy, and rows already inserted stay.
    ''' </summary>
    Public Function IncluiDeOutraEmpresa(ByVal pEmpresaOrigem As Int16, ByVal pEmpresaDestino As Int16) As Boolean

        ' Local command kept apart from the cmd field, because Incluir creates and disposes that
        ' field on every call.
        Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand("", gConn)
        Dim sSql As String = "SELECT * FROM Plano_Conta WHERE Empresa = " & pEmpresaOrigem & " ORDER BY Codigo"
        Dim bRetorno As Boolean = False
        ' Last copied code, used as the paging key; "999999999" is the sentinel that ends the
        ' loop, both at normal end and after a failed insert.
        Dim sCodigo As String = "0"

        Try

            Do Until sCodigo = "999999999"

                ' Keyset paging: TOP 1 with Codigo above the last copied code, in code order,
                ' fetches the next row, starting from "0". OLE DB binds "?" by position, so the
                ' parameter name is not matched.
                sSql = "SELECT TOP 1 * FROM Plano_Conta WHERE Empresa = " & pEmpresaOrigem & " AND Codigo > " & _
                    "?" & " ORDER BY Codigo"

                cmd.CommandText = sSql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@Codigo", sCodigo)

                Me.drTabela = cmd.ExecuteReader()

                If Me.drTabela.Read = True Then

                    ' Loads the row, remembers its code for the next page and retargets the buffer
                    ' to the destination company; all other columns are copied unchanged.
                    Me.AtribuiValor()
                    sCodigo = Me.Codigo
                    Me.Empresa = pEmpresaDestino

                    ' Closed before Incluir so the insert does not run on gConn while this reader
                    ' is open.
                    Me.drTabela.Close()

                    If Me.Incluir() = False Then
                        MessageBox.Show("Não foi possível incluir a conta=" + Me.Codigo, "Registro Existente", _
                             MessageBoxButtons.OK, MessageBoxIcon.Error)
                        sCodigo = "999999999"
                    End If

                Else

                    ' No further row: the normal end of the copy and the only path that returns
                    ' True.
                    Me.drTabela.Close()
                    sCodigo = "999999999"
                    bRetorno = True

                End If

            Loop

        Catch

            If Me.drTabela IsNot Nothing AndAlso Not Me.drTabela.IsClosed Then Me.drTabela.Close()
            MessageBox.Show(Err.Description, "Erro: IncluiDeOutraEmpresa", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        cmd.Dispose()

        Return bRetorno

    End Function

    ''' <summary>
    ''' Inserts a new row from the current fields, Empresa included; the column list and the order
    ''' of the helper calls must match one to one. A duplicate key or other database error is shown
    ''' and returns False.
    ''' </summary>
    Public Function Incluir() As Boolean

        Dim bRetorno As Boolean = False

        Try

            gSQL = "INSERT INTO Plano_Conta ( Empresa, Codigo, Nome, [Codigo do Grupo], "
            gSQL = gSQL & "[Tipo da Conta], [Conta Reduzida] ) VALUES ( "
            sqlNumero(1, Me.mEmpresa, ", ")
            sqlTexto(1, Me.mCodigo, ", ")
            sqlTexto(1, Me.mNome, ", ")
            sqlTexto(1, Me.mCodigoGrupo, ", ")
            sqlTexto(1, Me.mTipoConta, ", ")
            sqlNumero(1, Me.mContaReduzida, " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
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
    ''' Loads the highest code below the current one in mEmpresa, so a record must already be
    ''' loaded. On False the fields keep their values, leaving the first record in place.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim bRetorno As Boolean = False
        Dim sCondicao As String = ""

        sCondicao = sCondicao & "WHERE Empresa = " & Me.mEmpresa
        sCondicao = sCondicao & "  AND Codigo < " & PreparaTexto(Me.mCodigo)
        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo DESC")

        bRetorno = Localizar(1)
        Return bRetorno

    End Function

    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigo As String) As Boolean

        Dim bRetorno As Boolean = False
        Dim sCondicao As String = ""

        sCondicao = sCondicao & "WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & "  AND Codigo = " & PreparaTexto(pCodigo)
        gSQL = PreparaSQL(sCondicao, "")

        bRetorno = Localizar(1)
        Return bRetorno

    End Function

    Public Function LocalizarContaReduzida(ByVal pEmpresa As Short, ByVal pContaReduzida As Short) As Boolean

        Dim bRetorno As Boolean = False
        Dim sCondicao As String = ""

        sCondicao = sCondicao & "WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & "  AND [Conta Reduzida] = " & pContaReduzida
        gSQL = PreparaSQL(sCondicao, "")

        bRetorno = Localizar(1)
        Return bRetorno

    End Function

    ''' <summary>
    ''' With duplicate names, TOP 1 without ORDER BY returns whichever row the database yields
    ''' first.
    ''' </summary>
    Public Function LocalizarNome(ByVal pEmpresa As Short, ByVal pNome As String) As Boolean

        Dim bRetorno As Boolean = False
        Dim sCondicao As String = ""

        sCondicao = sCondicao & "WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & "  AND Nome = " & PreparaTexto(pNome)
        gSQL = PreparaSQL(sCondicao, "")

        bRetorno = Localizar(1)
        Return bRetorno

    End Function

    ''' <summary>
    ''' Lowest code of mEmpresa; the condition Codigo &gt; " " skips blank codes.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim bRetorno As Boolean = False
        Dim sCondicao As String = ""

        sCondicao = sCondicao & "WHERE Empresa = " & Me.mEmpresa
        sCondicao = sCondicao & "  AND Codigo > " & PreparaTexto(" ")
        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo ASC")

        bRetorno = Localizar(1)
        Return bRetorno

    End Function

    ''' <summary>
    ''' Next code after the current one in mEmpresa; at the last row it returns False and leaves the
    ''' fields unchanged.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim bRetorno As Boolean = False
        Dim sCondicao As String = ""

        sCondicao = sCondicao & "WHERE Empresa = " & Me.mEmpresa
        sCondicao = sCondicao & "  AND Codigo > " & PreparaTexto(Me.mCodigo)
        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo ASC")

        bRetorno = Localizar(1)
        Return bRetorno

    End Function

    ''' <summary>
    ''' Highest code below "ZZZZZZZZZ" for pEmpresa. Unlike the other navigation methods, it takes
    ''' the company as a parameter rather than reading mEmpresa.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean

        Dim bRetorno As Boolean = False
        Dim sCondicao As String = ""

        sCondicao = sCondicao & "WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & "  AND Codigo < " & PreparaTexto("ZZZZZZZZZ")
        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo DESC")

        bRetorno = Localizar(1)
        Return bRetorno

    End Function

    ''' <summary>
    ''' Fills a DataSet from arbitrary SQL into a table named Plano_Conta. On error it shows the
    ''' message and, with no Return on that path, gives Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As New DataSet

        Try

            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Plano_Conta")
            Return ds

        Catch

            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally


        End Try

    End Function

    ''' <summary>
    ''' Suggests the next code in group pGrupoConta. It takes the group's highest code with
    ''' TipoConta "A", adds one numerically and left-pads with zeros to the old length: "0103" gives
    ''' 104, padded back to "0104". With no such row the result is the group plus "0001", so "101"
    ''' gives "1010001".
    ''' </summary>
    Public Function ProximaConta(ByVal pEmpresa As Short, ByVal pGrupoConta As String) As String

        Dim sProximaConta As String = pGrupoConta & "0001"
        Dim sCondicao As String = ""

        sCondicao = sCondicao & "WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & "  AND [Codigo do Grupo] = " & PreparaTexto(pGrupoConta)
        sCondicao = sCondicao & "  AND [Tipo da Conta] = " & PreparaTexto("A")
        gSQL = PreparaSQL(sCondicao, " ORDER BY Codigo DESC")

        ' AtualizaRecordset leaves the reader open on the row, so the code is read here and the
        ' reader is closed afterwards.
        If AtualizaRecordset(1) Then
            sProximaConta = CStr(CInt(drTabela("Codigo")) + 1).PadLeft(CStr(drTabela("Codigo")).Length, "0"c)
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return sProximaConta

    End Function

    ''' <summary>
    ''' Highest existing [Conta Reduzida] below 99999, plus one: 57 gives 58. With no rows it
    ''' returns 1.
    ''' </summary>
    Public Function ProximaContaReduzida(ByVal pEmpresa As Short) As Short

        Dim iProximaContaReduzida As Short = 1
        Dim sCondicao As String = ""

        sCondicao = sCondicao & "WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & "  AND [Conta Reduzida] < 99999"
        gSQL = PreparaSQL(sCondicao, " ORDER BY [Conta Reduzida] DESC")

        If AtualizaRecordset(1) Then
            iProximaContaReduzida = drTabela("Conta Reduzida") + 1
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return iProximaContaReduzida

    End Function

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Requires a successful Read on a query selecting all six columns, as PreparaSQL builds.
    ''' </summary>
    Private Sub AtribuiValor()

        Empresa = drTabela("Empresa")
        Codigo = drTabela("Codigo")
        Nome = drTabela("Nome")
        CodigoGrupo = drTabela("Codigo do Grupo")
        TipoConta = drTabela("Tipo da Conta")
        ContaReduzida = drTabela("Conta Reduzida")

    End Sub

    ''' <summary>
    ''' TOP n is spliced in after the first six characters, so gSQL must start with SELECT: "SELECT
    ''' Empresa, ..." becomes "SELECT TOP 1 Empresa, ...". A count of zero or less leaves the SQL
    ''' unchanged. The reader stays open, and the caller must close it and dispose cmd.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal pQtdRegistro As Short) As Boolean

        Dim bRetorno As Boolean = False
        Dim iTamanho As Short = Len(gSQL)

        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " TOP " & pQtdRegistro & Mid(gSQL, 7, iTamanho - 6)
        End If

        Try

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If drTabela.Read Then
                bRetorno = True
            End If

        Catch

            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return bRetorno

    End Function

    ''' <summary>
    ''' Every Localizar* method goes through here. Fields change only when a row is found, and the
    ''' reader and command are always released afterwards.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short) As Boolean

        Dim bRetorno As Boolean = False

        If AtualizaRecordset(pQtdRegistro) Then
            bRetorno = True
            AtribuiValor()
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return bRetorno

    End Function

    ''' <summary>
    ''' Trim removes the trailing space left when the order text is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        Return Trim("SELECT Empresa, Codigo, Nome, [Codigo do Grupo], [Tipo da Conta], [Conta Reduzida] FROM Plano_Conta " & pCondicao & " " & pTipoOrdem)

    End Function

#End Region

End Class
