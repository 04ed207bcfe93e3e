Option Strict Off
Option Explicit On

Imports System.Data.OleDb
''' <summary>
''' Keeps one purchase-order row in private fields and moves it between those fields and the
''' database over the shared connection gConn. Each lookup builds a WHERE and ORDER BY, has
''' PreparaSQL wrap them in the full SELECT kept in the shared string gSQL, and calls Localizar,
''' whose AtualizaRecordset adds a TOP clause, opens drTabela and reads the first row; AtribuiValor
''' copies that row into the properties before the reader is closed. Incluir, Alterar and Excluir
''' write through INSERT, UPDATE or DELETE keyed on Empresa and Numero. The previous, next, first
''' and next-number searches read the current mEmpresa and mNumero, so load or set them first.
''' </summary>
Public Class cOrdemCompra


#Region "Variaveis Locais"

    ''' <summary>
    ''' Column values of the current row. AtribuiValor fills them from drTabela, and Incluir and
    ''' Alterar read them directly to build their SQL. Empresa and Numero together are the key that
    ''' LocalizarCodigo, Alterar and Excluir match on.
    ''' </summary>
    Private mEmpresa As Short
    Private mNumero, mCodigoProduto As Integer
    ''' <summary>
    ''' The six due dates, like Data, get a null check in AtribuiValor, so a null column leaves the
    ''' field at a midnight-only Date instead of failing the conversion.
    ''' </summary>
    Private mData, mDataVencimento1 As Date
    Private mDataVencimento2, mDataVencimento3, mDataVencimento4 As Date
    Private mDataVencimento5, mDataVencimento6 As Date
    Private mCodigoFornecedor As Short
    Private mNomeFornecedor, mNomeProduto, mUnidade As String
    Private mQuantidade, mValorCompra, mValorUnitario As Decimal
    Private mNumeroNota, mEmbalagem As String
    Private mValorFreteUnitario, mValorFreteTotal As Decimal
    Private mComprador, mObservacao As String
    Private mValorCheque As Decimal
    Private mNumeroCheque As String
    Private mBancoCheque As Short
    Private mAgenciaCheque, mContaCheque As String
    Private mValoremDinheiro, mValorDuplicata As Decimal
    Private mNumeroDuplicata As String
    Private mDiasAtrazo As Short
    Private mJuros, mTaxas As Decimal
    Private mObservacaoLiberacaoPagamento As String

#End Region


