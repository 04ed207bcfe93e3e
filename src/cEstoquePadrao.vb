Imports System.Data
Imports System.Data.OleDb

Public Class cEstoquePadrao
    ''' <summary>
    ''' The three key fields (company, product, sub-stock type) are what Alterar, Excluir and
    ''' LocalizarCodigo combine in their WHERE clauses to match a row; Incluir writes all five
    ''' fields and AtribuiValor fills them from a read.
    ''' </summary>
    Private mEmpresa As Int16
    Private mCodigoProduto As Int32
    Private mCodigoTipoSubEstoque As Int16
    Private mQuantidade As Decimal
    Private mObservacao As String

    ''' <summary>
    ''' Shared by every method: cmd is replaced on each call and disposed in Finally, and drTabela
    ''' carries the open reader from Localizar into AtribuiValor, so calls on one instance must not
    ''' overlap.
    ''' </summary>
    Dim daTabela As OleDbDataAdapter
    Dim drTabela As OleDbDataReader
    Dim cmd As OleDbCommand

    Public Property Empresa() As Int16
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Int16)
            mEmpresa = Value
        End Set
    End Property

    Public Property CodigoProduto() As Int32
        Get
            CodigoProduto = mCodigoProduto
        End Get
        Set(ByVal Value As Int32)
            mCodigoProduto = Value
        End Set
    End Property

    Public Property CodigoTipoSubEstoque() As Int16
        Get
            CodigoTipoSubEstoque = mCodigoTipoSubEstoque
        End Get
        Set(ByVal Value As Int16)
            mCodigoTipoSubEstoque = Value
        End Set
    End Property

    Public Property Quantidade() As Decimal
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal Value As Decimal)
            mQuantidade = Value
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


    ''' <summary>
    ''' The SET list comes from the current property values, while the WHERE clause uses the
    ''' parameters, so a row's key can be changed by setting new key properties and passing the old
    ''' key here.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Int16, ByVal pCodigoProduto As Int32, ByVal pCodigoTipoSubEstoque As Int16) As Boolean
        Dim lRetorno As Boolean = False

        Try
            gSQL = "UPDATE EstoquePadrao SET "
            ' In update mode (2) each helper gets the column label with its leading comma, then
            ' the member value.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlNumero(2, ", [Codigo do Produto] = ", mCodigoProduto)
            sqlNumero(2, ", [Codigo do Tipo do SubEstoque] = ", mCodigoTipoSubEstoque)
            sqlValor(2, ", Quantidade = ", mQuantidade)
            sqlTexto(2, ", Observacao = ", mObservacao)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "  AND [Codigo do Produto] = " & pCodigoProduto
            gSQL = gSQL & "  AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
            cmd = New OleDbCommand(gSQL, gConn)

            ' True only when at least one row matched; no match returns False silently, while an
            ' exception shows a message box and also returns False.
            If cmd.ExecuteNonQuery() > 0 Then
                lRetorno = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return lRetorno
    End Function

    ''' <summary>
    ''' Deletes the single row identified by all three key parts; returns False when nothing
    ''' matched.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Int16, ByVal pCodigoProduto As Int32, ByVal pCodigoTipoSubEstoque As Int16) As Boolean
        Dim lRetorno As Boolean = False

        Try
            gSQL = "DELETE FROM EstoquePadrao"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "  AND [Codigo do Produto] = " & pCodigoProduto
            gSQL = gSQL & "  AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                lRetorno = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return lRetorno
    End Function

    ''' <summary>
    ''' Drops the sub-stock filter, so every row for this product in this company is deleted at
    ''' once; True if at least one was removed.
    ''' </summary>
    Public Function ExcluirProduto(ByVal pEmpresa As Int16, ByVal pCodigoProduto As Int32) As Boolean
        Dim lRetorno As Boolean = False

        Try
            gSQL = "DELETE FROM EstoquePadrao"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "  AND [Codigo do Produto] = " & pCodigoProduto
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                lRetorno = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registros.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return lRetorno
    End Function


    ''' <summary>
    ''' Uses only the member fields, so all five properties must be set before calling.
    ''' </summary>
    Public Function Incluir() As Boolean
        Dim lRetorno As Boolean

        lRetorno = False
        Try
            gSQL = "INSERT INTO EstoquePadrao ( Empresa, [Codigo do Produto], [Codigo do Tipo do SubEstoque], Quantidade, Observacao ) VALUES ( "
            ' Insert mode (1) passes the value first and the trailing separator second; the last
            ' call closes the VALUES list with " )".
            sqlNumero(1, mEmpresa, ", ")
            sqlNumero(1, mCodigoProduto, ", ")
            sqlNumero(1, mCodigoTipoSubEstoque, ", ")
            sqlValor(1, mQuantidade, ", ")
            sqlTexto(1, mObservacao, " )")
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                lRetorno = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return lRetorno
    End Function

    Public Function LocalizarCodigo(ByVal pEmpresa As Int16, ByVal pCodigoProduto As Int32, ByVal pCodigoTipoSubEstoque As Int16) As Boolean
        Dim lRetorno As Boolean = False

        ' The key values are concatenated as numbers, giving for example " WHERE Empresa = 1  AND
        ' [Codigo do Produto] = 25  AND [Codigo do Tipo do SubEstoque] = 3".
        Dim lCondicao As String = " WHERE Empresa = " & pEmpresa
        lCondicao = lCondicao & "  AND [Codigo do Produto] = " & pCodigoProduto
        lCondicao = lCondicao & "  AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque

        gSQL = PreparaSQL(lCondicao, "")

        ' Asks for one row, reads it, copies it into the properties and closes the reader; True
        ' means the key exists and the properties now hold that row.
        lRetorno = Localizar(1, True, True, True)

        Return lRetorno
    End Function

    ''' <summary>
    ''' Runs any caller-supplied query and fills a table named EstoquePadrao in a fresh DataSet.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim lDataSet As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(lDataSet, "EstoquePadrao")
            ' If the adapter fails, MontaDS is never assigned, so the caller receives Nothing
            ' after the message box.
            MontaDS = lDataSet
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Requires drTabela to be positioned on a row; because it runs inside Localizar's Try, a
    ''' conversion failure surfaces as Localizar's message box and a False result.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela("Empresa")
        CodigoProduto = drTabela("Codigo do Produto")
        CodigoTipoSubEstoque = drTabela("Codigo do Tipo do SubEstoque")
        Quantidade = drTabela("Quantidade")
        Observacao = drTabela("Observacao")
    End Sub

    ''' <summary>
    ''' Works on whatever is in gSQL, so PreparaSQL must have built it first.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim lQtdCarac As Int16
        Dim lRetorno As Boolean = False

        lQtdCarac = Len(gSQL)
        ' Inserts TOP after the first six characters, which assumes gSQL starts with SELECT:
        ' "SELECT Empresa, ..." with 1 becomes "SELECT Top 1 Empresa, ...". Zero or less leaves
        ' the query unlimited.
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, lQtdCarac - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)

            drTabela = cmd.ExecuteReader

            ' With pLeRegistro False the result is True as soon as the query runs, leaving all
            ' reading of drTabela to the caller.
            If pLeRegistro Then
                If drTabela.Read() Then
                    lRetorno = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                lRetorno = True
            End If
        Catch
            lRetorno = False
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' With pFecha False the reader stays open for the caller; LocalizarCodigo always
            ' passes True.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

        Return lRetorno
    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim lRetorno As String

        ' Trim removes the trailing spaces left when pCondicao or pTipoOrdem is empty, so
        ' PreparaSQL("", "") yields the bare SELECT ... FROM EstoquePadrao.
        lRetorno = Trim("SELECT Empresa, [Codigo do Produto], [Codigo do Tipo do SubEstoque], Quantidade, Observacao" & _
                         " FROM EstoquePadrao" & _
                         " " & pCondicao & _
                         " " & pTipoOrdem)

        Return lRetorno
    End Function
End Class
