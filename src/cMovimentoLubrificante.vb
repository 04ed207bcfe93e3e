' Maps rows of the Movimento_Lubrificante table to in-memory fields and provides insert, update,
' delete, key lookups, step-by-step navigation and quantity and value totals over them. Most
' statements are built as text in the shared gSQL string and run on the shared gConn connection.
' Queries go through Localizar, which runs gSQL, keeps the reader in drTabela and the command in
' cmd, and can copy the current row into the fields through AtribuiValor. A record is identified
' by Empresa, Data, Periodo, island number, movement type, sub-stock type, product and employee.
' LocalizarAnterior and LocalizarProximo need the fields to hold the current record's key first,
' and Incluir and Alterar write whatever the fields hold.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cMovimentoLubrificante

    ''' <summary>
    ''' Together these fields hold one table row. Eight of them form the record key used by the
    ''' WHERE clauses, and the navigation methods compare them column by column against each row
    ''' they read.
    ''' </summary>
    Private mEmpresa As Short
    Private mData As DateTime
    ''' <summary>
    ''' Stored and searched as text through PreparaTexto, but the total methods compare the Periodo
    ''' column against bare numbers.
    ''' </summary>
    Private mPeriodo As String
    Private mCodigoFuncionario As Short
    Private mCodigoProduto2 As Integer
    Private mQuantidade As Decimal
    Private mValorCusto As Decimal
    Private mValorVenda As Decimal
    Private mValorTotal As Decimal
    ''' <summary>
    ''' ProximaOrdem returns the next free value for a group of movements, one above the highest
    ''' already stored.
    ''' </summary>
    Private mOrdemDigitacao As Short
    Private mNumeroIlha As Short
    Private mCodigoTipoSubEstoque As Short
    Private mTipoMovimento As Short

    ''' <summary>
    ''' Used only by MontaDS. It is replaced on each call, and the adapter stays referenced after
    ''' the fill.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared reader that Localizar opens. When Localizar is called with pFecha False, the reader
    ''' stays open so the calling method can read from it, and that caller must close it.
    ''' </summary>
    Private drTabela As OleDbDataReader

    ''' <summary>
    ''' Holds the last command created by any method. Each method replaces it, and either the method
    ''' or Localizar disposes it.
    ''' </summary>
    Private cmd As OleDbCommand

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    Public Property Data() As DateTime
        Get
            Data = mData
        End Get
        Set(ByVal Value As DateTime)
            mData = Value
        End Set
    End Property
    Public Property Periodo() As String
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As String)
            mPeriodo = Value
        End Set
    End Property
    Public Property CodigoFuncionario() As Short
        Get
            CodigoFuncionario = mCodigoFuncionario
        End Get
        Set(ByVal Value As Short)
            mCodigoFuncionario = Value
        End Set
    End Property
    Public Property CodigoProduto2() As Integer
        Get
            CodigoProduto2 = mCodigoProduto2
        End Get
        Set(ByVal Value As Integer)
            mCodigoProduto2 = Value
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
    Public Property ValorCusto() As Decimal
        Get
            ValorCusto = mValorCusto
        End Get
        Set(ByVal Value As Decimal)
            mValorCusto = Value
        End Set
    End Property
    Public Property ValorVenda() As Decimal
        Get
            ValorVenda = mValorVenda
        End Get
        Set(ByVal Value As Decimal)
            mValorVenda = Value
        End Set
    End Property
    Public Property ValorTotal() As Decimal
        Get
            ValorTotal = mValorTotal
        End Get
        Set(ByVal Value As Decimal)
            mValorTotal = Value
        End Set
    End Property
    Public Property OrdemDigitacao() As Short
        Get
            OrdemDigitacao = mOrdemDigitacao
        End Get
        Set(ByVal Value As Short)
            mOrdemDigitacao = Value
        End Set
    End Property
    Public Property NumeroIlha() As Short
        Get
            NumeroIlha = mNumeroIlha
        End Get
        Set(ByVal Value As Short)
            mNumeroIlha = Value
        End Set
    End Property
    Public Property CodigoTipoSubEstoque() As Short
        Get
            CodigoTipoSubEstoque = mCodigoTipoSubEstoque
        End Get
        Set(ByVal Value As Short)
            mCodigoTipoSubEstoque = Value
        End Set
    End Property
    Public Property TipoMovimento() As Short
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As Short)
            mTipoMovimento = Value
        End Set
    End Property
    ''' <summary>
    ''' Updates one row. The SET list takes the current field values, while the WHERE clause uses
    ''' the parameters, so the caller passes the old key and may change key fields through the
    ''' properties. Returns True only when at least one row was changed. On any error it shows a
    ''' message box and returns False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As String, ByVal pNumeroIlha As Short, ByVal pTipoMovimento As Short, ByVal pCodigoTipoSubEstoque As Short, ByVal pCodigoProduto As Integer, ByVal pCodigoFuncionario As Short) As Boolean
        Dim Resultado As Boolean = False
        Try

            gSQL = "UPDATE Movimento_Lubrificante SET "
            ' Each helper is called with mode 2 and a column prefix and extends gSQL, because the
            ' WHERE clause is appended to gSQL afterwards. The first prefix has no comma and every
            ' later one starts with ", ", so the order of these calls is what keeps the SET list
            ' well formed.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlData(2, ", Data = ", CStr(mData))
            sqlTexto(2, ", Periodo = ", mPeriodo)
            sqlNumero(2, ", [Codigo do Funcionario] = ", CStr(mCodigoFuncionario))
            sqlNumero(2, ", [Codigo do Produto2] = ", CStr(mCodigoProduto2))
            sqlValor(2, ", Quantidade = ", CStr(mQuantidade))
            sqlValor(2, ", [Valor Custo] = ", CStr(mValorCusto))
            sqlValor(2, ", [Valor Venda] = ", CStr(mValorVenda))
            sqlValor(2, ", [Valor Total] = ", CStr(mValorTotal))
            sqlNumero(2, ", [Ordem da Digitacao] = ", CStr(mOrdemDigitacao))
            sqlNumero(2, ", [Numero da Ilha] = ", CStr(mNumeroIlha))
            sqlNumero(2, ", [Codigo do Tipo do SubEstoque] = ", CStr(mCodigoTipoSubEstoque))
            sqlNumero(2, ", [Tipo do Movimento] = ", CStr(mTipoMovimento))
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
            gSQL = gSQL & " AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
            gSQL = gSQL & " AND [Codigo do Produto2] = " & pCodigoProduto
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the number of affected rows. Zero means no row matched the
            ' old key, which is reported as False without a message.
            If cmd.ExecuteNonQuery() > 0 Then
                Resultado = True
            End If

        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return Resultado
    End Function
    ''' <summary>
    ''' Deletes the row whose full eight-field key matches the parameters. It returns True when at
    ''' least one row was removed, and False when nothing matched or the command failed, with a
    ''' message box only in the failure case.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As String, ByVal pNumeroIlha As Short, ByVal pTipoMovimento As Short, ByVal pCodigoTipoSubEstoque As Short, ByVal pCodigoProduto As Integer, ByVal pCodigoFuncionario As Short) As Boolean
        Dim Resultado As Boolean = False
        Try

            gSQL = "DELETE FROM Movimento_Lubrificante"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
            gSQL = gSQL & " AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
            gSQL = gSQL & " AND [Codigo do Produto2] = " & pCodigoProduto
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Resultado = True
            End If

        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return Resultado
    End Function
    ''' <summary>
    ''' Checks whether any movement in the company references the product. The Top 1 select reads a
    ''' single row and leaves the fields unchanged (pAtribuiValor False), then closes the reader.
    ''' </summary>
    Public Function ExisteProduto(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        Dim Resultado As Boolean = False
        Dim lSQL As String
        ' lSQL starts as Nothing, which VB concatenation treats as an empty string, so the
        ' condition begins with " WHERE".
        lSQL = lSQL & " WHERE Empresa = " & pEmpresa
        lSQL = lSQL & "   AND [Codigo do Produto2] = " & pCodigoProduto
        gSQL = PreparaSQL(lSQL, "")
        Resultado = Localizar(1, True, False, True)
        Return Resultado
    End Function
    ''' <summary>
    ''' Inserts the current field values as a new row. Returns True when the insert affected a row.
    ''' On error it shows a message box and returns False.
    ''' </summary>
    Public Function Incluir() As Boolean
        Dim Resultado As Boolean = False
        Try

            gSQL = "INSERT INTO Movimento_Lubrificante ( Empresa, Data, Periodo, [Codigo do Funcionario], [Codigo do Produto2], "
            gSQL = gSQL & "Quantidade, [Valor Custo], [Valor Venda], [Valor Total], [Ordem da Digitacao], "
            gSQL = gSQL & "[Numero da Ilha], [Codigo do Tipo do SubEstoque], [Tipo do Movimento] ) VALUES ( "
            ' Mode 1 passes the value first and a trailing separator second. The values must
            ' follow the same order as the column list above, and only the last call passes " )"
            ' to close the VALUES list.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlTexto(1, mPeriodo, ", ")
            sqlNumero(1, CStr(mCodigoFuncionario), ", ")
            sqlNumero(1, CStr(mCodigoProduto2), ", ")
            sqlValor(1, CStr(mQuantidade), ", ")
            sqlValor(1, CStr(mValorCusto), ", ")
            sqlValor(1, CStr(mValorVenda), ", ")
            sqlValor(1, CStr(mValorTotal), ", ")
            sqlNumero(1, CStr(mOrdemDigitacao), ", ")
            sqlNumero(1, CStr(mNumeroIlha), ", ")
            sqlNumero(1, CStr(mCodigoTipoSubEstoque), ", ")
            sqlNumero(1, CStr(mTipoMovimento), " )")
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Resultado = True
            End If

        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return Resultado
    End Function
    ''' <summary>
    ''' Moves to the entry just before the current one in the full key order. It selects the
    ''' company's rows dated on or before mData, sorted descending on every key column, so the
    ''' current row appears in the scan before its predecessor.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim lSQL As String
        Dim lAchei As Boolean = False
        Dim Resultado As Boolean = False
        lSQL = " WHERE Empresa = " & mEmpresa
        lSQL = lSQL & " AND Data <= " & PreparaData(mData)
        gSQL = PreparaSQL(lSQL, "ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, [Tipo do Movimento] DESC, [Codigo do Tipo do SubEstoque] DESC, [Codigo do Produto2] DESC, [Codigo do Funcionario] DESC")
        ' Uses pLeRegistro False so the first row is not consumed before the loop, and pFecha
        ' False so the reader stays open for the scan below. Top is not added because the whole
        ' range is needed.
        If Localizar(0, False, False, False) Then
            ' Walks the rows from the current key downward. The first row after the one matching
            ' every key field is the previous entry. It returns False when the current entry is
            ' the last one.
            Do While drTabela.Read
                If Not lAchei Then
                    ' Option Strict Off allows these late-bound comparisons between the reader's
                    ' Object values and the typed fields. VB And evaluates every comparison before
                    ' CBool combines them.
                    If CBool(drTabela.Item("Data") = mData _
                             And drTabela.Item("Periodo") = mPeriodo _
                             And drTabela.Item("Numero da Ilha") = mNumeroIlha _
                             And drTabela.Item("Tipo do Movimento") = mTipoMovimento _
                             And drTabela.Item("Codigo do Tipo do SubEstoque") = mCodigoTipoSubEstoque _
                             And drTabela.Item("Codigo do Produto2") = mCodigoProduto2 _
                             And drTabela.Item("Codigo do Funcionario") = mCodigoFuncionario) Then
                        lAchei = True
                    End If
                Else
                    Resultado = True
                    ' Loads the row the reader is on into the fields, so the found entry becomes
                    ' the current key for the next navigation call.
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        ' Localizar left the reader and command open, so this method closes them. This runs on
        ' success and on failure alike.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resultado
    End Function
    ''' <summary>
    ''' Loads the single row matching all eight key fields into the properties and returns True when
    ''' it exists. When no row matches, the fields keep their previous values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As String, ByVal pNumeroIlha As Short, ByVal pTipoMovimento As Short, ByVal pCodigoTipoSubEstoque As Short, ByVal pCodigoProduto As Integer, ByVal pCodigoFuncionario As Short) As Boolean
        Dim Resultado As Boolean = False
        Dim lSQL As String
        lSQL = lSQL & " WHERE Empresa = " & pEmpresa
        lSQL = lSQL & " AND Data = " & PreparaData(pData)
        lSQL = lSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
        lSQL = lSQL & " AND [Numero da Ilha] = " & pNumeroIlha
        lSQL = lSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
        lSQL = lSQL & " AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
        lSQL = lSQL & " AND [Codigo do Produto2] = " & pCodigoProduto
        lSQL = lSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
        gSQL = PreparaSQL(lSQL, "")
        Resultado = Localizar(1, True, True, True)
        Return Resultado
    End Function
    ''' <summary>
    ''' Loads the company's first row in ascending key order. Top 1 limits the read to that row, and
    ''' Localizar closes the reader afterwards.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim Resultado As Boolean = False
        Dim lSQL As String
        lSQL = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(lSQL, "ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, [Tipo do Movimento] ASC, [Codigo do Tipo do SubEstoque] ASC, [Codigo do Produto2] ASC, [Codigo do Funcionario] ASC")
        Resultado = Localizar(1, True, True, True)
        Return Resultado
    End Function
    ''' <summary>
    ''' Moves to the entry just after the current one. Rows dated on or after mData are read in
    ''' ascending key order, and the row that follows the exact match of the current key is loaded.
    ''' The method returns False when the current entry is the last one or was not found.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim lSQL As String
        Dim lAchei As Boolean = False
        Dim Resultado As Boolean = False
        lSQL = " WHERE Empresa = " & mEmpresa
        lSQL = lSQL & " AND Data >= " & PreparaData(mData)
        gSQL = PreparaSQL(lSQL, "ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, [Tipo do Movimento] ASC, [Codigo do Tipo do SubEstoque] ASC, [Codigo do Produto2] ASC, [Codigo do Funcionario] ASC")
        If Localizar(0, False, False, False) Then
            ' Same scan as LocalizarAnterior but ascending. The entry after the current key
            ' becomes the next entry.
            Do While drTabela.Read
                If Not lAchei Then
                    If CBool(drTabela.Item("Data") = mData _
                             And drTabela.Item("Periodo") = mPeriodo _
                             And drTabela.Item("Numero da Ilha") = mNumeroIlha _
                             And drTabela.Item("Tipo do Movimento") = mTipoMovimento _
                             And drTabela.Item("Codigo do Tipo do SubEstoque") = mCodigoTipoSubEstoque _
                             And drTabela.Item("Codigo do Produto2") = mCodigoProduto2 _
                             And drTabela.Item("Codigo do Funcionario") = mCodigoFuncionario) Then
                        lAchei = True
                    End If
                Else
                    Resultado = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        ' The reader and command stay open from Localizar with pFecha False, so they must be
        ' released here.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resultado
    End Function
    ''' <summary>
    ''' Finds a row by seven key fields, leaving out the movement type, and loads it. Several rows
    ''' can match, one for each movement type. There is no ORDER BY, so the row that Top 1 returns
    ''' is whichever one the provider returns first.
    ''' </summary>
    Public Function LocalizarRegistro(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As String, ByVal pNumeroIlha As Short, ByVal pCodigoTipoSubEstoque As Short, ByVal pCodigoProduto As Integer, ByVal pCodigoFuncionario As Short) As Boolean
        Dim Resultado As Boolean = False
        Dim lSQL As String
        lSQL = lSQL & " WHERE Empresa = " & pEmpresa
        lSQL = lSQL & " AND Data = " & PreparaData(pData)
        lSQL = lSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
        lSQL = lSQL & " AND [Numero da Ilha] = " & pNumeroIlha
        lSQL = lSQL & " AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
        lSQL = lSQL & " AND [Codigo do Produto2] = " & pCodigoProduto
        lSQL = lSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
        gSQL = PreparaSQL(lSQL, "")
        Resultado = Localizar(1, True, True, True)
        Return Resultado
    End Function
    ''' <summary>
    ''' Loads the company's last row in key order by sorting every key column descending and taking
    ''' Top 1. Unlike LocalizarPrimeiro, the company comes from the parameter and not from mEmpresa.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        Dim lSQL As String
        Dim Resultado As Boolean = False
        lSQL = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(lSQL, "ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, [Tipo do Movimento] DESC, [Codigo do Tipo do SubEstoque] DESC, [Codigo do Produto2] DESC, [Codigo do Funcionario] DESC")
        Resultado = Localizar(1, True, True, True)
        Return Resultado
    End Function
    ''' <summary>
    ''' Fills a new DataSet with the caller's SQL under the table name Movimento_Lubrificante.
    ''' MontaDS is assigned only after a successful fill, so a failure shows the error text and
    ''' returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim lds As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(lds, "Movimento_Lubrificante")
            MontaDS = lds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Sums Quantidade over a date range and a period range for one company. A pGrupo above zero
    ''' limits the sum to products whose Produto row has that group code, and zero or a negative
    ''' value includes every product. When no rows match, SUM yields NULL and the method returns 0.
    ''' </summary>
    Public Function TotalGrupoQtd(ByVal pEmpresa As Short, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pGrupo As Short, ByVal pPeriodoInicial As Short, ByVal pPeriodoFinal As Short) As Decimal
        Dim Resultado As Decimal = 0
        gSQL = " SELECT SUM(Quantidade) AS QuantidadeVenda"
        gSQL = gSQL & "   FROM Movimento_Lubrificante"
        gSQL = gSQL & "  WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "    AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & "    AND Data <= " & PreparaData(pDataFinal)
        ' The period bounds go into the SQL as unquoted numbers, so Periodo is compared against
        ' numeric limits here.
        gSQL = gSQL & "    AND Periodo >= " & CStr(pPeriodoInicial)
        gSQL = gSQL & "    AND Periodo <= " & CStr(pPeriodoFinal)
        If pGrupo > 0 Then gSQL = gSQL & "    AND [Codigo do Produto2] IN ( SELECT Codigo FROM Produto WHERE [Codigo do Grupo] = " & pGrupo & " )"
        ' The statement begins with a space, so it must not get a Top clause. With pQtdRegistro 0,
        ' Localizar leaves the text alone, because a splice after six characters would land inside
        ' " SELECT". pLeRegistro True positions the reader on the single aggregate row.
        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela("QuantidadeVenda")) Then Resultado = drTabela("QuantidadeVenda")
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resultado
    End Function
    ''' <summary>
    ''' Sums the cost of each line, rounding every quantity × cost product to two decimals before
    ''' adding. For example, 3 × 1.237 = 3.711 becomes 3.71 and 2 × 0.994 = 1.988 becomes 1.99,
    ''' giving a total of 5.70 where the unrounded sum is 5.699.
    ''' </summary>
    Public Function TotalGrupoCusto(ByVal pEmpresa As Short, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pGrupo As Short, ByVal pPeriodoInicial As Short, ByVal pPeriodoFinal As Short) As Decimal
        Dim Resultado As Decimal = 0
        gSQL = " SELECT SUM(Round(Quantidade * [Valor Custo],2)) AS Total"
        gSQL = gSQL & "   FROM Movimento_Lubrificante"
        gSQL = gSQL & "  WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "    AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & "    AND Data <= " & PreparaData(pDataFinal)
        gSQL = gSQL & "    AND Periodo >= " & CStr(pPeriodoInicial)
        gSQL = gSQL & "    AND Periodo <= " & CStr(pPeriodoFinal)
        If pGrupo > 0 Then gSQL = gSQL & "    AND [Codigo do Produto2] IN ( SELECT Codigo FROM Produto WHERE [Codigo do Grupo] = " & pGrupo & " )"
        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela("Total")) Then Resultado = drTabela("Total")
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resultado
    End Function
    ''' <summary>
    ''' Same filters and per-line rounding as TotalGrupoCusto, but uses the sale price, giving the
    ''' sold value for the group, dates and periods.
    ''' </summary>
    Public Function TotalGrupoValor(ByVal pEmpresa As Short, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pGrupo As Short, ByVal pPeriodoInicial As Short, ByVal pPeriodoFinal As Short) As Decimal
        Dim Resultado As Decimal = 0
        gSQL = " SELECT SUM(ROUND(Quantidade * [Valor Venda], 2)) AS Total"
        gSQL = gSQL & "   FROM Movimento_Lubrificante"
        gSQL = gSQL & "  WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "    AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & "    AND Data <= " & PreparaData(pDataFinal)
        gSQL = gSQL & "    AND Periodo >= " & CStr(pPeriodoInicial)
        gSQL = gSQL & "    AND Periodo <= " & CStr(pPeriodoFinal)
        If pGrupo > 0 Then gSQL = gSQL & "    AND [Codigo do Produto2] IN ( SELECT Codigo FROM Produto WHERE [Codigo do Grupo] = " & pGrupo & " )"
        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela("Total")) Then Resultado = drTabela("Total")
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resultado
    End Function
    ''' <summary>
    ''' Sums Quantidade for one product over the date and period ranges. A pCodigoProduto of 0 or
    ''' less drops the product filter and totals all products.
    ''' </summary>
    Public Function TotalQtdProduto(ByVal pEmpresa As Short, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pCodigoProduto As Integer, ByVal pPeriodoInicial As Short, ByVal pPeriodoFinal As Short) As Decimal
        Dim Resultado As Decimal = 0
        gSQL = " SELECT SUM(Quantidade) AS Total"
        gSQL = gSQL & "   FROM Movimento_Lubrificante"
        gSQL = gSQL & "  WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "    AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & "    AND Data <= " & PreparaData(pDataFinal)
        If pCodigoProduto > 0 Then gSQL = gSQL & "    AND [Codigo do Produto2] = " & pCodigoProduto
        gSQL = gSQL & "    AND Periodo >= " & CStr(pPeriodoInicial)
        gSQL = gSQL & "    AND Periodo <= " & CStr(pPeriodoFinal)
        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela("Total")) Then Resultado = drTabela("Total")
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resultado
    End Function
    ''' <summary>
    ''' Returns the next entry order for a group of movements sharing company, date, period, island,
    ''' movement type and sub-stock type. Rows are read highest first, and only the first one is
    ''' used. For example, stored orders 1, 2 and 5 give 6, and an empty group gives the starting
    ''' value 1.
    ''' </summary>
    Public Function ProximaOrdem(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As String, ByVal pNumeroIlha As Short, ByVal pTipoMovimento As Short, ByVal pCodigoTipoSubEstoque As Short) As Short
        Dim Resultado As Short = 1
        gSQL = " SELECT [Ordem da Digitacao]"
        gSQL = gSQL & "  FROM Movimento_Lubrificante"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND Data = " & PreparaData(pData)
        gSQL = gSQL & "   AND Periodo = " & PreparaTexto(pPeriodo)
        gSQL = gSQL & "   AND [Numero da Ilha] = " & pNumeroIlha
        gSQL = gSQL & "   AND [Tipo do Movimento] = " & pTipoMovimento
        gSQL = gSQL & "   AND [Codigo do Tipo do SubEstoque] = " & pCodigoTipoSubEstoque
        gSQL = gSQL & " ORDER BY [Ordem da Digitacao] DESC"
        If Localizar(0, True, False, False) Then
            ' Late binding under Option Strict Off adds 1 to the Object value and converts the
            ' result back to Short on assignment.
            If Not IsDBNull(drTabela("Ordem da Digitacao")) Then Resultado = drTabela("Ordem da Digitacao") + 1
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return Resultado
    End Function
    ''' <summary>
    ''' Copies the reader's current row into the properties. The reader must be positioned on a row
    ''' that has all thirteen columns selected by PreparaSQL, so it is not usable with the aggregate
    ''' total queries.
    ''' </summary>
    Private Sub AtribuiValor()

        Empresa = drTabela.Item("Empresa")
        Data = drTabela.Item("Data")
        Periodo = drTabela.Item("Periodo")
        CodigoFuncionario = drTabela.Item("Codigo do Funcionario")
        CodigoProduto2 = drTabela.Item("Codigo do Produto2")
        Quantidade = drTabela.Item("Quantidade")
        ValorCusto = drTabela.Item("Valor Custo")
        ValorVenda = drTabela.Item("Valor Venda")
        ValorTotal = drTabela.Item("Valor Total")
        OrdemDigitacao = drTabela.Item("Ordem da Digitacao")
        NumeroIlha = drTabela.Item("Numero da Ilha")
        CodigoTipoSubEstoque = drTabela.Item("Codigo do Tipo do SubEstoque")
        TipoMovimento = drTabela.Item("Tipo do Movimento")

    End Sub
    ''' <summary>
    ''' Runs gSQL as a reader. pQtdRegistro above zero inserts " Top n" after the first six
    ''' characters, so "SELECT Empresa, ..." with 1 becomes "SELECT Top 1 Empresa, ...". pLeRegistro
    ''' reads the first row, and the result is then True only if a row exists. Without pLeRegistro,
    ''' the result is True as soon as the query runs. pAtribuiValor loads that row into the fields.
    ''' pFecha closes the reader and disposes the command, and otherwise the caller must do both.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim Resultado As Boolean = False
        Dim TamSQL As Short
        TamSQL = Len(gSQL)
        If pQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, TamSQL - 6)
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                If drTabela.Read Then
                    Resultado = True
                    If pAtribuiValor Then AtribuiValor()
                End If
            Else
                Resultado = True
            End If
        Catch
            ' Any failure to build or run the command lands here, and Resultado stays False.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
        Return Resultado
    End Function
    ''' <summary>
    ''' Builds the full-column SELECT used by the finders, then appends the condition and the
    ''' ordering. Trim drops the trailing space that remains when pTipoOrdem is empty, so the text
    ''' ends right after the WHERE clause.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim Resultado As String = Trim("SELECT Empresa, Data, Periodo, [Codigo do Funcionario], [Codigo do Produto2], Quantidade, [Valor Custo], [Valor Venda], [Valor Total], [Ordem da Digitacao], [Numero da Ilha], [Codigo do Tipo do SubEstoque], [Tipo do Movimento] FROM Movimento_Lubrificante " & pCondicao & " " & pTipoOrdem)
        Return Resultado
    End Function

End Class