#Region "Tabela da OrdemCompra"

    ''' <summary>
    ''' Used only by MontaDS, which replaces it on each call.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared reader: AtualizaRecordset opens it, AtribuiValor and ProximoNumero read its current
    ''' row, and the calling lookup closes it afterwards, so it stays open across those steps.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Command most recently built by any method; each method assigns a new one and disposes it
    ''' before returning, so it is not meant to outlive a single call.
    ''' </summary>
    Private cmd As OleDbCommand

#End Region


#Region "Definição das propriedades"

	''' <summary>
	''' Every property below only reads or writes its matching field; the lookups fill them through
	''' AtribuiValor, while Incluir and Alterar read the fields rather than the properties.
	''' </summary>
	Public Property Empresa() As Short
		Get
			Empresa = mEmpresa
		End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
	End Property

    Public Property Numero() As Integer
        Get
            Numero = mNumero
        End Get
        Set(ByVal Value As Integer)
            mNumero = Value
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

    Public Property CodigoFornecedor() As Short
        Get
            CodigoFornecedor = mCodigoFornecedor
        End Get
        Set(ByVal Value As Short)
            mCodigoFornecedor = Value
        End Set
    End Property

    Public Property NomeFornecedor() As String
        Get
            NomeFornecedor = mNomeFornecedor
        End Get
        Set(ByVal Value As String)
            mNomeFornecedor = Value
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

    Public Property NomeProduto() As String
        Get
            NomeProduto = mNomeProduto
        End Get
        Set(ByVal Value As String)
            mNomeProduto = Value
        End Set
    End Property

    Public Property Unidade() As String
        Get
            Unidade = mUnidade
        End Get
        Set(ByVal Value As String)
            mUnidade = Value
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

    Public Property ValorCompra() As Decimal
        Get
            ValorCompra = mValorCompra
        End Get
        Set(ByVal Value As Decimal)
            mValorCompra = Value
        End Set
    End Property

    Public Property ValorUnitario() As Decimal
        Get
            ValorUnitario = mValorUnitario
        End Get
        Set(ByVal Value As Decimal)
            mValorUnitario = Value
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

    Public Property Embalagem() As String
        Get
            Embalagem = mEmbalagem
        End Get
        Set(ByVal Value As String)
            mEmbalagem = Value
        End Set
    End Property

    Public Property ValorFreteUnitario() As Decimal
        Get
            ValorFreteUnitario = mValorFreteUnitario
        End Get
        Set(ByVal Value As Decimal)
            mValorFreteUnitario = Value
        End Set
    End Property

    Public Property ValorFreteTotal() As Decimal
        Get
            ValorFreteTotal = mValorFreteTotal
        End Get
        Set(ByVal Value As Decimal)
            mValorFreteTotal = Value
        End Set
    End Property

    Public Property Comprador() As String
        Get
            Comprador = mComprador
        End Get
        Set(ByVal Value As String)
            mComprador = Value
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

    Public Property ValorCheque() As Decimal
        Get
            ValorCheque = mValorCheque
        End Get
        Set(ByVal Value As Decimal)
            mValorCheque = Value
        End Set
    End Property

    Public Property NumeroCheque() As String
        Get
            NumeroCheque = mNumeroCheque
        End Get
        Set(ByVal Value As String)
            mNumeroCheque = Value
        End Set
    End Property

    Public Property BancoCheque() As Short
        Get
            BancoCheque = mBancoCheque
        End Get
        Set(ByVal Value As Short)
            mBancoCheque = Value
        End Set
    End Property

    Public Property AgenciaCheque() As String
        Get
            AgenciaCheque = mAgenciaCheque
        End Get
        Set(ByVal Value As String)
            mAgenciaCheque = Value
        End Set
    End Property

    Public Property ContaCheque() As String
        Get
            ContaCheque = mContaCheque
        End Get
        Set(ByVal Value As String)
            mContaCheque = Value
        End Set
    End Property

    Public Property ValoremDinheiro() As Decimal
        Get
            ValoremDinheiro = mValoremDinheiro
        End Get
        Set(ByVal Value As Decimal)
            mValoremDinheiro = Value
        End Set
    End Property

    Public Property ValorDuplicata() As Decimal
        Get
            ValorDuplicata = mValorDuplicata
        End Get
        Set(ByVal Value As Decimal)
            mValorDuplicata = Value
        End Set
    End Property

    Public Property NumeroDuplicata() As String
        Get
            NumeroDuplicata = mNumeroDuplicata
        End Get
        Set(ByVal Value As String)
            mNumeroDuplicata = Value
        End Set
    End Property

    Public Property DataVencimento1() As Date
        Get
            DataVencimento1 = mDataVencimento1
        End Get
        Set(ByVal Value As Date)
            mDataVencimento1 = Value
        End Set
    End Property

    Public Property DataVencimento2() As Date
        Get
            DataVencimento2 = mDataVencimento2
        End Get
        Set(ByVal Value As Date)
            mDataVencimento2 = Value
        End Set
    End Property

    Public Property DataVencimento3() As Date
        Get
            DataVencimento3 = mDataVencimento3
        End Get
        Set(ByVal Value As Date)
            mDataVencimento3 = Value
        End Set
    End Property

    Public Property DataVencimento4() As Date
        Get
            DataVencimento4 = mDataVencimento4
        End Get
        Set(ByVal Value As Date)
            mDataVencimento4 = Value
        End Set
    End Property

    Public Property DataVencimento5() As Date
        Get
            DataVencimento5 = mDataVencimento5
        End Get
        Set(ByVal Value As Date)
            mDataVencimento5 = Value
        End Set
    End Property

    Public Property DataVencimento6() As Date
        Get
            DataVencimento6 = mDataVencimento6
        End Get
        Set(ByVal Value As Date)
            mDataVencimento6 = Value
        End Set
    End Property

    Public Property DiasAtrazo() As Short
        Get
            DiasAtrazo = mDiasAtrazo
        End Get
        Set(ByVal Value As Short)
            mDiasAtrazo = Value
        End Set
    End Property

    Public Property Juros() As Decimal
        Get
            Juros = mJuros
        End Get
        Set(ByVal Value As Decimal)
            mJuros = Value
        End Set
    End Property

    Public Property Taxas() As Decimal
        Get
            Taxas = mTaxas
        End Get
        Set(ByVal Value As Decimal)
            mTaxas = Value
        End Set
    End Property

    Public Property ObservacaoLiberacaoPagamento() As String
        Get
            ObservacaoLiberacaoPagamento = mObservacaoLiberacaoPagamento
        End Get
        Set(ByVal Value As String)
            mObservacaoLiberacaoPagamento = Value
        End Set
    End Property

#End Region


#Region "Definição dos métodos"

    ''' <summary>
    ''' Loads the order with the given company and number into the fields and returns True. On no
    ''' match it returns False and leaves the fields as they were. The key comes from the
    ''' parameters, not from the current fields.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, _
                                    ByVal pNumero As Integer) As Boolean

        Dim vCondicao As String

        LocalizarCodigo = False

        'Prepara a tabela
        vCondicao = " WHERE Empresa = " & pEmpresa
        vCondicao = vCondicao & " AND Numero = " & pNumero

        gSQL = PreparaSQL(vCondicao, "")

        'Localiza os dados
        If Localizar(1, True) Then
            LocalizarCodigo = True
            ' AtribuiValor must run here, while drTabela is still open on the row that Localizar
            ' read.
            AtribuiValor()
        End If

        ' drTabela can be Nothing if no reader was ever opened; cmd is the command built in
        ' AtualizaRecordset.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Steps to the order just below the current mNumero in the same company: the condition keeps
    ''' smaller numbers, and the descending sort plus TOP 1 picks the largest of them. Example: with
    ''' orders 3, 7 and 9 and current number 9, it loads 7; at 3 it finds nothing, returns False and
    ''' the fields stay on 3.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim vCondicao As String

        LocalizarAnterior = False

        'Prepara a tabela
        vCondicao = " WHERE Empresa = " & mEmpresa
        vCondicao = vCondicao & " AND Numero < " & mNumero

        gSQL = PreparaSQL(vCondicao, "ORDER BY Numero DESC")

        'Localiza os dados
        If Localizar(1, True) Then
            LocalizarAnterior = True
            AtribuiValor()
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the lowest-numbered order of the current company, using only mEmpresa; returns False
    ''' when the company has no orders.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim vCondicao As String

        LocalizarPrimeiro = False


        'Prepara a tabela
        vCondicao = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(vCondicao, "ORDER BY Numero ASC")

        'Localiza os dados
        If Localizar(1, True) Then
            LocalizarPrimeiro = True
            AtribuiValor()
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: keeps numbers above mNumero and sorts ascending so TOP 1 gives
    ''' the next one up. With orders 3, 7 and 9 and current number 3 it loads 7; at 9 it returns
    ''' False and nothing changes.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim vCondicao As String

        LocalizarProximo = False

        'Prepara a tabela
        vCondicao = " WHERE Empresa = " & mEmpresa
        vCondicao = vCondicao & " AND Numero > " & mNumero
        gSQL = PreparaSQL(vCondicao, "ORDER BY Numero ASC")

        'Localiza os dados
        If Localizar(1, True) Then
            LocalizarProximo = True
            AtribuiValor()
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the highest-numbered order of the given company. Unlike the previous, next and first
    ''' searches, it takes the company as a parameter, so it works before any record has been
    ''' loaded.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean

        Dim vCondicao As String

        LocalizarUltimo = False

        'Prepara a tabela
        vCondicao = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(vCondicao, "ORDER BY Numero DESC")

        'Localiza os dados
        If Localizar(1, True) Then
            LocalizarUltimo = True
            AtribuiValor()
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Inserts the current fields as a new row and returns True when the database reports at least
    ''' one affected row. It does not choose the number itself; call ProximoNumero and set Numero
    ''' first when a fresh key is needed. Any exception is shown in a message box and the method
    ''' returns False.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try

        ' The column list must stay in the same order as the value calls below, since INSERT pairs
        ' columns and values by position.
        gSQL = "INSERT INTO OrdemCompra ( Empresa, Numero, Data, " & _
               "[Codigo do Fornecedor], [Nome do Fornecedor], " & _
               "[Codigo do Produto], [Nome do Produto], " & _
               "Unidade, Quantidade, [Valor da Compra], " & _
               "[Valor Unitario], [Numero Nota], " & _
               "Embalagem, [Valor do Frete Unitario], " & _
               "[Valor do Frete Total], Comprador, " & _
               "Observacao, [Valor do Cheque], " & _
               "[Numero do Cheque], [Banco do Cheque], " & _
               "[Agencia do Cheque], [Conta do Cheque], " & _
               "[Valor em Dinheiro], [Valor da Duplicata], " & _
               "[Numero da Duplicata], " & _
               "[Data do Vencimento 1], " & _
               "[Data do Vencimento 2], " & _
               "[Data do Vencimento 3], " & _
               "[Data do Vencimento 4], " & _
               "[Data do Vencimento 5], " & _
               "[Data do Vencimento 6], " & _
               "[Dias de Atrazo], Juros, " & _
               "Taxas, [Observacao Liberacao Pagamento] ) VALUES ( "
        ' Each helper call passes mode 1, the value, and the text that follows it; every value but
        ' the last is followed by a comma, and the last passes the closing parenthesis.
        sqlNumero(1, mEmpresa, ", ")
        sqlNumero(1, mNumero, ", ")
        sqlData(1, mData, ", ")
        sqlNumero(1, mCodigoFornecedor, ", ")
        sqlTexto(1, mNomeFornecedor, ", ")
        sqlNumero(1, mCodigoProduto, ", ")
        sqlTexto(1, mNomeProduto, ", ")
        sqlTexto(1, mUnidade, ", ")
        sqlValor(1, mQuantidade, ", ")
        sqlValor(1, mValorCompra, ", ")
        sqlValor(1, mValorUnitario, ", ")
        sqlTexto(1, mNumeroNota, ", ")
        sqlTexto(1, mEmbalagem, ", ")
        sqlValor(1, mValorFreteUnitario, ", ")
        sqlValor(1, mValorFreteTotal, ", ")
        sqlTexto(1, mComprador, ", ")
        sqlTexto(1, mObservacao, ", ")
        sqlValor(1, mValorCheque, ", ")
        sqlTexto(1, mNumeroCheque, ", ")
        sqlNumero(1, mBancoCheque, ", ")
        sqlTexto(1, mAgenciaCheque, ", ")
        sqlTexto(1, mContaCheque, ", ")
        sqlValor(1, mValoremDinheiro, ", ")
        sqlValor(1, mValorDuplicata, ", ")
        sqlTexto(1, mNumeroDuplicata, ", ")
        sqlData(1, mDataVencimento1, ", ")
        sqlData(1, mDataVencimento2, ", ")
        sqlData(1, mDataVencimento3, ", ")
        sqlData(1, mDataVencimento4, ", ")
        sqlData(1, mDataVencimento5, ", ")
        sqlData(1, mDataVencimento6, ", ")
        sqlNumero(1, mDiasAtrazo, ", ")
        sqlValor(1, mJuros, ", ")
        sqlValor(1, mTaxas, ", ")
        sqlTexto(1, mObservacaoLiberacaoPagamento, " )")

        ' ExecuteNonQuery returns the number of rows inserted, which decides the result.
        cmd = New OleDbCommand(gSQL, gConn)
        If cmd.ExecuteNonQuery > 0 Then
            Incluir = True
        End If

		Catch
			MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try

	End Function

	''' <summary>
	''' Overwrites the row found by pEmpresa and pNumero with every current field, including Empresa
	''' and Numero themselves, so the key can change. Example: Alterar(1, 10) with mNumero = 12
	''' moves order 10 to number 12. Returns True when at least one row was updated; errors are
	''' shown and return False.
	''' </summary>
	Public Function Alterar(ByVal pEmpresa As Short, _
                            ByVal pNumero As Integer) As Boolean

        Alterar = False

        Try

        gSQL = "UPDATE OrdemCompra SET "
        ' Mode 2 passes the column prefix before the value. Only this first prefix lacks the
        ' leading comma, so any reordering must keep that.
        sqlNumero(2, "Empresa = ", mEmpresa)
        sqlNumero(2, ", Numero = ", mNumero)
        sqlData(2, ", Data = ", mData)
        sqlNumero(2, ", [Codigo do Fornecedor] = ", mCodigoFornecedor)
        sqlTexto(2, ", [Nome do Fornecedor] = ", mNomeFornecedor)
        sqlNumero(2, ", [Codigo do Produto] = ", mCodigoProduto)
        sqlTexto(2, ", [Nome do Produto] = ", mNomeProduto)
        sqlTexto(2, ", Unidade = ", mUnidade)
        sqlValor(2, ", Quantidade = ", mQuantidade)
        sqlValor(2, ", [Valor da Compra] = ", mValorCompra)
        sqlValor(2, ", [Valor Unitario] = ", mValorUnitario)
        sqlTexto(2, ", [Numero Nota] = ", mNumeroNota)
        sqlTexto(2, ", Embalagem = ", mEmbalagem)
        sqlValor(2, ", [Valor do Frete Unitario] = ", mValorFreteUnitario)
        sqlValor(2, ", [Valor do Frete Total] = ", mValorFreteTotal)
        sqlTexto(2, ", Comprador = ", mComprador)
        sqlTexto(2, ", Observacao = ", mObservacao)
        sqlValor(2, ", [Valor do Cheque] = ", mValorCheque)
        sqlTexto(2, ", [Numero do Cheque] = ", mNumeroCheque)
        sqlNumero(2, ", [Banco do Cheque] = ", mBancoCheque)
        sqlTexto(2, ", [Agencia do Cheque] = ", mAgenciaCheque)
        sqlTexto(2, ", [Conta do Cheque] = ", mContaCheque)
        sqlValor(2, ", [Valor em Dinheiro] = ", mValoremDinheiro)
        sqlValor(2, ", [Valor da Duplicata] = ", mValorDuplicata)
        sqlTexto(2, ", [Numero da Duplicata] = ", mNumeroDuplicata)
        sqlData(2, ", [Data do Vencimento 1] = ", mDataVencimento1)
        sqlData(2, ", [Data do Vencimento 2] = ", mDataVencimento2)
        sqlData(2, ", [Data do Vencimento 3] = ", mDataVencimento3)
        sqlData(2, ", [Data do Vencimento 4] = ", mDataVencimento4)
        sqlData(2, ", [Data do Vencimento 5] = ", mDataVencimento5)
        sqlData(2, ", [Data do Vencimento 6] = ", mDataVencimento6)
        sqlNumero(2, ", [Dias de Atrazo] = ", mDiasAtrazo)
        sqlValor(2, ", Juros = ", mJuros)
        sqlValor(2, ", Taxas = ", mTaxas)
        sqlTexto(2, ", [Observacao Liberacao Pagamento] = ", mObservacaoLiberacaoPagamento)

        'Atualiza os dados
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        ' The WHERE uses the parameters, not the fields, so it still matches the stored row after
        ' the key fields were edited.
        gSQL = gSQL & " AND Numero = " & pNumero

        cmd = New OleDbCommand(gSQL, gConn)
        If cmd.ExecuteNonQuery > 0 Then
            Alterar = True
        End If

		Catch
			MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try

	End Function

	''' <summary>
	''' Deletes the order with the given key and returns True if a row was removed. It returns False
	''' both when no row matched and when an error was shown. The in-memory fields are not cleared.
	''' </summary>
	Public Function Excluir(ByVal pEmpresa As Short, _
                            ByVal pNumero As Integer) As Boolean

        Excluir = False

        Try

        gSQL = "DELETE FROM OrdemCompra"

        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & " AND Numero = " & pNumero

        cmd = New OleDbCommand(gSQL, gConn)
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
    ''' Returns the highest Numero of the current company plus one, or 1 when the company has no
    ''' orders. Example: with orders 5 and 41 in company 2, the descending sort and TOP 1 read 41
    ''' and the result is 42. The fields are not changed, since AtribuiValor is not called.
    ''' </summary>
    Public Function ProximoNumero() As Integer

        Dim vCondicao As String

        ProximoNumero = 1

        'Prepara a tabela
        vCondicao = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(vCondicao, "ORDER BY Numero DESC")

        'Localiza os dados
        If Localizar(1, True) Then
            ' Read before drTabela is closed below; Option Strict Off lets the late-bound column
            ' value be added to 1 and converted to Integer.
            ProximoNumero = drTabela.Item("Numero") + 1
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

	''' <summary>
	''' Runs whatever query is passed in and returns its rows in a new DataSet under the table name
	''' OrdemCompra, without touching gSQL. On an error it shows the message and returns Nothing,
	''' because the result is assigned only after Fill succeeds.
	''' </summary>
	Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As New DataSet

        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "OrdemCompra")
            MontaDS = ds

		Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
		End Try

	End Function

    ''' <summary>
    ''' Builds the SELECT for exactly the columns that AtribuiValor reads, followed by the condition
    ''' and the sort. Trim drops the trailing space left when pTipoOrdem is empty, as in
    ''' LocalizarCodigo. The result must start with SELECT, because AtualizaRecordset inserts its
    ''' TOP clause after the first six characters.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, _
                                ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, Numero, Data, " & _
                          "[Codigo do Fornecedor], [Nome do Fornecedor], " & _
                          "[Codigo do Produto], [Nome do Produto], " & _
                          "Unidade, Quantidade, [Valor da Compra], " & _
                          "[Valor Unitario], [Numero Nota], " & _
                          "Embalagem, [Valor do Frete Unitario], " & _
                          "[Valor do Frete Total], Comprador, " & _
                          "Observacao, [Valor do Cheque], " & _
                          "[Numero do Cheque], [Banco do Cheque], " & _
                          "[Agencia do Cheque], [Conta do Cheque], " & _
                          "[Valor em Dinheiro], [Valor da Duplicata], " & _
                          "[Numero da Duplicata], " & _
                          "[Data do Vencimento 1], " & _
                          "[Data do Vencimento 2], " & _
                          "[Data do Vencimento 3], " & _
                          "[Data do Vencimento 4], " & _
                          "[Data do Vencimento 5], " & _
                          "[Data do Vencimento 6], " & _
                          "[Dias de Atrazo], Juros, " & _
                          "Taxas, [Observacao Liberacao Pagamento] " & _
                          "FROM OrdemCompra " & pCondicao & " " & pTipoOrdem)

    End Function

    ''' <summary>
    ''' Runs gSQL as a reader. When xLeRegistro is True it moves to the first row and returns
    ''' whether one existed; when False it returns True without reading, leaving the reader before
    ''' its first row. It rewrites gSQL itself, so the added TOP remains in gSQL after the call.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, _
                                       ByVal xLeRegistro As Boolean) As Boolean

        Dim vTamanho As Short

        AtualizaRecordset = False

        vTamanho = Len(gSQL)

        ' A row count above zero is spliced in after the first six characters. Example: "SELECT
        ' Empresa, ..." with 1 becomes "SELECT Top 1 Empresa, ...", since Mid(gSQL, 7, vTamanho -
        ' 6) takes everything from the space after SELECT. A count of zero or less leaves the
        ' query unlimited.
        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & xQtdRegistro & _
                   Mid(gSQL, 7, vTamanho - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If xLeRegistro Then
                If drTabela.Read = True Then
                    AtualizaRecordset = True
                End If
            Else
                AtualizaRecordset = True
            End If

        Catch
            ' On failure the message is shown and the result stays False, so callers treat it the
            ' same as finding no row.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Copies the current row of drTabela into the properties; a row must already have been read
    ''' and the reader must still be open. Only Data and the six due dates are checked for DBNull;
    ''' the other columns are converted directly, so they must hold values.
    ''' </summary>
    Private Sub AtribuiValor()

        Empresa = drTabela.Item("Empresa")
        Numero = drTabela.Item("Numero")
        ' A null date gets the string "00:00:00", which Option Strict Off converts to a Date
        ' holding only midnight, so the property never receives DBNull.
        If IsDBNull(drTabela.Item("Data")) Then
            Data = "00:00:00"
        Else
            Data = drTabela.Item("Data")
        End If
        CodigoFornecedor = drTabela.Item("Codigo do Fornecedor")
        NomeFornecedor = drTabela.Item("Nome do Fornecedor")
        CodigoProduto = drTabela.Item("Codigo do Produto")
        NomeProduto = drTabela.Item("Nome do Produto")
        Unidade = drTabela.Item("Unidade")
        Quantidade = drTabela.Item("Quantidade")
        ValorCompra = drTabela.Item("Valor da Compra")
        ValorUnitario = drTabela.Item("Valor Unitario")
        NumeroNota = drTabela.Item("Numero Nota")
        Embalagem = drTabela.Item("Embalagem")
        ValorFreteUnitario = drTabela.Item("Valor do Frete Unitario")
        ValorFreteTotal = drTabela.Item("Valor do Frete Total")
        Comprador = drTabela.Item("Comprador")
        Observacao = drTabela.Item("Observacao")
        ValorCheque = drTabela.Item("Valor do Cheque")
        NumeroCheque = drTabela.Item("Numero do Cheque")
        BancoCheque = drTabela.Item("Banco do Cheque")
        AgenciaCheque = drTabela.Item("Agencia do Cheque")
        ContaCheque = drTabela.Item("Conta do Cheque")
        ValoremDinheiro = drTabela.Item("Valor em Dinheiro")
        ValorDuplicata = drTabela.Item("Valor da Duplicata")
        NumeroDuplicata = drTabela.Item("Numero da Duplicata")

        If IsDBNull(drTabela.Item("Data do Vencimento 1")) Then
            DataVencimento1 = "00:00:00"
        Else
            DataVencimento1 = drTabela.Item("Data do Vencimento 1")
        End If

        If IsDBNull(drTabela.Item("Data do Vencimento 2")) Then
            DataVencimento2 = "00:00:00"
        Else
            DataVencimento2 = drTabela.Item("Data do Vencimento 2")
        End If

        If IsDBNull(drTabela.Item("Data do Vencimento 3")) Then
            DataVencimento3 = "00:00:00"
        Else
            DataVencimento3 = drTabela.Item("Data do Vencimento 3")
        End If

        If IsDBNull(drTabela.Item("Data do Vencimento 4")) Then
            DataVencimento4 = "00:00:00"
        Else
            DataVencimento4 = drTabela.Item("Data do Vencimento 4")
        End If

        If IsDBNull(drTabela.Item("Data do Vencimento 5")) Then
            DataVencimento5 = "00:00:00"
        Else
            DataVencimento5 = drTabela.Item("Data do Vencimento 5")
        End If

        If IsDBNull(drTabela.Item("Data do Vencimento 6")) Then
            DataVencimento6 = "00:00:00"
        Else
            DataVencimento6 = drTabela.Item("Data do Vencimento 6")
        End If

        DiasAtrazo = drTabela.Item("Dias de Atrazo")
        Juros = drTabela.Item("Juros")
        Taxas = drTabela.Item("Taxas")
        ObservacaoLiberacaoPagamento = drTabela.Item("Observacao Liberacao Pagamento")

    End Sub

    ''' <summary>
    ''' Wrapper that returns AtualizaRecordset's result. Every caller in this class passes one row
    ''' and a read, so True means drTabela sits on a row ready for AtribuiValor or ProximoNumero.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short, _
                               ByVal xLeRegistro As Boolean) As Boolean

        Localizar = False

        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
            Localizar = True
        End If

    End Function

#End Region

End Class
