' Maps one row of the MovimentoNotaFiscalSaidaItem table to properties and runs insert, update,
' delete, lookup and record-by-record navigation on it through the shared connection gConn,
' building every statement as literal text in gSQL. Writes take their values from the property
' fields, while the WHERE clauses of update, delete and key lookup come from parameters. Lookups
' build a SELECT with PreparaSQL, run it through Localizar, and copy the row into the fields with
' AtribuiValor. Previous/next navigation uses the current Data, Serie and Numero fields as its
' position, so a record must be loaded before those calls. Failures are logged with CriaLogRN and
' reported as False.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Public Class cMovimentoNotaFiscalSaidaItem

    'Variáveis para formação da propriedades:
    Private mEmpresa As Short
    ''' <summary>
    ''' Together with mSerie and mNumero, this is also the position that LocalizarAnterior and
    ''' LocalizarProximo search from.
    ''' </summary>
    Private mData As Date
    Private mSerie As String
    Private mNumero As Integer
    Private mOrdem As Short
    Private mCodigoProduto As Integer
    Private mCodigoAliquota As Short
    Private mPrecoCusto As Decimal
    Private mPrecoVenda As Decimal
    Private mQuantidade As Decimal
    Private mTotal As Decimal
    Private mSubEstoque As Short
    Private mTipoCombustivel As String
    Private mCancelado As Boolean
    Private mCFOP As String
    Private mCodigoDocumento As String

    'Variáveis para controle:
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared between Localizar and its callers: when Localizar is called with pFecha False, this
    ''' reader and cmd stay open for the caller's loop, and the caller must close and dispose them.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

#Region "Propriedades"

    Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    Property Serie() As String
        Get
            Serie = mSerie
        End Get
        Set(ByVal Value As String)
            mSerie = Value
        End Set
    End Property

    Property Numero() As Integer
        Get
            Numero = mNumero
        End Get
        Set(ByVal Value As Integer)
            mNumero = Value
        End Set
    End Property

    Property Ordem() As Short
        Get
            Ordem = mOrdem
        End Get
        Set(ByVal Value As Short)
            mOrdem = Value
        End Set
    End Property

    Property CodigoProduto() As Integer
        Get
            CodigoProduto = mCodigoProduto
        End Get
        Set(ByVal Value As Integer)
            mCodigoProduto = Value
        End Set
    End Property

    Property CodigoAliquota() As Short
        Get
            CodigoAliquota = mCodigoAliquota
        End Get
        Set(ByVal Value As Short)
            mCodigoAliquota = Value
        End Set
    End Property

    Property PrecoCusto() As Decimal
        Get
            PrecoCusto = mPrecoCusto
        End Get
        Set(ByVal Value As Decimal)
            mPrecoCusto = Value
        End Set
    End Property

    Property PrecoVenda() As Decimal
        Get
            PrecoVenda = mPrecoVenda
        End Get
        Set(ByVal Value As Decimal)
            mPrecoVenda = Value
        End Set
    End Property

    Property Quantidade() As Decimal
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal Value As Decimal)
            mQuantidade = Value
        End Set
    End Property

    Property Total() As Decimal
        Get
            Total = mTotal
        End Get
        Set(ByVal Value As Decimal)
            mTotal = Value
        End Set
    End Property

    Property SubEstoque() As Short
        Get
            SubEstoque = mSubEstoque
        End Get
        Set(ByVal Value As Short)
            mSubEstoque = Value
        End Set
    End Property

    Property TipoCombustivel() As String
        Get
            TipoCombustivel = mTipoCombustivel
        End Get
        Set(ByVal Value As String)
            mTipoCombustivel = Value
        End Set
    End Property

    Property Cancelado() As Boolean
        Get
            Cancelado = mCancelado
        End Get
        Set(ByVal Value As Boolean)
            mCancelado = Value
        End Set
    End Property

    Property CFOP() As String
        Get
            CFOP = mCFOP
        End Get
        Set(ByVal Value As String)
            mCFOP = Value
        End Set
    End Property

    Property CodigoDocumento() As String
        Get
            CodigoDocumento = mCodigoDocumento
        End Get
        Set(ByVal Value As String)
            mCodigoDocumento = Value
        End Set
    End Property

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' The key passed in as parameters selects the row to change, and the SET list writes every
    ''' field, key columns included. This lets an item be moved to a new key by changing the
    ''' properties before the call.
    ''' </summary>
    Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pCodigoDocumento As String, ByVal pSerie As String, ByVal pNumero As Integer, ByVal pOrdem As Short) As Boolean

        Alterar = False

        Try
            gSQL = "UPDATE MovimentoNotaFiscalSaidaItem SET "
            ' Every SET value comes from the m fields, not the parameters. Each call passes the
            ' column text before the value, unlike Incluir, which passes the value before its
            ' separator.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlData(2, ", Data = ", CStr(mData))
            sqlTexto(2, ", Serie = ", mSerie)
            sqlNumero(2, ", Numero = ", CStr(mNumero))
            sqlNumero(2, ", Ordem = ", CStr(mOrdem))
            sqlNumero(2, ", [Codigo de Produto] = ", CStr(mCodigoProduto))
            sqlNumero(2, ", [Codigo de Aliquota] = ", CStr(mCodigoAliquota))
            sqlValor(2, ", [Preco de Custo] = ", CStr(mPrecoCusto))
            sqlValor(2, ", [Preco de Venda] = ", CStr(mPrecoVenda))
            sqlValor(2, ", Quantidade = ", CStr(mQuantidade))
            sqlValor(2, ", Total = ", CStr(mTotal))
            sqlNumero(2, ", SubEstoque = ", CStr(mSubEstoque))
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlBoolean(2, ", Cancelado = ", CStr(mCancelado))
            sqlTexto(2, ", CFOP = ", mCFOP)
            sqlTexto(2, ", [Codigo do Documento] = ", mCodigoDocumento)
            ' Matches all six key columns, so at most the one targeted item row is expected to
            ' change.
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND [Codigo do Documento] = " & PreparaTexto(pCodigoDocumento)
            gSQL = gSQL & "   AND Serie = " & PreparaTexto(pSerie)
            gSQL = gSQL & "   AND Numero = " & CStr(pNumero)
            gSQL = gSQL & "   AND Ordem = " & CStr(pOrdem)

            cmd = New OleDbCommand(gSQL, gConn)

            ' Returns True only when at least one row was affected. A key that matches nothing
            ' logs and returns False, and any exception is logged by the Catch below with the same
            ' False result.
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

    ''' <summary>
    ''' Deletes the single item identified by the full six-part key. It reports False both when no
    ''' row matched and when the command failed.
    ''' </summary>
    Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pCodigoDocumento As String, ByVal pSerie As String, ByVal pNumero As Integer, ByVal pOrdem As Short) As Boolean

        Excluir = False

        Try
            gSQL = "DELETE FROM MovimentoNotaFiscalSaidaItem"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND [Codigo do Documento] = " & PreparaTexto(pCodigoDocumento)
            gSQL = gSQL & "   AND Serie = " & PreparaTexto(pSerie)
            gSQL = gSQL & "   AND Numero = " & CStr(pNumero)
            gSQL = gSQL & "   AND Ordem = " & CStr(pOrdem)

            cmd = New OleDbCommand(gSQL, gConn)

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

    ''' <summary>
    ''' Inserts the current field values as a new row. The column list above and the sequence of
    ''' value calls below must stay in the same order, one value per column.
    ''' </summary>
    Function Incluir() As Boolean

        Incluir = False

        Try
            gSQL = "INSERT INTO MovimentoNotaFiscalSaidaItem ( Empresa, Data, Serie, Numero, Ordem, "
            gSQL += "[Codigo de Produto], [Codigo de Aliquota], [Preco de Custo], [Preco de Venda], Quantidade, "
            gSQL += "Total, SubEstoque, [Tipo de Combustivel], Cancelado, CFOP, [Codigo do Documento] ) VALUES ( "
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlTexto(1, mSerie, ", ")
            sqlNumero(1, CStr(mNumero), ", ")
            sqlNumero(1, CStr(mOrdem), ", ")
            sqlNumero(1, CStr(mCodigoProduto), ", ")
            sqlNumero(1, CStr(mCodigoAliquota), ", ")
            sqlValor(1, CStr(mPrecoCusto), ", ")
            sqlValor(1, CStr(mPrecoVenda), ", ")
            sqlValor(1, CStr(mQuantidade), ", ")
            sqlValor(1, CStr(mTotal), ", ")
            sqlNumero(1, CStr(mSubEstoque), ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlBoolean(1, CStr(mCancelado), ", ")
            sqlTexto(1, mCFOP, ", ")
            ' The last value carries the closing parenthesis instead of a comma separator.
            sqlTexto(1, mCodigoDocumento, " )")

            cmd = New OleDbCommand(gSQL, gConn)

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

    ''' <summary>
    ''' Moves to the invoice just before the one held in mData/mSerie/mNumero, within the same
    ''' company and the same document group chosen by pNFe.
    ''' </summary>
    Function LocalizarAnterior(ByVal pNFe As Boolean) As Boolean

        Dim pCondicao As String
        Dim pExistePosicao As Boolean = False
        pCondicao = ""
        LocalizarAnterior = False

        pCondicao = pCondicao & " WHERE Empresa = " & CStr(mEmpresa)
        ' Uses <= rather than < so that the current invoice is itself returned and can act as the
        ' anchor for the scan.
        pCondicao = pCondicao & "   AND Data <= " & PreparaData(mData)
        If pNFe Then
            pCondicao = pCondicao & "   AND [Codigo do Documento] = " & PreparaTexto("55")
        Else
            ' pNFe True keeps only rows whose document code is "55", and False keeps every other
            ' code, so navigation never crosses between the two groups.
            pCondicao = pCondicao & "   AND [Codigo do Documento] <> " & PreparaTexto("55")
        End If
        ' Only rows with Ordem 1 are read, so the scan steps from invoice to invoice through each
        ' one's Ordem 1 row instead of item by item.
        pCondicao = pCondicao & "   AND Ordem = " & CStr(1)

        ' With descending order, the row read right after the anchor is the previous invoice.
        gSQL = PreparaSQL(pCondicao, "ORDER BY Data DESC, Serie DESC, Numero DESC")

        ' Every row at or before the current date is scanned. If the current invoice is the last
        ' one, nothing is found and False is returned.
        If Localizar(0, False, False, False) Then
            While drTabela.Read
                If Not pExistePosicao Then
                    ' The anchor is matched on Data, Serie and Numero only. Example: rows
                    ' (10/05,A,7), (10/05,A,5), (09/05,B,9) with current (10/05,A,5): the first
                    ' row is skipped, the second sets the flag, and the third is loaded, returning
                    ' True.
                    If drTabela.Item("Data") = mData And
                       drTabela.Item("Serie") = mSerie And
                       drTabela.Item("Numero") = mNumero Then
                        pExistePosicao = True
                    End If
                Else
                    ' If AtribuiValor throws, the error is swallowed and False is returned, but
                    ' fields assigned before the failing column keep their new values.
                    Try
                        AtribuiValor()
                        LocalizarAnterior = True
                    Catch
                    End Try
                    Exit While
                End If
            End While
        End If
        ' Closes the reader that Localizar left open, because it was called with pFecha False.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Exact lookup by the full key. Top 1 is added and the first row is loaded into the fields,
    ''' and the reader is closed before returning.
    ''' </summary>
    Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pCodigoDocumento As String, ByVal pSerie As String, ByVal pNumero As Integer, ByVal pOrdem As Short) As Boolean

        Dim vCondicao As String = ""
        LocalizarCodigo = False

        vCondicao = vCondicao & " WHERE Empresa = " & CStr(pEmpresa)
        vCondicao = vCondicao & "   AND Data = " & PreparaData(pData)
        vCondicao = vCondicao & "   AND [Codigo do Documento] = " & PreparaTexto(pCodigoDocumento)
        vCondicao = vCondicao & "   AND Serie = " & PreparaTexto(pSerie)
        vCondicao = vCondicao & "   AND Numero = " & CStr(pNumero)
        vCondicao = vCondicao & "   AND Ordem = " & CStr(pOrdem)
        gSQL = PreparaSQL(vCondicao, "")

        LocalizarCodigo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Loads the earliest invoice row by Data, Serie and Numero for the company already held in
    ''' mEmpresa. No Ordem filter is applied here, unlike the previous/next scans.
    ''' </summary>
    Function LocalizarPrimeiro(ByVal pNFe As Boolean) As Boolean

        Dim pCondicao As String
        LocalizarPrimeiro = False

        pCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        If pNFe Then
            pCondicao = pCondicao & "   AND [Codigo do Documento] = " & PreparaTexto("55")
        Else
            pCondicao = pCondicao & "   AND [Codigo do Documento] <> " & PreparaTexto("55")
        End If
        gSQL = PreparaSQL(pCondicao, "ORDER BY Data ASC, Serie ASC, Numero ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior. It uses &gt;= with ascending order, so the row read after the
    ''' anchor is the next invoice, and it returns False when the current invoice is the last one.
    ''' </summary>
    Function LocalizarProximo(ByVal pNFe As Boolean) As Boolean

        Dim pCondicao As String
        Dim pExistePosicao As Boolean = False
        pCondicao = ""
        LocalizarProximo = False

        pCondicao = pCondicao & " WHERE Empresa = " & CStr(mEmpresa)
        pCondicao = pCondicao & "   AND Data >= " & PreparaData(mData)
        If pNFe Then
            pCondicao = pCondicao & "   AND [Codigo do Documento] = " & PreparaTexto("55")
        Else
            pCondicao = pCondicao & "   AND [Codigo do Documento] <> " & PreparaTexto("55")
        End If
        pCondicao = pCondicao & "   AND Ordem = " & CStr(1)

        gSQL = PreparaSQL(pCondicao, "ORDER BY Data ASC, Serie ASC, Numero ASC")
        If Localizar(0, False, False, False) Then
            While drTabela.Read
                If Not pExistePosicao Then
                    If drTabela.Item("Data") = mData And
                       drTabela.Item("Serie") = mSerie And
                       drTabela.Item("Numero") = mNumero Then
                        pExistePosicao = True
                    End If
                Else
                    Try
                        AtribuiValor()
                        LocalizarProximo = True
                    Catch
                    End Try
                    Exit While
                End If
            End While
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Same as LocalizarPrimeiro with the order reversed, but the company comes from pEmpresa
    ''' instead of mEmpresa, so it can be used before any record is loaded.
    ''' </summary>
    Function LocalizarUltimo(ByVal pEmpresa As Short, ByVal pNFe As Boolean) As Boolean

        Dim pCondicao As String
        LocalizarUltimo = False

        pCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        If pNFe Then
            pCondicao = pCondicao & "   AND [Codigo do Documento] = " & PreparaTexto("55")
        Else
            pCondicao = pCondicao & "   AND [Codigo do Documento] <> " & PreparaTexto("55")
        End If
        gSQL = PreparaSQL(pCondicao, "ORDER BY Data DESC, Serie DESC, Numero DESC")

        LocalizarUltimo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Runs any caller-supplied SELECT into a DataSet table named MovimentoNotaFiscalSaidaItem. On
    ''' error it logs and returns a new empty DataSet, so this path never yields Nothing.
    ''' </summary>
    Function MontaDS(ByVal pSQL As String) As System.Data.DataSet

        Dim objDS As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(objDS, "MovimentoNotaFiscalSaidaItem")
            Return objDS
        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
            objDS = New DataSet
            MontaDS = objDS
        End Try

    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Copies the current reader row into the properties. drTabela must already be positioned on a
    ''' row by Read.
    ''' </summary>
    Private Sub AtribuiValor()

        Dim vLocal As Short
        Try
            ' vLocal records which column (1 = Empresa through 16 = Codigo do Documento) was being
            ' read, so the log shows where a conversion failed.
            vLocal = 1
            Empresa = drTabela.Item("Empresa")
            vLocal = 2
            Data = drTabela.Item("Data")
            vLocal = 3
            Serie = drTabela.Item("Serie")
            vLocal = 4
            Numero = drTabela.Item("Numero")
            vLocal = 5
            Ordem = drTabela.Item("Ordem")
            vLocal = 6
            CodigoProduto = drTabela.Item("Codigo de Produto")
            vLocal = 7
            CodigoAliquota = drTabela.Item("Codigo de Aliquota")
            vLocal = 8
            PrecoCusto = drTabela.Item("Preco de Custo")
            vLocal = 9
            PrecoVenda = drTabela.Item("Preco de Venda")
            vLocal = 10
            Quantidade = drTabela.Item("Quantidade")
            vLocal = 11
            Total = drTabela.Item("Total")
            vLocal = 12
            SubEstoque = drTabela.Item("SubEstoque")
            vLocal = 13
            TipoCombustivel = drTabela.Item("Tipo de Combustivel")
            vLocal = 14
            Cancelado = drTabela.Item("Cancelado")
            vLocal = 15
            CFOP = drTabela.Item("CFOP")
            vLocal = 16
            CodigoDocumento = drTabela.Item("Codigo do Documento")
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":" & "AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & CStr(vLocal))
            ' Rethrown so callers can tell a failed load from a successful one. Localizar turns it
            ' into False, and the navigation loops swallow it.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' pQtdRegistro adds a Top clause, pLeRegistro reads the first row, pAtribuiValor loads it into
    ''' the fields, and pFecha closes the reader and command. Without a read, True means only that
    ''' the query ran.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Dim vTamanhoComando As Short
        Localizar = False

        vTamanhoComando = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Inserts the limit right after the six characters of SELECT. Example: "SELECT
            ' Empresa, ..." with 1 becomes "SELECT Top 1 Empresa, ...". This only works because
            ' PreparaSQL always starts the text with SELECT.
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, vTamanhoComando - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)

            ' Stored in the shared field, not a local, so callers passing pFecha False can keep
            ' reading from it.
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                ' An empty result leaves the return value False and the fields unchanged.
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
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
            Localizar = False
        Finally
            ' Runs whether the query succeeded or failed. With pFecha False, cleanup is left to
            ' the caller.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds the full SELECT over all sixteen columns. Their names must match the ones
    ''' AtribuiValor reads.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        ' Trim removes the trailing space left when pTipoOrdem is empty, as in LocalizarCodigo.
        PreparaSQL = Trim("SELECT Empresa, Data, Serie, Numero, Ordem, [Codigo de Produto], [Codigo de Aliquota], [Preco de Custo], [Preco de Venda], Quantidade, Total, SubEstoque, [Tipo de Combustivel], Cancelado, CFOP,[Codigo do Documento]" & _
                           " FROM MovimentoNotaFiscalSaidaItem " & _
                           pCondicao & " " & _
                           pTipoOrdem)

    End Function

#End Region

End Class
