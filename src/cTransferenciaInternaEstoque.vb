' Keeps the current internal stock transfer record in ten private fields and moves it to and from
' the TransferenciaInternaEstoque table with SQL built as strings in the shared gSQL and run on
' the shared connection gConn. The lookup and navigation methods build a SELECT with PreparaSQL
' and run it through Localizar and AtualizaRecordset, which leave an open reader in drTabela. They
' then copy the row into the fields with AtribuiValor and close the reader. Incluir and Alterar
' write the fields back, and a row is identified by the seven columns from Empresa to Codigo do
' Funcionario, without the exit sub-stock. Deleting a transfer group first reverses the SubEstoque
' quantities of transfers already marked done, through LoopCalculaSubEstoque and
' CalculaSubEstoque.
Option Explicit On
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cTransferenciaInternaEstoque
#Region "Variáveis de Trabalho"

    ''' <summary>
    ''' These fields hold the record that is loaded or about to be written. The navigation methods
    ''' read the key fields as their starting position and overwrite every field with the row they
    ''' land on.
    ''' </summary>
    Private mEmpresa As Short
    Private mData As Date
    Private mPeriodo As Short
    Private mNumeroIlha As Short
    Private mCodigoSubEstoqueEntrada As Short
    Private mCodigoProduto As Integer
    Private mCodigoFuncionario As Short
    Private mCodigoSubEstoqueSaida As Short
    Private mQuantidade As Decimal
    Private mTransferido As Boolean

    ''' <summary>
    ''' These objects are shared across methods. AtualizaRecordset leaves its command in cmd and its
    ''' open reader in drTabela, and each lookup method closes that reader and disposes that command
    ''' before it returns.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
    Private cmd2 As OleDbCommand
#End Region

#Region "Propriedades"

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    Public Property Periodo() As Short
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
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

    Public Property CodigoSubEstoqueEntrada() As Short
        Get
            CodigoSubEstoqueEntrada = mCodigoSubEstoqueEntrada
        End Get
        Set(ByVal Value As Short)
            mCodigoSubEstoqueEntrada = Value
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

    Public Property CodigoFuncionario() As Short
        Get
            CodigoFuncionario = mCodigoFuncionario
        End Get
        Set(ByVal Value As Short)
            mCodigoFuncionario = Value
        End Set
    End Property

    Public Property CodigoSubEstoqueSaida() As Short
        Get
            CodigoSubEstoqueSaida = mCodigoSubEstoqueSaida
        End Get
        Set(ByVal Value As Short)
            mCodigoSubEstoqueSaida = Value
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

    Public Property Transferido() As Boolean
        Get
            Transferido = mTransferido
        End Get
        Set(ByVal Value As Boolean)
            mTransferido = Value
        End Set
    End Property

#End Region

    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoSubEstoqueEntrada As Short, ByVal pCodigoProduto As Integer, ByVal pCodigoFuncionario As Short) As Boolean
        ' Stays False unless the UPDATE reports at least one affected row, or an error is caught.
        Alterar = False

        Try
            ' The SET list takes the new values from the fields, while the WHERE clause below uses
            ' the parameters. A caller can therefore pass the old key and change key columns, for
            ' example move a row to another Periodo, in one statement. SubEstoque quantities are
            ' not touched here.
            gSQL = "UPDATE TransferenciaInternaEstoque SET "

            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlNumero(2, ", Periodo = ", mPeriodo)
            sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha)
            sqlNumero(2, ", [Codigo do SubEstoque de Entrada] = ", mCodigoSubEstoqueEntrada)
            sqlNumero(2, ", [Codigo do Produto] = ", mCodigoProduto)
            sqlNumero(2, ", [Codigo do Funcionario] = ", mCodigoFuncionario)
            sqlNumero(2, ", [Codigo do SubEstoque de Saida] = ", mCodigoSubEstoqueSaida)
            sqlValor(2, ", Quantidade = ", mQuantidade)
            sqlBoolean(2, ", Transferido = ", mTransferido)

            ' The match uses the seven key columns only; the exit sub-stock code, the quantity and
            ' the flag are not part of it.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Codigo do SubEstoque de Entrada] = " & pCodigoSubEstoqueEntrada
            gSQL = gSQL & " AND [Codigo do Produto] = " & pCodigoProduto
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario

            cmd = New OleDbCommand(gSQL, gConn)

            ' Zero affected rows means no row had the given key, and the result stays False.
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes every product row of one transfer group, meaning the rows that share company, date,
    ''' period, island, entry sub-stock and employee.
    ''' </summary>
    Public Function ExcluirDataPer(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoSubEstoqueEntrada As Short, ByVal pCodigoFuncionario As Short) As Boolean
        ExcluirDataPer = False

        Try
            ' The reversal must run before the DELETE because it reads each row's quantity and
            ' sub-stock codes from this table. With "-", a done transfer takes its quantity off
            ' the entry sub-stock and gives it back to the exit one. Its return value is not
            ' checked, so the DELETE runs whatever it returns.
            LoopCalculaSubEstoque(pEmpresa, pData, pPeriodo, pNumeroIlha, pCodigoSubEstoqueEntrada, pCodigoFuncionario, "-")

            gSQL = "DELETE FROM TransferenciaInternaEstoque"

            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Codigo do SubEstoque de Entrada] = " & pCodigoSubEstoqueEntrada
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & pCodigoFuncionario

            cmd = New OleDbCommand(gSQL, gConn)

            ' True when at least one row of the group was deleted; an empty group gives False.
            If cmd.ExecuteNonQuery() > 0 Then
                ExcluirDataPer = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' True when at least one transfer row of the company uses the product. The fields keep their
    ''' values because AtribuiValor is not called.
    ''' </summary>
    Public Function ExisteProduto(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        ExisteProduto = False

        Dim wAux As String

        wAux = wAux & " WHERE Empresa = " & pEmpresa
        wAux = wAux & "   AND [Codigo do Produto] = " & pCodigoProduto

        gSQL = PreparaSQL(wAux, "")

        ' Localizar(1, True) limits the SELECT to Top 1 and reads that row, so the result only
        ' tells whether a first row exists.
        ExisteProduto = Localizar(1, True)

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    Public Function Incluir() As Boolean
        Incluir = False

        Try
            gSQL = "INSERT INTO TransferenciaInternaEstoque ( Empresa, Data, Periodo, [Numero da Ilha], [Codigo do SubEstoque de Entrada], "
            gSQL &= "[Codigo do Produto], [Codigo do Funcionario], [Codigo do SubEstoque de Saida], Quantidade, Transferido ) VALUES ( "

            ' Inserts the fields as a new row. The values are given in the same order as the
            ' column list above, so both must change together. SubEstoque is not adjusted here,
            ' even when Transferido is True.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlNumero(1, CStr(mPeriodo), ", ")
            sqlNumero(1, CStr(mNumeroIlha), ", ")
            sqlNumero(1, CStr(mCodigoSubEstoqueEntrada), ", ")
            sqlNumero(1, CStr(mCodigoProduto), ", ")
            sqlNumero(1, CStr(mCodigoFuncionario), ", ")
            sqlNumero(1, CStr(mCodigoSubEstoqueSaida), ", ")
            sqlValor(1, CStr(mQuantidade), ", ")
            sqlBoolean(1, CStr(mTransferido), " )")

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Needs the key fields to hold the current record. On success they are replaced by the
    ''' previous record in key order; on failure they keep their values.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False

        Dim wAux1 As String
        Dim wAux2 As String
        Dim wAchei As Boolean

        wAchei = False

        wAux1 = " WHERE Empresa = " & mEmpresa
        ' Data <= current date narrows the scan. Rows of the same date with a higher key still
        ' come first in descending order and are passed over until the current row matches.
        wAux1 = wAux1 & " AND Data <= " & PreparaData(mData)
        wAux2 = "ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, [Codigo do SubEstoque de Entrada] DESC, [Codigo do Produto] DESC, [Codigo do Funcionario] DESC"

        gSQL = PreparaSQL(wAux1, wAux2)

        ' Reads the rows from the current date backwards in the same key order and returns the
        ' row right after the current record. It returns False when the current record is the
        ' earliest, or when it is not among those rows.
        If Localizar(0, False) Then
            While drTabela.Read()
                If Not wAchei Then
                    ' The test covers the six ordered key columns; Empresa is already fixed by the
                    ' WHERE clause.
                    If CBool(drTabela("Data") = mData And drTabela("Periodo") = mPeriodo And drTabela("Numero da Ilha") = mNumeroIlha And drTabela("Codigo do SubEstoque de Entrada") = mCodigoSubEstoqueEntrada And drTabela("Codigo do Produto") = mCodigoProduto And drTabela("Codigo do Funcionario") = mCodigoFuncionario) Then
                        wAchei = True
                    End If
                Else
                    LocalizarAnterior = True
                    Exit While
                End If
            End While
        End If

        ' When the loop exits, the reader still stands on the row after the match, so AtribuiValor
        ' copies that row.
        If LocalizarAnterior Then AtribuiValor()

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Moves to the previous transfer group rather than the previous row. A group is the key
    ''' without the product code.
    ''' </summary>
    Public Function LocalizarAnteriorPerData() As Boolean
        LocalizarAnteriorPerData = False

        Dim wAux1 As String
        Dim wAux2 As String
        Dim wAchei As Boolean

        wAchei = False

        wAux1 = " WHERE Empresa = " & mEmpresa
        wAux1 = wAux1 & " AND Data <= " & PreparaData(mData)
        ' Codigo do Funcionario sorts before Codigo do Produto here, so all products of one group
        ' come next to each other in the reading order.
        wAux2 = "ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, [Codigo do SubEstoque de Entrada] DESC, [Codigo do Funcionario] DESC, [Codigo do Produto] DESC"

        gSQL = PreparaSQL(wAux1, wAux2)

        If Localizar(0, False) Then
            While drTabela.Read()
                If Not wAchei Then
                    If CBool(drTabela("Data") = mData And drTabela("Periodo") = mPeriodo And drTabela("Numero da Ilha") = mNumeroIlha And drTabela("Codigo do SubEstoque de Entrada") = mCodigoSubEstoqueEntrada And drTabela("Codigo do Funcionario") = mCodigoFuncionario And drTabela("Codigo do Produto") = mCodigoProduto) Then
                        wAchei = True
                    End If
                Else
                    ' After the current row, rows of the same group are skipped and the first row
                    ' that differs in any group column is taken. Example: group B with products 4
                    ' and 7 precedes group A with products 1, 2 and 3. Starting from A with
                    ' product 2, the descending read gives A3, A2 (match), A1 (skipped), then B7,
                    ' which is loaded.
                    If CBool(drTabela("Data") <> mData Or drTabela("Periodo") <> mPeriodo Or drTabela("Numero da Ilha") <> mNumeroIlha Or drTabela("Codigo do SubEstoque de Entrada") <> mCodigoSubEstoqueEntrada Or drTabela("Codigo do Funcionario") <> mCodigoFuncionario) Then
                        LocalizarAnteriorPerData = True
                        Exit While
                    End If
                End If
            End While
        End If

        If LocalizarAnteriorPerData Then AtribuiValor()

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Loads the row with exactly the seven key values given; only the first match is read.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoSubEstoqueEntrada As Short, ByVal pCodigoProduto As Integer, ByVal pCodigoFuncionario As Short) As Boolean
        LocalizarCodigo = False

        Dim wAux As String

        wAux = " WHERE Empresa = " & pEmpresa
        wAux = wAux & " AND Data = " & PreparaData(pData)
        wAux = wAux & " AND Periodo = " & pPeriodo
        wAux = wAux & " AND [Numero da Ilha] = " & pNumeroIlha
        wAux = wAux & " AND [Codigo do SubEstoque de Entrada] = " & pCodigoSubEstoqueEntrada
        wAux = wAux & " AND [Codigo do Produto] = " & pCodigoProduto
        wAux = wAux & " AND [Codigo do Funcionario] = " & pCodigoFuncionario

        gSQL = PreparaSQL(wAux, "")

        If Localizar(1, True) Then
            LocalizarCodigo = True
            AtribuiValor()
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Filters on a Nome column through PreparaTexto and loads the first row returned.
    ''' </summary>
    Public Function LocalizarNome(ByVal pNome As String) As Boolean
        LocalizarNome = False

        gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(pNome), "")

        If Localizar(1, True) Then
            LocalizarNome = True
            AtribuiValor()
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Starts from the lowest key of the company held in the Empresa field, so Empresa must be set
    ''' before the call. LocalizarUltimo takes the company as a parameter instead.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False

        Dim wAux As String

        wAux = " WHERE Empresa = " & mEmpresa

        gSQL = PreparaSQL(wAux, "ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, [Codigo do SubEstoque de Entrada] ASC, [Codigo do Produto] ASC, [Codigo do Funcionario] ASC")

        If Localizar(1, True) Then
            LocalizarPrimeiro = True
            AtribuiValor()
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False

        Dim wAux1 As String
        Dim wAux2 As String
        Dim wAchei As Boolean

        wAchei = False

        wAux1 = " WHERE Empresa = " & mEmpresa
        ' Reads rows from the current date on in ascending order, so earlier rows of the same date
        ' are passed over until the current record matches.
        wAux1 = wAux1 & " AND Data >= " & PreparaData(mData)
        wAux2 = "ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, [Codigo do SubEstoque de Entrada] ASC, [Codigo do Produto] ASC, [Codigo do Funcionario] ASC"

        gSQL = PreparaSQL(wAux1, wAux2)

        ' Same walk as LocalizarAnterior but forwards from the current date; returns False when
        ' the current record is the last one or is not among the rows read.
        If Localizar(0, False) Then
            While drTabela.Read()
                If Not wAchei Then
                    If CBool(drTabela("Data") = mData And drTabela("Periodo") = mPeriodo And drTabela("Numero da Ilha") = mNumeroIlha And drTabela("Codigo do SubEstoque de Entrada") = mCodigoSubEstoqueEntrada And drTabela("Codigo do Produto") = mCodigoProduto And drTabela("Codigo do Funcionario") = mCodigoFuncionario) Then
                        wAchei = True
                    End If
                Else
                    LocalizarProximo = True
                    Exit While
                End If
            End While
        End If

        If LocalizarProximo Then AtribuiValor()

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Forward counterpart of LocalizarAnteriorPerData. It loads the first row of the next group,
    ''' which in ascending order is that group's lowest product code.
    ''' </summary>
    Public Function LocalizarProximoPerData() As Boolean
        LocalizarProximoPerData = False

        Dim wAux1 As String
        Dim wAux2 As String
        Dim wAchei As Boolean

        wAchei = False

        wAux1 = " WHERE Empresa = " & mEmpresa
        wAux1 = wAux1 & " AND Data >= " & PreparaData(mData)
        wAux2 = "ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, [Codigo do SubEstoque de Entrada] ASC, [Codigo do Funcionario] ASC, [Codigo do Produto] ASC"

        gSQL = PreparaSQL(wAux1, wAux2)

        If Localizar(0, False) Then
            While drTabela.Read()
                If Not wAchei Then
                    If CBool(drTabela("Data") = mData And drTabela("Periodo") = mPeriodo And drTabela("Numero da Ilha") = mNumeroIlha And drTabela("Codigo do SubEstoque de Entrada") = mCodigoSubEstoqueEntrada And drTabela("Codigo do Funcionario") = mCodigoFuncionario And drTabela("Codigo do Produto") = mCodigoProduto) Then
                        wAchei = True
                    End If
                Else
                    ' Example: group A with products 1, 2 and 3 precedes group B with products 4
                    ' and 7. Starting from A with product 2, the read gives A1, A2 (match), A3
                    ' (skipped), then B4, which is loaded.
                    If CBool(drTabela("Data") <> mData Or drTabela("Periodo") <> mPeriodo Or drTabela("Numero da Ilha") <> mNumeroIlha Or drTabela("Codigo do SubEstoque de Entrada") <> mCodigoSubEstoqueEntrada Or drTabela("Codigo do Funcionario") <> mCodigoFuncionario) Then
                        LocalizarProximoPerData = True
                        Exit While
                    End If
                End If
            End While
        End If

        If LocalizarProximoPerData Then AtribuiValor()

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Works like LocalizarPrimeiro with the sort reversed, so it loads the highest key of the
    ''' given company.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        LocalizarUltimo = False

        Dim wAux As String

        wAux = " WHERE Empresa = " & pEmpresa

        gSQL = PreparaSQL(wAux, "ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, [Codigo do SubEstoque de Entrada] DESC, [Codigo do Produto] DESC, [Codigo do Funcionario] DESC")

        If Localizar(1, True) Then
            LocalizarUltimo = True
            AtribuiValor()
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Fills a table named TransferenciaInternaEstoque in a new DataSet from whatever SQL is passed
    ''' in; the stock routines then read its DefaultView. On an error, the error text is shown in a
    ''' message box.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "TransferenciaInternaEstoque")
            Return ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Function

#Region "Funções Internas"

    ''' <summary>
    ''' Copies the reader's current row into the fields through the properties. The reader must
    ''' already stand on a row, and each column must hold a value, because a null cannot convert to
    ''' Short, Date, Decimal or Boolean.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela("Empresa")
        Data = drTabela("Data")
        Periodo = drTabela("Periodo")
        NumeroIlha = drTabela("Numero da Ilha")
        CodigoSubEstoqueEntrada = drTabela("Codigo do SubEstoque de Entrada")
        CodigoProduto = drTabela("Codigo do Produto")
        CodigoFuncionario = drTabela("Codigo do Funcionario")
        CodigoSubEstoqueSaida = drTabela("Codigo do SubEstoque de Saida")
        Quantidade = drTabela("Quantidade")
        Transferido = drTabela("Transferido")
    End Sub

    ''' <summary>
    ''' An xQtdRegistro above zero adds a Top clause. With xLeRegistro True the first row is also
    ''' read so the caller can use it at once; with False the reader is left before its first row
    ''' for the caller's own loop.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
        AtualizaRecordset = False

        Dim wLen As Short = Len(gSQL)

        If xQtdRegistro > 0 Then
            ' Splices after the first six characters, which relies on gSQL starting with SELECT as
            ' PreparaSQL builds it. Example: with 1, "SELECT Empresa, ..." becomes "SELECT Top 1
            ' Empresa, ...".
            gSQL = Mid(gSQL, 1, 6) & " Top " & xQtdRegistro & Mid(gSQL, 7, wLen - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            ' When a read is requested, an empty result gives False; without a read, True only
            ' means the query ran.
            If xLeRegistro Then
                If drTabela.Read() Then
                    AtualizaRecordset = True
                End If
            Else
                AtualizaRecordset = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Function

    ''' <summary>
    ''' Applies or reverses the SubEstoque effect of a single product row of one transfer group,
    ''' moving its quantity between the entry and exit sub-stocks.
    ''' </summary>
    Private Function CalculaSubEstoque(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoSubEstoqueEntrada As Short, ByVal pCodigoFuncionario As Short, ByVal pCodigoProduto As Integer, ByVal pOperacao As String) As Boolean
        CalculaSubEstoque = False

        Dim ds As New DataSet
        Dim dv As New DataView

        Dim wAux As String
        Dim pOperacaoSaida As String

        ' pOperacao is applied to the entry sub-stock and the opposite sign to the exit one, and
        ' any value other than "+" gives "+" for the exit side. Example: a quantity of 5 with "-"
        ' lowers the entry sub-stock by 5 and raises the exit one by 5.
        If pOperacao = "+" Then
            pOperacaoSaida = "-"
        Else
            pOperacaoSaida = "+"
        End If

        wAux = ""
        wAux = wAux & " WHERE Empresa = " & pEmpresa
        wAux = wAux & " AND Data = " & PreparaData(pData)
        wAux = wAux & " AND Periodo = " & pPeriodo
        wAux = wAux & " AND [Numero da Ilha] = " & pNumeroIlha
        wAux = wAux & " AND [Codigo do SubEstoque de Entrada] = " & pCodigoSubEstoqueEntrada
        wAux = wAux & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
        wAux = wAux & " AND [Codigo do Produto] = " & pCodigoProduto

        gSQL = PreparaSQL(wAux, "ORDER BY [Codigo do Produto] ASC")

        ds = MontaDS(gSQL)
        dv = ds.Tables(0).DefaultView

        If dv.Count > 0 Then
            ' A row not marked Transferido has no SubEstoque effect to undo, so nothing is changed
            ' and the result is True.
            If dv(0).Item("Transferido") = False Then

                CalculaSubEstoque = True

            Else

                Try
                    gSQL = "UPDATE SubEstoque SET "
                    ' Only the first matching row is used. The SubEstoque row is matched by
                    ' company, product, and the row's sub-stock code compared with Codigo do Tipo
                    ' do SubEstoque.
                    sqlValor(2, "Quantidade = Quantidade " & pOperacao & " ", dv(0).Item("Quantidade"))
                    gSQL = gSQL & " WHERE Empresa = " & pEmpresa
                    gSQL = gSQL & "   AND [Codigo do Produto] = " & pCodigoProduto
                    gSQL = gSQL & "   AND [Codigo do Tipo do SubEstoque] = " & dv(0).Item("Codigo do SubEstoque de Entrada")
                    cmd = New OleDbCommand(gSQL, gConn)

                    ' The exit side is updated only if the entry update touched a row; otherwise
                    ' the result is False and neither quantity changes. If the exit update touches
                    ' nothing, the entry change stays in place and the result is False.
                    If cmd.ExecuteNonQuery() > 0 Then
                        gSQL = "UPDATE SubEstoque SET "
                        sqlValor(2, "Quantidade = Quantidade " & pOperacaoSaida & " ", dv(0).Item("Quantidade"))
                        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
                        gSQL = gSQL & "   AND [Codigo do Produto] = " & pCodigoProduto
                        gSQL = gSQL & "   AND [Codigo do Tipo do SubEstoque] = " & dv(0).Item("Codigo do SubEstoque de Saida")
                        cmd = New OleDbCommand(gSQL, gConn)

                        If cmd.ExecuteNonQuery() > 0 Then
                            CalculaSubEstoque = True
                        Else
                            CalculaSubEstoque = False
                        End If
                    Else
                        CalculaSubEstoque = False
                    End If
                Catch
                    MessageBox.Show(Err.Description, "Erro: CalculaSubEstoque", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Finally

                End Try

            End If
        End If
    End Function

    ''' <summary>
    ''' Passes its arguments to AtualizaRecordset and returns the same result.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
        Localizar = False

        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
            Localizar = True
        End If
    End Function

    ''' <summary>
    ''' Runs CalculaSubEstoque for each product row of one transfer group, in ascending product
    ''' order.
    ''' </summary>
    Private Function LoopCalculaSubEstoque(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pNumeroIlha As Short, ByVal pCodigoSubEstoqueEntrada As Short, ByVal pCodigoFuncionario As Short, ByVal pOperacao As String) As Boolean
        LoopCalculaSubEstoque = False

        Dim i As Short

        Dim ds As New DataSet
        Dim dv As New DataView

        Dim wAux As String

        wAux = ""
        wAux = wAux & " WHERE Empresa = " & pEmpresa
        wAux = wAux & " AND Data = " & PreparaData(pData)
        wAux = wAux & " AND Periodo = " & pPeriodo
        wAux = wAux & " AND [Numero da Ilha] = " & pNumeroIlha
        wAux = wAux & " AND [Codigo do SubEstoque de Entrada] = " & pCodigoSubEstoqueEntrada
        wAux = wAux & " AND [Codigo do Funcionario] = " & pCodigoFuncionario

        gSQL = PreparaSQL(wAux, "ORDER BY [Codigo do Produto] ASC")

        ds = MontaDS(gSQL)
        dv = ds.Tables(0).DefaultView

        If dv.Count > 0 Then
            ' i is still zero here, so the Transferido flag of the first row, the lowest product
            ' code, decides for the whole group. When that flag is False, no SubEstoque change is
            ' made and True is returned.
            If dv.Item(i).Item("Transferido") = False Then

                LoopCalculaSubEstoque = True

            Else

                ' Stops at the first product whose adjustment fails and returns False; products
                ' already adjusted keep their change. Each call rereads its own row through
                ' MontaDS and overwrites gSQL.
                For i = 0 To dv.Count - 1
                    If CalculaSubEstoque(pEmpresa, pData, pPeriodo, pNumeroIlha, pCodigoSubEstoqueEntrada, pCodigoFuncionario, dv.Item(i).Item("Codigo do Produto"), pOperacao) Then
                        LoopCalculaSubEstoque = True
                    Else
                        LoopCalculaSubEstoque = False
                        Exit For
                    End If
                Next

            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a SELECT of all ten columns with the given WHERE and ORDER BY text. Trim drops the
    ''' trailing space when no order is given, and the leading SELECT is what AtualizaRecordset
    ''' relies on when it inserts Top.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim wAux As String

        wAux = Trim("SELECT Empresa, Data, Periodo, [Numero da Ilha], [Codigo do SubEstoque de Entrada], [Codigo do Produto], [Codigo do Funcionario], [Codigo do SubEstoque de Saida], Quantidade, Transferido FROM TransferenciaInternaEstoque " & pCondicao & " " & pTipoOrdem)

        PreparaSQL = wAux
    End Function

#End Region
End Class
