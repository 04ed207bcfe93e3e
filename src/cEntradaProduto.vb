Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Public Class cEntradaProduto
    '--------------------------------------------
    ' PROPRIEDADES DA TABELA: Entrada_Produto
    '--------------------------------------------
    Private mEmpresa As Short
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Private mDataEntrada As Date
    Public Property DataEntrada() As Date
        Get
            DataEntrada = mDataEntrada
        End Get
        Set(ByVal Value As Date)
            mDataEntrada = Value
        End Set
    End Property

    Private mCodigoProduto As Integer
    Public Property CodigoProduto() As Integer
        Get
            CodigoProduto = mCodigoProduto
        End Get
        Set(ByVal Value As Integer)
            mCodigoProduto = Value
        End Set
    End Property

    Private mNumeroDocumento As String
    Public Property NumeroDocumento() As String
        Get
            NumeroDocumento = mNumeroDocumento
        End Get
        Set(ByVal Value As String)
            mNumeroDocumento = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a String in this class, while the totalling methods below filter [Tipo da Entrada]
    ''' by number and treat the value 3 apart from the rest.
    ''' </summary>
    Private mTipoEntrada As String
    Public Property TipoEntrada() As String
        Get
            TipoEntrada = mTipoEntrada
        End Get
        Set(ByVal Value As String)
            mTipoEntrada = Value
        End Set
    End Property

    Private mPrecoCusto As Decimal
    Public Property PrecoCusto() As Decimal
        Get
            PrecoCusto = mPrecoCusto
        End Get
        Set(ByVal Value As Decimal)
            mPrecoCusto = Value
        End Set
    End Property

    Private mQuantidade As Decimal
    Public Property Quantidade() As Decimal
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal Value As Decimal)
            mQuantidade = Value
        End Set
    End Property

    ''' <summary>
    ''' Written to the table exactly as set by the caller; nothing in this class derives it from
    ''' PrecoCusto and Quantidade.
    ''' </summary>
    Private mTotalCusto As Decimal
    Public Property TotalCusto() As Decimal
        Get
            TotalCusto = mTotalCusto
        End Get
        Set(ByVal Value As Decimal)
            mTotalCusto = Value
        End Set
    End Property

    Private mCodigoFornecedor As Short
    Public Property CodigoFornecedor() As Short
        Get
            CodigoFornecedor = mCodigoFornecedor
        End Get
        Set(ByVal Value As Short)
            mCodigoFornecedor = Value
        End Set
    End Property

    ''' <summary>
    ''' When the column is null on read, AtribuiValor fills this with a time-only midnight value
    ''' instead of leaving the previous record's date.
    ''' </summary>
    Private mDataDigitacao As Date
    Public Property DataDigitacao() As Date
        Get
            DataDigitacao = mDataDigitacao
        End Get
        Set(ByVal Value As Date)
            mDataDigitacao = Value
        End Set
    End Property

    Private mObservacao As String
    Public Property Observacao() As String
        Get
            Observacao = mObservacao
        End Get
        Set(ByVal Value As String)
            mObservacao = Value
        End Set
    End Property

    Private mCodigoUsuario As Short
    Public Property CodigoUsuario() As Short
        Get
            CodigoUsuario = mCodigoUsuario
        End Get
        Set(ByVal Value As Short)
            mCodigoUsuario = Value
        End Set
    End Property

    Private mCustoUnitarioBruto As Decimal
    Public Property CustoUnitarioBruto() As Decimal
        Get
            CustoUnitarioBruto = mCustoUnitarioBruto
        End Get
        Set(ByVal Value As Decimal)
            mCustoUnitarioBruto = Value
        End Set
    End Property

    Private mSubEstoque As Short
    Public Property SubEstoque() As Short
        Get
            SubEstoque = mSubEstoque
        End Get
        Set(ByVal Value As Short)
            mSubEstoque = Value
        End Set
    End Property

    Private mCFOP As String
    Public Property CFOP() As String
        Get
            CFOP = mCFOP
        End Get
        Set(ByVal Value As String)
            mCFOP = Value
        End Set
    End Property

    Private mModelo As String
    Public Property Modelo() As String
        Get
            Modelo = mModelo
        End Get
        Set(ByVal Value As String)
            mModelo = Value
        End Set
    End Property

    Private mSerie As String
    Public Property Serie() As String
        Get
            Serie = mSerie
        End Get
        Set(ByVal Value As String)
            mSerie = Value
        End Set
    End Property

    Private mOrdem As Short
    Public Property Ordem() As Short
        Get
            Ordem = mOrdem
        End Get
        Set(ByVal Value As Short)
            mOrdem = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared by the methods below: Localizar leaves drTabela and cmd set for its caller, and each
    ''' new query replaces them, so one instance runs one query at a time.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
    '--------------------------------------------
    ' METODOS DA TABELA: Entrada_Produto
    '--------------------------------------------
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pDataEntrada As Date, ByVal pCodigoProduto As Integer, ByVal pNumeroDocumento As String) As Boolean
        ' Stays False unless the UPDATE changes at least one row; any exception is shown in a
        ' message box and also leaves the result False.
        Alterar = False
        Try
            ' The SET list is written from every property, key columns included, while the WHERE
            ' clause uses the parameters, so setting new key properties and passing the old key
            ' moves the row to a new key.
            gSQL = "UPDATE Entrada_Produto SET "
            ' Calls in mode 2 pass the column label before the value, the reverse of the mode 1
            ' calls in Incluir, where the value comes first and the separator after.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlData(2, ", [Data da Entrada] = ", CStr(mDataEntrada))
            sqlNumero(2, ", [Codigo do Produto] = ", CStr(mCodigoProduto))
            sqlTexto(2, ", [Numero do Documento] = ", mNumeroDocumento)
            sqlTexto(2, ", [Tipo da Entrada] = ", mTipoEntrada)
            sqlValor(2, ", [Preco de Custo] = ", CStr(mPrecoCusto))
            sqlValor(2, ", Quantidade = ", CStr(mQuantidade))
            sqlValor(2, ", [Total do Custo] = ", CStr(mTotalCusto))
            sqlNumero(2, ", [Codigo do Fornecedor] = ", CStr(mCodigoFornecedor))
            sqlData(2, ", [Data da Digitacao] = ", CStr(mDataDigitacao))
            sqlTexto(2, ", Observacao = ", mObservacao)
            sqlNumero(2, ", [Codigo do Usuario] = ", CStr(mCodigoUsuario))
            sqlValor(2, ", [Custo Unitario Bruto] = ", CStr(mCustoUnitarioBruto))
            sqlNumero(2, ", SubEstoque = ", CStr(mSubEstoque))
            sqlTexto(2, ", CFOP = ", mCFOP)
            sqlTexto(2, ", Modelo = ", mModelo)
            sqlTexto(2, ", Serie = ", mSerie)
            sqlNumero(2, ", Ordem = ", CStr(mOrdem))
            ' The four parameters together pick one row; the numbers are joined directly, while
            ' the date and the text go through PreparaData and PreparaTexto.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND   [Data da Entrada] = " & PreparaData(pDataEntrada)
            gSQL = gSQL & " AND   [Codigo do Produto] = " & pCodigoProduto
            gSQL = gSQL & " AND   [Numero do Documento] = " & PreparaTexto(pNumeroDocumento)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch ex As Exception
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on success and on failure, releasing the command created for this statement.
            cmd.Dispose()
        End Try
    End Function

    Public Function Excluir(ByVal pEmpresa As Short, ByVal pDataEntrada As Date, ByVal pCodigoProduto As Integer, ByVal pNumeroDocumento As String) As Boolean
        ' Returns True only when the DELETE removed a row that matches all four key parts.
        Excluir = False
        Try
            gSQL = "DELETE FROM Entrada_Produto"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND   [Data da Entrada] = " & PreparaData(pDataEntrada)
            gSQL = gSQL & " AND   [Codigo do Produto] = " & pCodigoProduto
            gSQL = gSQL & " AND   [Numero do Documento] = " & PreparaTexto(pNumeroDocumento)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch ex As Exception
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function ExcluirDataDocumento(ByVal pEmpresa As Short, ByVal pDataEntrada As Date, ByVal pNumeroDocumento As String) As Boolean
        ' Leaves out the product code, so one statement removes every product line of a document
        ' on that date; True if at least one row went.
        ExcluirDataDocumento = False
        Try
            gSQL = "DELETE FROM Entrada_Produto"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND   [Data da Entrada] = " & PreparaData(pDataEntrada)
            gSQL = gSQL & " AND   [Numero do Documento] = " & PreparaTexto(pNumeroDocumento)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ExcluirDataDocumento = True
            End If
        Catch ex As Exception
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function ExisteProduto(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        ' Looks for any row of this company and product; passing False for pAtribuiValor leaves
        ' the properties untouched, so the record already loaded stays as it was.
        ExisteProduto = False
        ' sql starts as Nothing, which VB string concatenation treats as an empty string, so the
        ' first append yields just the WHERE text.
        Dim sql As String
        sql = sql & " WHERE Empresa = " & pEmpresa
        sql = sql & "   AND [Codigo do Produto] = " & pCodigoProduto
        ' PreparaSQL adds the SELECT and FROM, and Localizar then inserts Top 1, so at most one
        ' row is fetched just to test existence.
        gSQL = PreparaSQL(sql, "")
        ExisteProduto = Localizar(1, True, False, True)
    End Function

    Public Function Incluir() As Boolean
        ' Stays False unless the INSERT adds a row; errors are shown in a message box and return
        ' False.
        Incluir = False
        Try
            ' The column list and the helper calls below must stay in the same order: eighteen
            ' columns, each matched by exactly one call.
            gSQL = "INSERT INTO Entrada_Produto ( Empresa, [Data da Entrada], [Codigo do Produto], [Numero do Documento], [Tipo da Entrada], "
            gSQL = gSQL & "[Preco de Custo], Quantidade, [Total do Custo], [Codigo do Fornecedor], [Data da Digitacao], "
            gSQL = gSQL & "Observacao, [Codigo do Usuario], [Custo Unitario Bruto], SubEstoque, CFOP, Modelo, "
            gSQL = gSQL & "Serie, Ordem ) VALUES ( "
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mDataEntrada), ", ")
            sqlNumero(1, CStr(mCodigoProduto), ", ")
            sqlTexto(1, mNumeroDocumento, ", ")
            sqlTexto(1, mTipoEntrada, ", ")
            sqlValor(1, CStr(mPrecoCusto), ", ")
            sqlValor(1, CStr(mQuantidade), ", ")
            sqlValor(1, CStr(mTotalCusto), ", ")
            sqlNumero(1, CStr(mCodigoFornecedor), ", ")
            sqlData(1, CStr(mDataDigitacao), ", ")
            sqlTexto(1, mObservacao, ", ")
            sqlNumero(1, CStr(mCodigoUsuario), ", ")
            sqlValor(1, CStr(mCustoUnitarioBruto), ", ")
            sqlNumero(1, CStr(mSubEstoque), ", ")
            sqlTexto(1, mCFOP, ", ")
            sqlTexto(1, mModelo, ", ")
            sqlTexto(1, mSerie, ", ")
            ' The last call ends the VALUES list with " )" where the others pass a comma
            ' separator.
            sqlNumero(1, mOrdem.ToString, " )")
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch ex As Exception
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function LocalizarAnterior() As Boolean
        ' Finds the row just before the current key (Data da Entrada, then Codigo do Produto, then
        ' Numero do Documento) within the current company, using the property values rather than
        ' parameters.
        LocalizarAnterior = False
        Dim sql As String
        sql = " WHERE Empresa = " & mEmpresa
        ' The nested OR/AND conditions compare the key one part at a time: an earlier date, or the
        ' same date with a lower product, or the same date and product with a lower document; the
        ' four closing brackets at the end balance the four opened here.
        sql = sql & " AND   ([Data da Entrada] < " & PreparaData(mDataEntrada) & " OR ([Data da Entrada] = " & PreparaData(mDataEntrada)
        sql = sql & " AND   ([Codigo do Produto] < " & mCodigoProduto & " OR ([Codigo do Produto] = " & mCodigoProduto
        sql = sql & " AND   [Numero do Documento] < " & PreparaTexto(mNumeroDocumento) & "))))"
        ' Descending order combined with Top 1 makes the first match the nearest earlier row.
        gSQL = PreparaSQL(sql, "ORDER BY [Data da Entrada] DESC, [Codigo do Produto] DESC, [Numero do Documento] DESC")
        ' On success AtribuiValor overwrites the properties, so calling again steps one more row
        ' back; on failure they keep their values.
        If Localizar(1, True, True, True) Then LocalizarAnterior = True
    End Function

    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pDataEntrada As Date, ByVal pCodigoProduto As Integer, ByVal pNumeroDocumento As String) As Boolean
        ' Loads the single row with this exact key into the properties; returns False and leaves
        ' them unchanged when there is no such row.
        LocalizarCodigo = False
        Dim sql As String
        sql = sql & " WHERE Empresa = " & pEmpresa
        sql = sql & " AND   [Data da Entrada] = " & PreparaData(pDataEntrada)
        sql = sql & " AND   [Codigo do Produto] = " & pCodigoProduto
        sql = sql & " AND   [Numero do Documento] = " & PreparaTexto(pNumeroDocumento)
        gSQL = PreparaSQL(sql, "")
        If Localizar(1, True, True, True) Then LocalizarCodigo = True
    End Function

    Public Function LocalizarPrimeiro() As Boolean
        ' Uses the Empresa property, so it must be set first; the other key properties play no
        ' part in this search.
        LocalizarPrimeiro = False
        Dim sql As String
        sql = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(sql, "ORDER BY [Data da Entrada] ASC, [Codigo do Produto] ASC, [Numero do Documento] ASC")
        If Localizar(1, True, True, True) Then LocalizarPrimeiro = True
    End Function

    Public Function LocalizarProximo() As Boolean
        ' Mirror of LocalizarAnterior: from date D, product 10 and document "A", it accepts a
        ' later date, or date D with a product above 10, or date D, product 10 and a document
        ' above "A", then takes the lowest in ascending order.
        LocalizarProximo = False
        Dim sql As String
        sql = " WHERE Empresa = " & mEmpresa
        sql = sql & " AND   ([Data da Entrada] > " & PreparaData(mDataEntrada) & " OR ([Data da Entrada] = " & PreparaData(mDataEntrada)
        sql = sql & " AND   ([Codigo do Produto] > " & mCodigoProduto & " OR ([Codigo do Produto] = " & mCodigoProduto
        sql = sql & " AND   [Numero do Documento] > " & PreparaTexto(mNumeroDocumento) & "))))"
        gSQL = PreparaSQL(sql, "ORDER BY [Data da Entrada] ASC, [Codigo do Produto] ASC, [Numero do Documento] ASC")
        If Localizar(1, True, True, True) Then LocalizarProximo = True
    End Function

    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        ' Takes the company as a parameter, unlike LocalizarPrimeiro; the row found is loaded into
        ' the properties, Empresa included.
        LocalizarUltimo = False
        Dim sql As String
        sql = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(sql, "ORDER BY [Data da Entrada] DESC, [Codigo do Produto] DESC, [Numero do Documento] DESC")
        If Localizar(1, True, True, True) Then LocalizarUltimo = True
    End Function

    Public Function MontaDS(ByVal pSQL As String) As DataSet
        ' Runs whatever SELECT text it is given and loads the rows into a table named
        ' Entrada_Produto; on error the message is shown and the function returns Nothing, since
        ' its result is never assigned.
        Dim ds As DataSet = New DataSet
        Try
            ' The adapter stays in daTabela after the call returns.
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Entrada_Produto")
            MontaDS = ds
        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function

    Public Function TotalQtdData(ByVal pEmpresa As Short, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pCodigoProduto As Integer, ByVal pNumeroDocumento As String, ByVal pTipoEntrada As Short) As Decimal
        ' Sums Quantidade for one product over an inclusive date range, leaving out rows of type
        ' 3.
        TotalQtdData = 0.0#
        Try
            gSQL = "SELECT SUM(Quantidade) AS Total "
            gSQL = gSQL & " FROM  Entrada_Produto"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND   [Data da Entrada] >= " & PreparaData(pDataInicial)
            gSQL = gSQL & " AND   [Data da Entrada] <= " & PreparaData(pDataFinal)
            gSQL = gSQL & " AND   [Codigo do Produto] = " & pCodigoProduto
            gSQL = gSQL & " AND   [Tipo da Entrada] <> 3"
            ' An empty document number, or a type of 0 or below, means no filter on that column; a
            ' type of 3 meets the <> 3 condition above, so no row matches and the total stays 0.
            If pNumeroDocumento <> "" Then
                gSQL = gSQL & " AND   [Numero do Documento] = " & PreparaTexto(pNumeroDocumento)
            End If
            If pTipoEntrada > 0 Then
                gSQL = gSQL & " AND [Tipo da Entrada] = " & pTipoEntrada
            End If
            ' A first argument of 0 skips the Top insertion, since SUM returns one row; pFecha
            ' False keeps drTabela open for the read below, and the Finally block closes it.
            If Localizar(0, True, False, False) Then
                ' With no matching rows SUM still returns one row holding NULL, so the check keeps
                ' the result at 0.
                If Not IsDBNull(drTabela.Item("Total")) Then
                    TotalQtdData = drTabela.Item("Total")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("TotalQtdData: Erro ao calcular entrada.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try
    End Function

    Public Function TotalQtdInventario(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pCodigoProduto As Integer) As Decimal
        ' Same pattern as TotalQtdData, but it counts only type 3 rows and only on the exact date
        ' given.
        TotalQtdInventario = 0.0#
        Try
            gSQL = "SELECT SUM(Quantidade) AS Total "
            gSQL = gSQL & " FROM  Entrada_Produto"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND   [Data da Entrada] = " & PreparaData(pData)
            gSQL = gSQL & " AND   [Codigo do Produto] = " & pCodigoProduto
            gSQL = gSQL & " AND   [Tipo da Entrada] = 3"
            If Localizar(0, True, False, False) Then
                If Not IsDBNull(drTabela.Item("Total")) Then
                    TotalQtdInventario = drTabela.Item("Total")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("TotalQtdInventario: Erro ao calcular entrada.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try
    End Function

    Private Sub AtribuiValor()
        ' Reads the current row of drTabela, so it is only valid right after a successful Read in
        ' Localizar; it assigns through the properties, which store each value in its field.
        Empresa = drTabela.Item("Empresa")
        DataEntrada = drTabela.Item("Data da Entrada")
        CodigoProduto = drTabela.Item("Codigo do Produto")
        NumeroDocumento = drTabela.Item("Numero do Documento")
        TipoEntrada = drTabela.Item("Tipo da Entrada")
        PrecoCusto = drTabela.Item("Preco de Custo")
        Quantidade = drTabela.Item("Quantidade")
        TotalCusto = drTabela.Item("Total do Custo")
        CodigoFornecedor = drTabela.Item("Codigo do Fornecedor")
        If IsDBNull(drTabela.Item("Data da Digitacao")) Then
            ' With Option Strict Off this string converts to a Date that holds only a midnight
            ' time.
            DataDigitacao = "00:00:00"
        Else
            DataDigitacao = drTabela.Item("Data da Digitacao")
        End If
        ' Except for Data da Digitacao, a null column raises a conversion error at this point, and
        ' Localizar's Catch turns that into a False result.
        Observacao = drTabela.Item("Observacao")
        CodigoUsuario = drTabela.Item("Codigo do Usuario")
        CustoUnitarioBruto = drTabela.Item("Custo Unitario Bruto")
        SubEstoque = drTabela.Item("SubEstoque")
        CFOP = drTabela.Item("CFOP")
        Modelo = drTabela.Item("Modelo")
        Serie = drTabela.Item("Serie")
        Ordem = drTabela.Item("Ordem")
    End Sub

    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        ' Runs gSQL: a pQtdRegistro above 0 limits the rows with Top, pLeRegistro reads the first
        ' row, pAtribuiValor copies that row into the properties, and pFecha closes the reader and
        ' command afterwards.
        Dim lc As Short
        Localizar = False
        ' CShort overflows if the SQL is longer than 32767 characters, and because this happens
        ' before the Try, that exception reaches the caller.
        lc = CShort(Len(gSQL))
        ' Relies on gSQL beginning with the six letters SELECT: "SELECT Empresa, ..." with a
        ' pQtdRegistro of 1 becomes "SELECT Top 1 Empresa, ...".
        If pQtdRegistro > 0 Then
            'insere a quantidade maxima de registro que pode ser lido
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, lc - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                ' When reading is asked for, True means a row exists; an empty result leaves the
                ' function False with no message.
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then AtribuiValor()
                End If
            Else 'se nao for para ler o registro entao returna True para existe consulta
                Localizar = True
            End If
        Catch ex As System.Exception
            ' Also reached when AtribuiValor fails after True was set above, so the result is
            ' reset to False.
            Localizar = False
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' When pFecha is False the caller owns drTabela and cmd and must close them, as the
            ' totalling methods do in their Finally blocks.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim sql As String
        ' pCondicao goes straight after the FROM clause, so it must begin with WHERE or be empty;
        ' Trim removes the trailing space left when pTipoOrdem is empty.
        sql = Trim("SELECT Empresa, [Data da Entrada], [Codigo do Produto], [Numero do Documento], " _
                   & "[Tipo da Entrada], [Preco de Custo], Quantidade, [Total do Custo], [Codigo do Fornecedor], " _
                   & "[Data da Digitacao], Observacao, [Codigo do Usuario], [Custo Unitario Bruto], " _
                   & "SubEstoque, CFOP, Modelo, Serie, Ordem " _
                   & "FROM Entrada_Produto " & _
                   pCondicao & " " & pTipoOrdem)
        PreparaSQL = sql
    End Function

End Class
