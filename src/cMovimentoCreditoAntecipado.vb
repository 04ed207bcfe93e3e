' Holds one row of the MovimentoCreditoAntecipado table in private fields exposed as properties,
' and moves it to and from the database over the shared connection gConn. Incluir, Alterar and
' Excluir build INSERT, UPDATE and DELETE text in the shared gSQL string and pass only Observacao
' as an OleDb parameter. The Localizar* methods build a SELECT with PreparaSQL, run it through
' Localizar and copy the row found into the fields with AtribuiValor, so every successful search
' moves the object onto that record. LocalizarProximo, LocalizarAnterior and LocalizarPrimeiro
' read the key or company from the fields, so those must be set first. Errors are caught and shown
' in a message box rather than rethrown.
Option Strict Off
Option Explicit On 

Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cMovimentoCreditoAntecipado

    ''' <summary>
    ''' Empresa, Data, CodigoCliente and NumeroDocumento together form the record key that the WHERE
    ''' clauses of Alterar, Excluir, LocalizarCodigo and the next/previous searches compare against.
    ''' </summary>
    Private mEmpresa As Short
    Private mData As Date
    Private mCodigoCliente As Short
    Private mNumeroDocumento As Integer
    Private mValor As Decimal
    Private mIndexaraoProduto As Integer
    Private mQuantidadeIndexada As Decimal
    Private mQuantidadeDocumentoFracionado As Short
    Private mValorporDocumentoFracionado As Decimal
    Private mNumeroInicialDocumentoFracionado As Integer
    Private mNumeroFinalDocumentoFracionado As Integer
    Private mObservacao As String

    ''' <summary>
    ''' Used only by MontaDS.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' The reader and command are shared between Localizar and its callers: when Localizar is
    ''' called with pFecha False, the caller must read the rows and then close drTabela and dispose
    ''' cmd itself.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand


    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal RHS As Short)
            mEmpresa = RHS
        End Set
    End Property

    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal RHS As Date)
            mData = RHS
        End Set
    End Property

    Public Property CodigoCliente() As Short
        Get
            CodigoCliente = mCodigoCliente
        End Get
        Set(ByVal RHS As Short)
            mCodigoCliente = RHS
        End Set
    End Property

    Public Property NumeroDocumento() As Integer
        Get
            NumeroDocumento = mNumeroDocumento
        End Get
        Set(ByVal RHS As Integer)
            mNumeroDocumento = RHS
        End Set
    End Property

    Public Property Valor() As Decimal
        Get
            Valor = mValor
        End Get
        Set(ByVal RHS As Decimal)
            mValor = RHS
        End Set
    End Property

    Public Property IndexaraoProduto() As Integer
        Get
            IndexaraoProduto = mIndexaraoProduto
        End Get
        Set(ByVal RHS As Integer)
            mIndexaraoProduto = RHS
        End Set
    End Property

    Public Property QuantidadeIndexada() As Decimal
        Get
            QuantidadeIndexada = mQuantidadeIndexada
        End Get
        Set(ByVal RHS As Decimal)
            mQuantidadeIndexada = RHS
        End Set
    End Property

    Public Property QuantidadeDocumentoFracionado() As Short
        Get
            QuantidadeDocumentoFracionado = mQuantidadeDocumentoFracionado
        End Get
        Set(ByVal RHS As Short)
            mQuantidadeDocumentoFracionado = RHS
        End Set
    End Property

    Public Property ValorporDocumentoFracionado() As Decimal
        Get
            ValorporDocumentoFracionado = mValorporDocumentoFracionado
        End Get
        Set(ByVal RHS As Decimal)
            mValorporDocumentoFracionado = RHS
        End Set
    End Property

    Public Property NumeroInicialDocumentoFracionado() As Integer
        Get
            NumeroInicialDocumentoFracionado = mNumeroInicialDocumentoFracionado
        End Get
        Set(ByVal RHS As Integer)
            mNumeroInicialDocumentoFracionado = RHS
        End Set
    End Property

    Public Property NumeroFinalDocumentoFracionado() As Integer
        Get
            NumeroFinalDocumentoFracionado = mNumeroFinalDocumentoFracionado
        End Get
        Set(ByVal RHS As Integer)
            mNumeroFinalDocumentoFracionado = RHS
        End Set
    End Property

    Public Property Observacao() As String
        Get
            Observacao = mObservacao
        End Get
        Set(ByVal RHS As String)
            mObservacao = RHS
        End Set
    End Property


    ''' <summary>
    ''' Updates the row identified by the p* key with the values in the fields, so key columns can
    ''' be changed: for example, set Data to a new date and pass the old date as pData.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pCodigoCliente As Short, ByVal pNumeroDocumento As Integer) As Boolean
        Dim bOK As Boolean

        bOK = False
        Try
            gSQL = "UPDATE MovimentoCreditoAntecipado SET "
            sqlNumero(2, "Empresa = ", CStr(Me.mEmpresa))
            sqlData(2, ", Data = ", CStr(Me.mData))
            sqlNumero(2, ", [Codigo do Cliente] = ", CStr(Me.mCodigoCliente))
            sqlNumero(2, ", [Numero do Documento] = ", CStr(Me.mNumeroDocumento))
            sqlValor(2, ", Valor = ", CStr(Me.mValor))
            sqlNumero(2, ", [Indexar ao Produto] = ", CStr(Me.mIndexaraoProduto))
            sqlValor(2, ", [Quantidade Indexada] = ", CStr(Me.mQuantidadeIndexada))
            sqlNumero(2, ", [Quantidade de Documento Fracionado] = ", CStr(Me.mQuantidadeDocumentoFracionado))
            sqlValor(2, ", [Valor por Documento Fracionado] = ", CStr(Me.mValorporDocumentoFracionado))
            sqlNumero(2, ", [Numero Inicial do Documento Fracionado] = ", CStr(Me.mNumeroInicialDocumentoFracionado))
            sqlNumero(2, ", [Numero Final do Documento Fracionado] = ", CStr(Me.mNumeroFinalDocumentoFracionado))
            ' OleDb placeholders are positional, so this single "?" is bound to the one parameter
            ' added below; any extra "?" would need parameters added in the same order.
            gSQL = gSQL & ", Observacao = ?"

            ' The WHERE clause uses the parameters, not the fields, because the SET list above may
            ' already hold new key values.
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND Data = " & PreparaData((pData))
            gSQL = gSQL & "   AND [Codigo do Cliente] = " & CStr(pCodigoCliente)
            gSQL = gSQL & "   AND [Numero do Documento] = " & CStr(pNumeroDocumento)


            cmd = New OleDbCommand(gSQL, gConn)
            ' A Nothing Observacao is written as an empty string.
            cmd.Parameters.AddWithValue("?", If(Me.mObservacao, String.Empty))
            ' True only if at least one row matched the old key; a key that matches nothing
            ' returns False without a message.
            If cmd.ExecuteNonQuery() > 0 Then
                bOK = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return bOK

    End Function


    ''' <summary>
    ''' Deletes by the passed key only, regardless of what the fields hold, and returns True when at
    ''' least one row was removed.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pCodigoCliente As Short, ByVal pNumeroDocumento As Integer) As Boolean
        Dim bOK As Boolean

        bOK = False
        Try
            gSQL = "DELETE FROM MovimentoCreditoAntecipado"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND Data = " & PreparaData((pData))
            gSQL = gSQL & "   AND [Codigo do Cliente] = " & CStr(pCodigoCliente)
            gSQL = gSQL & "   AND [Numero do Documento] = " & CStr(pNumeroDocumento)


            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                bOK = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return bOK

    End Function


    ''' <summary>
    ''' Inserts the fields as a new row; the value list must follow the column list order, with
    ''' Observacao last as the positional parameter.
    ''' </summary>
    Public Function Incluir() As Boolean
        Dim bOK As Boolean

        bOK = False
        Try
            gSQL = "INSERT INTO MovimentoCreditoAntecipado ( Empresa, Data, [Codigo do Cliente], [Numero do Documento], Valor, "
            gSQL = gSQL & "[Indexar ao Produto], [Quantidade Indexada], [Quantidade de Documento Fracionado], [Valor por Documento Fracionado], [Numero Inicial do Documento Fracionado], "
            gSQL = gSQL & "[Numero Final do Documento Fracionado], Observacao ) VALUES ( "
            sqlNumero(1, CStr(Me.mEmpresa), ", ")
            sqlData(1, CStr(Me.mData), ", ")
            sqlNumero(1, CStr(Me.mCodigoCliente), ", ")
            sqlNumero(1, CStr(Me.mNumeroDocumento), ", ")
            sqlValor(1, CStr(Me.mValor), ", ")
            sqlNumero(1, CStr(Me.mIndexaraoProduto), ", ")
            sqlValor(1, CStr(Me.mQuantidadeIndexada), ", ")
            sqlNumero(1, CStr(Me.mQuantidadeDocumentoFracionado), ", ")
            sqlValor(1, CStr(Me.mValorporDocumentoFracionado), ", ")
            sqlNumero(1, CStr(Me.mNumeroInicialDocumentoFracionado), ", ")
            sqlNumero(1, CStr(Me.mNumeroFinalDocumentoFracionado), ", ")
            ' The twelfth value, Observacao, is the parameter placeholder that closes the VALUES
            ' list.
            gSQL = gSQL & "? )"

            cmd = New OleDbCommand(gSQL, gConn)
            cmd.Parameters.AddWithValue("?", If(Me.mObservacao, String.Empty))
            If cmd.ExecuteNonQuery() > 0 Then
                bOK = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro." & vbNewLine & "Erro: " & Err.Description, "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return bOK

    End Function


    ''' <summary>
    ''' Moves to the record before the current key in the order Data, Codigo do Cliente, Numero do
    ''' Documento, scanning the fetched rows for the current record and taking the row that follows
    ''' it in descending order.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim bOK As Boolean
        Dim bAchou As Boolean
        Dim sSQLAux As String

        bAchou = False
        bOK = False

        sSQLAux = " WHERE Empresa = " & CStr(mEmpresa)
        ' Lexicographic "less than or equal" on the three key columns, so the current record
        ' itself is included and comes first under the descending ORDER BY.
        sSQLAux = sSQLAux & "   AND (Data < " & PreparaData((mData)) & " OR (Data = " & PreparaData((mData)) & " AND ([Codigo do Cliente] < " & CStr(mCodigoCliente) & " OR ([Codigo do Cliente] = " & CStr(mCodigoCliente) & " AND [Numero do Documento] <= " & CStr(mNumeroDocumento) & "))))"
        gSQL = PreparaSQL(sSQLAux, "ORDER BY Data DESC, [Codigo do Cliente] DESC, [Numero do Documento] DESC")
        ' Same 30-row limit as LocalizarProximo, counted from the current record backwards.
        If Localizar(30, False, False, False) Then
            Do While drTabela.Read
                If Not bAchou Then
                    ' If the current record is not among the fetched rows, for example because it
                    ' was deleted, bAchou stays False and the method returns False.
                    If drTabela.Item("Data") = mData And drTabela.Item("Codigo do Cliente") = mCodigoCliente And drTabela.Item("Numero do Documento") = mNumeroDocumento Then
                        bAchou = True
                    End If
                Else
                    bOK = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If

        ' Localizar was called with pFecha False, so the reader and command opened there are
        ' closed here.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return bOK
    End Function


    ''' <summary>
    ''' Exact lookup on the full key; on success the fields hold that row, on failure they keep
    ''' their previous values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pCodigoCliente As Short, ByVal pNumeroDocumento As Integer) As Boolean
        Dim bOK As Boolean
        Dim sSQLAux As String

        bOK = False

        sSQLAux = " WHERE Empresa = " & CStr(pEmpresa)
        sSQLAux = sSQLAux & "  AND Data = " & PreparaData((pData))
        sSQLAux = sSQLAux & "  AND [Codigo do Cliente] = " & CStr(pCodigoCliente)
        sSQLAux = sSQLAux & "  AND [Numero do Documento] = " & CStr(pNumeroDocumento)
        gSQL = PreparaSQL(sSQLAux, "")

        bOK = Localizar(1, True, True, True)
        Return bOK
    End Function

    ''' <summary>
    ''' Matches on company and document number only; the descending Data order with Top 1 picks the
    ''' latest-dated row when several dates share the number.
    ''' </summary>
    Public Function LocalizarNumeroDocumento(ByVal pEmpresa As Short, ByVal pNumeroDocumento As Integer) As Boolean
        Dim bOK As Boolean
        Dim sSQLAux As String

        bOK = False

        sSQLAux = " WHERE Empresa = " & CStr(pEmpresa)
        sSQLAux = sSQLAux & "  AND [Numero do Documento] = " & CStr(pNumeroDocumento)
        gSQL = PreparaSQL(sSQLAux, "ORDER BY Data DESC")

        bOK = Localizar(1, True, True, True)
        Return bOK
    End Function


    ''' <summary>
    ''' Uses the company already in mEmpresa, unlike LocalizarUltimo which takes it as a parameter.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim bOK As Boolean
        Dim sSQLAux As String

        bOK = False

        sSQLAux = " WHERE Empresa = " & CStr(mEmpresa)
        gSQL = PreparaSQL(sSQLAux, "ORDER BY Data ASC, [Codigo do Cliente] ASC, [Numero do Documento] ASC")
        bOK = Localizar(1, True, True, True)

        Return bOK
    End Function


    ''' <summary>
    ''' Mirror of LocalizarAnterior: ascending order, "greater than or equal" on the key, and the
    ''' row after the current one is loaded.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim bOK As Boolean
        Dim bAchou As Boolean
        Dim sSQLAux As String

        bAchou = False
        bOK = False

        sSQLAux = " WHERE Empresa = " & CStr(mEmpresa)
        sSQLAux = sSQLAux & "   AND (Data > " & PreparaData((mData)) & " OR (Data = " & PreparaData((mData)) & " AND ([Codigo do Cliente] > " & CStr(mCodigoCliente) & " OR ([Codigo do Cliente] = " & CStr(mCodigoCliente) & " AND [Numero do Documento] >= " & CStr(mNumeroDocumento) & "))))"
        gSQL = PreparaSQL(sSQLAux, "ORDER BY Data ASC, [Codigo do Cliente] ASC, [Numero do Documento] ASC")
        ' Only the first 30 rows from the current record onward are scanned; the current record
        ' comes first and the next record second.
        If Localizar(30, False, False, False) Then
            Do While drTabela.Read
                If Not bAchou Then
                    ' Under Option Strict Off these compare the Object column values with the
                    ' fields by late binding; And evaluates all three comparisons.
                    If drTabela.Item("Data") = mData And drTabela.Item("Codigo do Cliente") = mCodigoCliente And drTabela.Item("Numero do Documento") = mNumeroDocumento Then
                        bAchou = True
                    End If
                Else
                    bOK = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return bOK
    End Function


    ''' <summary>
    ''' Descending order on all three key columns, so Top 1 returns the last record of the given
    ''' company.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        Dim bOK As Boolean
        Dim sSQLAux As String

        bOK = False
        sSQLAux = " WHERE Empresa = " & CStr(pEmpresa)
        gSQL = PreparaSQL(sSQLAux, "ORDER BY Data DESC, [Codigo do Cliente] DESC, [Numero do Documento] DESC")
        bOK = Localizar(1, True, True, True)

        Return bOK
    End Function


    ''' <summary>
    ''' Runs any SELECT text given by the caller and fills a DataSet whose table is named
    ''' MovimentoCreditoAntecipado.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim dsTabela As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "MovimentoCreditoAntecipado")

            ' On an error the Catch shows the message and the function ends without a Return, so
            ' the caller receives Nothing.
            Return dsTabela
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Copies the reader's current row into the fields through the properties; Option Strict Off
    ''' lets each Object column convert implicitly to the property type.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela.Item("Empresa")
        Data = drTabela.Item("Data")
        CodigoCliente = drTabela.Item("Codigo do Cliente")
        NumeroDocumento = drTabela.Item("Numero do Documento")
        Valor = drTabela.Item("Valor")
        IndexaraoProduto = drTabela.Item("Indexar ao Produto")
        QuantidadeIndexada = drTabela.Item("Quantidade Indexada")
        QuantidadeDocumentoFracionado = drTabela.Item("Quantidade de Documento Fracionado")
        ValorporDocumentoFracionado = drTabela.Item("Valor por Documento Fracionado")
        NumeroInicialDocumentoFracionado = drTabela.Item("Numero Inicial do Documento Fracionado")
        NumeroFinalDocumentoFracionado = drTabela.Item("Numero Final do Documento Fracionado")
        Observacao = drTabela.Item("Observacao")
    End Sub


    ''' <summary>
    ''' Runs gSQL, optionally limited to pQtdRegistro rows, optionally reads the first row
    ''' (pLeRegistro), loads it into the fields (pAtribuiValor) and closes the reader and command
    ''' (pFecha).
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim bOK As Boolean
        Dim nTamanhoSQL As Short

        bOK = False
        nTamanhoSQL = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Inserts the limit right after the first six characters, so gSQL must start with
            ' "SELECT": "SELECT Empresa, ..." with 30 becomes "SELECT Top 30 Empresa, ...". A
            ' pQtdRegistro of 0 leaves the query unlimited.
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, nTamanhoSQL - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            ' With pLeRegistro False, success means only that the query ran; the open reader is
            ' then left for the caller to walk.
            If pLeRegistro Then
                If drTabela.Read Then
                    bOK = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                bOK = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' When pFecha is False the reader stays open even after an error, so callers close it
            ' themselves as LocalizarProximo and LocalizarAnterior do.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

        Return bOK
    End Function


    ''' <summary>
    ''' Returns a full SELECT of all twelve columns with the given WHERE text and ORDER BY text
    ''' appended.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim sSelect As String

        ' Trim removes the trailing space left when pTipoOrdem is empty, as in LocalizarCodigo.
        sSelect = Trim("SELECT Empresa, Data, [Codigo do Cliente], [Numero do Documento], Valor, [Indexar ao Produto], [Quantidade Indexada], [Quantidade de Documento Fracionado], [Valor por Documento Fracionado], [Numero Inicial do Documento Fracionado], [Numero Final do Documento Fracionado], Observacao FROM MovimentoCreditoAntecipado " & pCondicao & " " & pTipoOrdem)

        Return sSelect
    End Function

End Class
