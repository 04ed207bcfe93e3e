Option Strict Off
Option Explicit On

Imports System.data.oledb
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Holds one fuel-entry row as fields and reads and writes it in the table named by NomeTabela. SQL
''' text is assembled in gSQL and run on gConn. The class also offers key lookups, ordered
''' navigation and totals over that table. Locate methods fill the fields from the first row found,
''' and the navigation methods compare against those fields, so a record must be located or set
''' before LocalizarProximo or LocalizarAnterior.
''' </summary>
Public Class cEntradaCombustivel

    ''' <summary>
    ''' Table name used in every statement; it is only set through the write-only NomeTabela
    ''' property and must be assigned before any query or update runs.
    ''' </summary>
    Private cNomeTabela As String

    ''' <summary>
    ''' Empresa, Data, TipoCombustivel, NumeroNota and Ordem form the key that Alterar, Excluir and
    ''' LocalizarCodigo match on and that the navigation methods order by.
    ''' </summary>
    Private mEmpresa As Short
    Private mData As Date
    Private mTipoCombustivel As String
    Private mNumeroNota As String
    Private mValorLitro As Decimal
    Private mQuantidade As Decimal
    Private mValorEntrada As Decimal
    Private mCodigoFornecedor As Short
    Private mTipoTransporte As Short
    ''' <summary>
    ''' Item is an alternative last key column; AlterarOld, LocalizarCodigoOld and the two
    ''' zzConversao methods match on it in place of Ordem.
    ''' </summary>
    Private mItem As Short
    Private mModelo As String
    Private mSerie As String
    Private mChaveAcesso As String
    Private mNumeroTanque As Short
    Private mFormaPagamento As String
    Private mValorFrete As Decimal
    Private mOrdem As Short
    Private mCST As String
    Private mCFOP As String
    Private mCodigoProduto As Short
    ''' <summary>
    ''' Receives a time-only value when the column is null; see AtribuiValor.
    ''' </summary>
    Private mDataEmissao As Date

    ''' <summary>
    ''' Used only by MontaDS.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Reader opened by Localizar; when Localizar is called with pFecha False, the caller reads
    ''' from it and then closes it and disposes cmd itself.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Last command created by any method; each method disposes it in Finally or right after use.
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

    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    Public Property TipoCombustivel() As String
        Get
            TipoCombustivel = mTipoCombustivel
        End Get
        Set(ByVal Value As String)
            mTipoCombustivel = Value
        End Set
    End Property

    Public Property NumeroNota() As String
        Get
            NumeroNota = mNumeroNota
        End Get
        Set(ByVal Value As String)
            mNumeroNota = Value
        End Set
    End Property

    Public Property ValorLitro() As Decimal
        Get
            ValorLitro = mValorLitro
        End Get
        Set(ByVal Value As Decimal)
            mValorLitro = Value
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

    Public Property ValorEntrada() As Decimal
        Get
            ValorEntrada = mValorEntrada
        End Get
        Set(ByVal Value As Decimal)
            mValorEntrada = Value
        End Set
    End Property

    Public Property CodigoFornecedor() As Short
        Get
            CodigoFornecedor = mCodigoFornecedor
        End Get
        Set(ByVal Value As Short)
            mCodigoFornecedor = Value
        End Set
    End Property

    Public Property TipoTransporte() As Short
        Get
            TipoTransporte = mTipoTransporte
        End Get
        Set(ByVal Value As Short)
            mTipoTransporte = Value
        End Set
    End Property

    Public Property Item() As Short
        Get
            Item = mItem
        End Get
        Set(ByVal Value As Short)
            mItem = Value
        End Set
    End Property

    Public Property Modelo() As String
        Get
            Modelo = mModelo
        End Get
        Set(ByVal Value As String)
            mModelo = Value
        End Set
    End Property

    Public Property Serie() As String
        Get
            Serie = mSerie
        End Get
        Set(ByVal Value As String)
            mSerie = Value
        End Set
    End Property

    Public Property ChaveAcesso() As String
        Get
            ChaveAcesso = mChaveAcesso
        End Get
        Set(ByVal Value As String)
            mChaveAcesso = Value
        End Set
    End Property

    Public Property NumeroTanque() As Short
        Get
            NumeroTanque = mNumeroTanque
        End Get
        Set(ByVal Value As Short)
            mNumeroTanque = Value
        End Set
    End Property

    ''' <summary>
    ''' No getter; the value is only read inside this class when building SQL.
    ''' </summary>
    Public WriteOnly Property NomeTabela() As String
        Set(ByVal Value As String)
            cNomeTabela = Value
        End Set
    End Property

    Public Property FormaPagamento() As String
        Get
            FormaPagamento = mFormaPagamento
        End Get
        Set(ByVal Value As String)
            mFormaPagamento = Value
        End Set
    End Property

    Public Property ValorFrete() As Decimal
        Get
            ValorFrete = mValorFrete
        End Get
        Set(ByVal Value As Decimal)
            mValorFrete = Value
        End Set
    End Property

    Public Property Ordem() As Short
        Get
            Ordem = mOrdem
        End Get
        Set(ByVal Value As Short)
            mOrdem = Value
        End Set
    End Property

    Public Property CST() As String
        Get
            CST = mCST
        End Get
        Set(ByVal Value As String)
            mCST = Value
        End Set
    End Property

    Public Property CFOP() As String
        Get
            CFOP = mCFOP
        End Get
        Set(ByVal Value As String)
            mCFOP = Value
        End Set
    End Property

    Public Property CodigoProduto() As Short
        Get
            CodigoProduto = mCodigoProduto
        End Get
        Set(ByVal Value As Short)
            mCodigoProduto = Value
        End Set
    End Property

    Public Property DataEmissao() As Date
        Get
            DataEmissao = mDataEmissao
        End Get
        Set(ByVal Value As Date)
            mDataEmissao = Value
        End Set
    End Property

    ''' <summary>
    ''' Rewrites every column of one row from the current field values. The row is found by the key
    ''' passed in rather than by the fields, so the key columns themselves can change: locate the
    ''' row, change the fields, then pass the old key values here. Returns True only when at least
    ''' one row was updated; a database error shows a message box and returns False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pTipoCombustivel As String, _
                            ByVal pNumeroNota As String, ByVal pOrdem As Short) As Boolean


        Alterar = False

        Try
            ' The mode 2 helper calls receive "column = " fragments, and every fragment after the
            ' first starts with a comma, so the Empresa call must stay first if the order changes.
            gSQL = "UPDATE " & cNomeTabela & " SET "
            sqlNumero(2, "Empresa = ", mEmpresa.ToString)
            sqlData(2, ", Data = ", mData.ToString)
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlTexto(2, ", [Numero da Nota] = ", mNumeroNota)
            sqlValor(2, ", [Valor do Litro] = ", mValorLitro.ToString)
            sqlValor(2, ", Quantidade = ", mQuantidade.ToString)
            sqlValor(2, ", [Valor da Entrada] = ", mValorEntrada.ToString)
            sqlNumero(2, ", [Codigo do Fornecedor] = ", mCodigoFornecedor.ToString)
            sqlNumero(2, ", [Tipo de Transporte] = ", mTipoTransporte.ToString)
            sqlNumero(2, ", Item = ", mItem.ToString)
            sqlTexto(2, ", Modelo = ", mModelo)
            sqlTexto(2, ", Serie = ", mSerie)
            sqlTexto(2, ", [Chave de Acesso] = ", mChaveAcesso)
            sqlNumero(2, ", [Numero do Tanque] = ", mNumeroTanque.ToString)
            sqlTexto(2, ", [Forma de Pagamento] = ", mFormaPagamento)
            sqlValor(2, ", [Valor do Frete] = ", mValorFrete.ToString)
            sqlNumero(2, ", Ordem = ", mOrdem.ToString)
            sqlTexto(2, ", CST = ", mCST)
            sqlTexto(2, ", CFOP = ", mCFOP)
            sqlNumero(2, ", [Codigo do Produto] = ", mCodigoProduto.ToString)
            sqlData(2, ", [Data da Emissao] = ", mDataEmissao.ToString)
            ' The WHERE clause uses the parameters, not the fields. For example, when moving an
            ' entry to a new Data, pData stays the old date so the existing row is still matched.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
            gSQL = gSQL & " AND [Numero da Nota] = " & PreparaTexto(pNumeroNota)
            gSQL = gSQL & " AND Ordem = " & pOrdem

            ' ExecuteNonQuery returns the number of affected rows, so a key that matches nothing
            ' gives False without an error.
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Same update, but keyed by Item instead of Ordem. Its SET list ends at Ordem, leaving CST,
    ''' CFOP, Codigo do Produto and Data da Emissao unchanged.
    ''' </summary>
    Public Function AlterarOld(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pTipoCombustivel As String, _
                               ByVal pNumeroNota As String, ByVal pItem As Short) As Boolean


        AlterarOld = False

        Try
            gSQL = "UPDATE " & cNomeTabela & " SET "
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlTexto(2, ", [Numero da Nota] = ", mNumeroNota)
            sqlValor(2, ", [Valor do Litro] = ", mValorLitro)
            sqlValor(2, ", Quantidade = ", mQuantidade)
            sqlValor(2, ", [Valor da Entrada] = ", mValorEntrada)
            sqlNumero(2, ", [Codigo do Fornecedor] = ", mCodigoFornecedor)
            sqlNumero(2, ", [Tipo de Transporte] = ", mTipoTransporte)
            sqlNumero(2, ", Item = ", mItem)
            sqlTexto(2, ", Modelo = ", mModelo)
            sqlTexto(2, ", Serie = ", mSerie)
            sqlTexto(2, ", [Chave de Acesso] = ", mChaveAcesso)
            sqlNumero(2, ", [Numero do Tanque] = ", mNumeroTanque)
            sqlTexto(2, ", [Forma de Pagamento] = ", mFormaPagamento)
            sqlValor(2, ", [Valor do Frete] = ", mValorFrete.ToString)
            sqlNumero(2, ", Ordem = ", mOrdem.ToString)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
            gSQL = gSQL & " AND [Numero da Nota] = " & PreparaTexto(pNumeroNota)
            gSQL = gSQL & " AND Item = " & pItem

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                AlterarOld = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AlterarOld", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try


    End Function


    ''' <summary>
    ''' Sums quantity and entry value for one company, day and fuel type. Returns
    ''' "quantity|@|average price per litre|@|".
    ''' </summary>
    Public Function DadosEntradaData(ByVal pEmpresa As Short, ByVal pData As Date, _
                                     ByVal pTipoCombustivel As String) As String

        ' Default returned when no entries match or their quantity sums to null or zero, so
        ' callers always get two fields separated by "|@|".
        DadosEntradaData = "0|@|0|@|"

        ' Localizar gets 0 records below, so no Top is inserted and the leading space before
        ' SELECT does no harm.
        gSQL = ""
        gSQL = gSQL & " SELECT SUM(Quantidade) AS QuantidadeEntrada,"
        gSQL = gSQL & "        SUM([Valor da Entrada]) AS ValorEntrada"
        gSQL = gSQL & "   FROM " & cNomeTabela
        gSQL = gSQL & "  WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "    AND Data = " & PreparaData(pData)
        gSQL = gSQL & "    AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)

        ' A SUM without GROUP BY yields one row even when nothing matches, with null sums, so Read
        ' succeeds and the IsDBNull test catches the empty case. AndAlso stops before the division
        ' when the quantity is zero. Example: 500 litres costing 2750 give 2750 / 500 = 5.5,
        ' formatted as "00000005.5000".
        If Localizar(0, True, False, False) AndAlso Not IsDBNull(drTabela("QuantidadeEntrada")) AndAlso drTabela("QuantidadeEntrada") <> 0 Then
            DadosEntradaData = drTabela("QuantidadeEntrada") & "|@|" & _
                               VB6.Format(drTabela("ValorEntrada") / drTabela("QuantidadeEntrada"), "00000000.0000") & "|@|"
        End If

        ' Localizar was told not to close, so the reader and command are closed here.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Deletes the row with the given five-part key. Returns True only if a row was removed; errors
    ''' show a message box and return False.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pTipoCombustivel As String, _
                            ByVal pNumeroNota As String, ByVal pOrdem As Short) As Boolean


        Excluir = False

        Try

            gSQL = "DELETE FROM " & cNomeTabela
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
            gSQL = gSQL & " AND [Numero da Nota] = " & PreparaTexto(pNumeroNota)
            gSQL = gSQL & " AND Ordem = " & pOrdem

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Counts the rows for one company and supplier, returning 0 when there are none.
    ''' </summary>
    Public Function ExisteNfFornecedor(ByVal pEmpresa As Short, ByVal pCodigoFornecedor As Short) As Short

        ExisteNfFornecedor = 0

        gSQL = "SELECT COUNT(1) AS Qtd"
        gSQL = gSQL & "  FROM " & cNomeTabela
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa.ToString
        gSQL = gSQL & "   AND [Codigo do Fornecedor] = " & pCodigoFornecedor.ToString

        ' With pLeRegistro False, Localizar only opens the reader and returns True; the Read below
        ' moves to the single row that COUNT returns.
        If Localizar(0, False, False, False) Then
            If drTabela.Read Then
                If Not IsDBNull(drTabela("Qtd")) Then
                    ExisteNfFornecedor = drTabela("Qtd")
                End If
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Inserts one row from all current field values; returns True when the insert affects a row,
    ''' and a database error shows a message box and returns False.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try

            gSQL = "INSERT INTO " & cNomeTabela & " ( Empresa, Data, [Tipo de Combustivel], [Numero da Nota], [Valor do Litro], "
            gSQL = gSQL & "Quantidade, [Valor da Entrada], [Codigo do Fornecedor], [Tipo de Transporte], Item, "
            gSQL = gSQL & "Modelo, Serie, [Chave de Acesso], [Numero do Tanque], [Forma de Pagamento], "
            gSQL = gSQL & "[Valor do Frete], Ordem, CST, CFOP, [Codigo do Produto], [Data da Emissao] ) VALUES ( "
            ' Mode 1 calls take the value first and the text that follows it. Each value is
            ' followed by ", " except the last, whose " )" closes the VALUES list. Adding a column
            ' needs a new name in the list above and a new call before the last one, in the same
            ' position.
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlTexto(1, mNumeroNota, ", ")
            sqlValor(1, mValorLitro, ", ")
            sqlValor(1, mQuantidade, ", ")
            sqlValor(1, mValorEntrada, ", ")
            sqlNumero(1, mCodigoFornecedor, ", ")
            sqlNumero(1, mTipoTransporte, ", ")
            sqlNumero(1, mItem, ", ")
            sqlTexto(1, mModelo, ", ")
            sqlTexto(1, mSerie, ", ")
            sqlTexto(1, mChaveAcesso, ", ")
            sqlNumero(1, mNumeroTanque.ToString, ", ")
            sqlTexto(1, mFormaPagamento, ", ")
            sqlValor(1, mValorFrete.ToString, ", ")
            sqlNumero(1, mOrdem.ToString, ", ")
            sqlTexto(1, mCST, ", ")
            sqlTexto(1, mCFOP, ", ")
            sqlNumero(1, mCodigoProduto.ToString, ", ")
            sqlData(1, mDataEmissao, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Finds the row just before the current one within the company in mEmpresa, using the loaded
    ''' fields as the position, and loads the row found into them. Returns False at the first row.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        LocalizarAnterior = False

        Dim wCondicao As String

        ' The nested condition compares the key column by column. A row comes earlier if its Data
        ' is earlier, or the Data is equal and the Tipo is lower, and so on down to Ordem.
        ' Example: current Tipo "B", Nota "20", Ordem 3 accepts a same-day row with Tipo "A", or
        ' Tipo "B" with Nota "10", or Nota "20" with Ordem 2. Numero da Nota is compared as text,
        ' so "9" sorts after "10".
        wCondicao = " WHERE Empresa = " & mEmpresa
        wCondicao = wCondicao & " AND (Data < " & PreparaData(mData) & " OR (Data = " & PreparaData(mData)
        wCondicao = wCondicao & " AND ([Tipo de Combustivel] < " & PreparaTexto(mTipoCombustivel) & " OR ([Tipo de Combustivel] = " & PreparaTexto(mTipoCombustivel)
        wCondicao = wCondicao & " AND ([Numero da Nota] < " & PreparaTexto(mNumeroNota) & " OR ([Numero da Nota] = " & PreparaTexto(mNumeroNota)
        wCondicao = wCondicao & " AND Ordem < " & mOrdem & "))))))"
        ' Descending order plus the Top 1 that Localizar adds picks the nearest earlier row; the
        ' six closing parentheses above balance the six opened in the condition.
        gSQL = PreparaSQL(wCondicao, "ORDER BY Empresa DESC, Data DESC, [Tipo de Combustivel] DESC, [Numero da Nota] DESC, Ordem DESC")
        LocalizarAnterior = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Loads the row with the exact five-part key into the fields; returns False when no such row
    ''' exists.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pTipoCombustivel As String, _
                                    ByVal pNumeroNota As String, ByVal pOrdem As Short) As Boolean

        LocalizarCodigo = False

        Dim Condicao As String

        Condicao = " WHERE Empresa = " & pEmpresa
        Condicao = Condicao & " AND Data = " & PreparaData(pData)
        Condicao = Condicao & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        Condicao = Condicao & " AND [Numero da Nota] = " & PreparaTexto(pNumeroNota)
        Condicao = Condicao & " AND Ordem = " & pOrdem
        gSQL = PreparaSQL(Condicao, "")
        LocalizarCodigo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Same lookup, keyed by Item in place of Ordem.
    ''' </summary>
    Public Function LocalizarCodigoOld(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pTipoCombustivel As String, _
                                       ByVal pNumeroNota As String, ByVal pItem As Short) As Boolean

        LocalizarCodigoOld = False

        Dim Condicao As String

        Condicao = " WHERE Empresa = " & pEmpresa
        Condicao = Condicao & " AND Data = " & PreparaData(pData)
        Condicao = Condicao & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        Condicao = Condicao & " AND [Numero da Nota] = " & PreparaTexto(pNumeroNota)
        Condicao = Condicao & " AND Item = " & pItem
        gSQL = PreparaSQL(Condicao, "")
        LocalizarCodigoOld = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Loads the first row whose Nome column equals the given text, through the same Localizar path
    ''' as the other lookups.
    ''' </summary>
    Public Function LocalizarNome(ByVal nNome As String) As Boolean

        LocalizarNome = False

        Dim wCondicao As String

        wCondicao = " WHERE Nome = " & PreparaTexto(nNome)
        gSQL = PreparaSQL(wCondicao, "")
        LocalizarNome = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Loads the lowest-keyed row of the company already in mEmpresa, so Empresa must be set first;
    ''' LocalizarUltimo instead takes the company as a parameter.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        LocalizarPrimeiro = False

        Dim wCondicao As String

        wCondicao = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(wCondicao, "ORDER BY Empresa ASC, Data ASC, [Tipo de Combustivel] ASC, [Numero da Nota] ASC, Ordem ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: strict greater-than comparisons over the same key order and an
    ''' ascending sort give the next row, or False after the last one.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        LocalizarProximo = False

        Dim wCondicao As String

        wCondicao = " WHERE Empresa = " & mEmpresa
        wCondicao = wCondicao & " AND (Data > " & PreparaData(mData) & " OR (Data = " & PreparaData(mData)
        wCondicao = wCondicao & " AND ([Tipo de Combustivel] > " & PreparaTexto(mTipoCombustivel) & " OR ([Tipo de Combustivel] = " & PreparaTexto(mTipoCombustivel)
        wCondicao = wCondicao & " AND ([Numero da Nota] > " & PreparaTexto(mNumeroNota) & " OR ([Numero da Nota] = " & PreparaTexto(mNumeroNota)
        wCondicao = wCondicao & " AND Ordem > " & mOrdem & "))))))"
        gSQL = PreparaSQL(wCondicao, "ORDER BY Empresa ASC, Data ASC, [Tipo de Combustivel] ASC, [Numero da Nota] ASC, Ordem ASC")
        LocalizarProximo = Localizar(1, True, True, True)

    End Function

    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean

        LocalizarUltimo = False

        Dim wCondicao As String

        wCondicao = " WHERE Empresa = " & nEmpresa
        gSQL = PreparaSQL(wCondicao, "ORDER BY Empresa DESC, Data DESC, [Tipo de Combustivel] DESC, [Numero da Nota] DESC, Ordem DESC")
        LocalizarUltimo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Loads the latest entry of one fuel type dated strictly before pData. Ties on the same day go
    ''' to the highest Numero da Nota, then the highest Ordem, and entries dated on pData itself are
    ''' excluded.
    ''' </summary>
    Public Function LocalizarUltimoCombustivel(ByVal pEmpresa As Short, ByVal pData As Date, _
                                               ByVal pTipoCombustivel As String) As Boolean

        LocalizarUltimoCombustivel = False

        Dim wCondicao As String

        wCondicao = " WHERE Empresa = " & pEmpresa
        wCondicao = wCondicao & " AND Data < " & PreparaData(pData)
        wCondicao = wCondicao & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        gSQL = PreparaSQL(wCondicao, "ORDER BY Empresa DESC, Data DESC, [Tipo de Combustivel] DESC, [Numero da Nota] DESC, Ordem DESC")
        LocalizarUltimoCombustivel = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Runs whatever SELECT is passed in and returns its rows in a DataSet table named after
    ''' cNomeTabela. On error a message box is shown and the result is Nothing, because MontaDS is
    ''' never assigned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, cNomeTabela)
            MontaDS = ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Sums Quantidade for a company over an inclusive date range. An empty fuel type leaves out
    ''' the type filter and totals all fuel types.
    ''' </summary>
    Public Function TotalQuantidade(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String, _
                                    ByVal pDataInicial As Date, ByVal pDataFinal As Date) As Decimal

        TotalQuantidade = 0

        gSQL = " SELECT SUM(Quantidade) AS Quantidade"
        gSQL = gSQL & "   FROM " & cNomeTabela
        gSQL = gSQL & "  WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "    AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & "    AND Data <= " & PreparaData(pDataFinal)
        If pTipoCombustivel <> "" Then
            gSQL = gSQL & "    AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        End If

        ' When nothing matches, SUM returns one row with null, so the result stays 0.
        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela("Quantidade")) Then
                TotalQuantidade = drTabela("Quantidade")
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Sets only Codigo do Produto on rows matched by the Item-based key and leaves every other
    ''' column unchanged; returns True when a row changed.
    ''' </summary>
    Public Function zzConversaoDefineCodigoProduto(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pTipoCombustivel As String, _
                                                   ByVal pNumeroNota As String, ByVal pItem As Short, _
                                                   ByVal pCodigoProduto As Short) As Boolean

        zzConversaoDefineCodigoProduto = False

        Try
            gSQL = "UPDATE " & cNomeTabela & " SET "
            sqlNumero(2, "[Codigo do Produto] = ", pCodigoProduto.ToString)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
            gSQL = gSQL & " AND [Numero da Nota] = " & PreparaTexto(pNumeroNota)
            gSQL = gSQL & " AND Item = " & pItem

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                zzConversaoDefineCodigoProduto = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: zzConversaoDefineCodigoProduto", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same as zzConversaoDefineCodigoProduto, but writes Ordem. After it runs, the row can be
    ''' found by LocalizarCodigo using the new Ordem value.
    ''' </summary>
    Public Function zzConversaoDefineOrdem(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pTipoCombustivel As String, _
                                           ByVal pNumeroNota As String, ByVal pItem As Short, _
                                           ByVal pOrdem As Short) As Boolean

        zzConversaoDefineOrdem = False

        Try
            gSQL = "UPDATE " & cNomeTabela & " SET "
            sqlNumero(2, "Ordem = ", pOrdem.ToString)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
            gSQL = gSQL & " AND [Numero da Nota] = " & PreparaTexto(pNumeroNota)
            gSQL = gSQL & " AND Item = " & pItem

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                zzConversaoDefineOrdem = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: zzConversaoDefineOrdem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Copies the reader's current row into the properties by column name, so these names must
    ''' match the SELECT list in PreparaSQL. Only Data da Emissao is checked for null; the other
    ''' columns are converted directly under Option Strict Off.
    ''' </summary>
    Private Sub AtribuiValor()

        Empresa = drTabela("Empresa")
        Data = drTabela("Data")
        TipoCombustivel = drTabela("Tipo de Combustivel")
        NumeroNota = drTabela("Numero da Nota")
        ValorLitro = drTabela("Valor do Litro")
        Quantidade = drTabela("Quantidade")
        ValorEntrada = drTabela("Valor da Entrada")
        CodigoFornecedor = drTabela("Codigo do Fornecedor")
        TipoTransporte = drTabela("Tipo de Transporte")
        Item = drTabela("Item")
        Modelo = drTabela("Modelo")
        Serie = drTabela("Serie")
        ChaveAcesso = drTabela("Chave de Acesso")
        NumeroTanque = drTabela("Numero do Tanque")
        FormaPagamento = drTabela("Forma de Pagamento")
        ValorFrete = drTabela("Valor do Frete")
        Ordem = drTabela("Ordem")
        CST = drTabela("CST")
        CFOP = drTabela("CFOP")
        CodigoProduto = drTabela("Codigo do Produto")
        ' A null emission date becomes the string "00:00:00", which converts to a Date holding
        ' only midnight, the same value as an unset Date.
        If IsDBNull(drTabela("Data da Emissao")) Then
            DataEmissao = "00:00:00"
        Else
            DataEmissao = drTabela("Data da Emissao")
        End If

    End Sub

    ''' <summary>
    ''' Runs gSQL and reports whether it produced a row. A pQtdRegistro above 0 limits the result
    ''' with Top; pLeRegistro reads the first row, pAtribuiValor loads it into the fields, and
    ''' pFecha closes the reader and command afterwards. With pLeRegistro False it returns True as
    ''' soon as the query runs, and errors show a message box.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, _
                               ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean


        Dim wTotalTamanho As Short

        Localizar = False

        wTotalTamanho = Len(gSQL)

        ' Inserts " Top n" after the first six characters, so gSQL must begin exactly with
        ' "SELECT". Example: "SELECT Empresa, ..." with 1 becomes "SELECT Top 1 Empresa, ...".
        ' PreparaSQL output always starts that way.
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, wTotalTamanho - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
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
            ' With pFecha False the reader stays open for the caller, which closes it and disposes
            ' cmd once it has read the values.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try


    End Function

    ''' <summary>
    ''' Builds the full SELECT with the fixed 21-column list, followed by the condition and the
    ''' ORDER BY text. Trim drops the trailing space when pTipoOrdem is empty, and the text starts
    ''' with "SELECT" as Localizar expects.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, Data, [Tipo de Combustivel], [Numero da Nota], [Valor do Litro], Quantidade, [Valor da Entrada], [Codigo do Fornecedor], [Tipo de Transporte], Item, Modelo, Serie, [Chave de Acesso], [Numero do Tanque], [Forma de Pagamento], [Valor do Frete], Ordem, CST, CFOP, [Codigo do Produto], [Data da Emissao] FROM " & cNomeTabela & " " & pCondicao & " " & pTipoOrdem)

    End Function

End Class
