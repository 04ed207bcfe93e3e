Imports System.Windows.Forms

''' <summary>
''' Holds one row of Movimento_Venda_Conveniencia in private fields and moves it to and from the
''' database. A row is identified by Empresa, Numero do Cupom, Data, Ilha, Origem da Venda and Ordem
''' together. Navigation walks the rows of one Empresa in Ilha, Origem da Venda, Numero do Cupom,
''' Data, Ordem order.
''' </summary>
Public Class cMovimentoVendaConveniencia

	''' <summary>
	''' Each field backs one public property and one table column. Alterar and Incluir write these
	''' values to the table, and AtribuiValor fills them from the current reader row.
	''' </summary>
	Private mEmpresa As Short
	Private mNumeroCupom As Integer
	Private mData As Date
	Private mDataCupom As Date
	Private mOrdem As Short
	Private mHora As Date
	Private mPeriodo As String
	Private mTipoMovimento As String
	Private mCodigoProduto As Integer
	Private mValorUnitario As Decimal
	Private mQuantidade As Decimal
	Private mValorTotal As Decimal
	Private mFormaPagamento As Short
	Private mValorRecebido As Decimal
	Private mCupomCancelado As Boolean
	Private mItemCancelado As Boolean
	Private mOperador As Short
	Private mCodigoAliquota As Short
	Private mValorDesconto As Decimal
	Private mNumeroJustificativa As Integer
	Private mCodigoCliente As Integer
	Private mCodigoGrupo As Short
	Private mOrigemVenda As String
	''' <summary>
	''' Together with Empresa, NumeroCupom, Data, OrigemVenda and Ordem, this forms the key that
	''' Alterar, Excluir and LocalizarCodigo match on, and it leads the sort key the navigation
	''' methods compare against.
	''' </summary>
	Private mIlha As Short
	Private mPrecoCusto As Decimal

	''' <summary>
	''' Only MontaDS sets this; it keeps the adapter that filled the last DataSet.
	''' </summary>
	Private daTabela As OleDb.OleDbDataAdapter
	''' <summary>
	''' AtualizaRecordset opens this reader and leaves it on the first row so AtribuiValor can read
	''' it; each public lookup closes it afterwards.
	''' </summary>
	Private drTabela As OleDb.OleDbDataReader
	''' <summary>
	''' Every query method shares this command, replacing it with a new one and disposing it before
	''' returning.
	''' </summary>
	Private cmd As OleDb.OleDbCommand

	Public Property Empresa() As Short
		Get
			Empresa = mEmpresa
		End Get
		Set(ByVal Value As Short)
			mEmpresa = Value
		End Set
	End Property

	Public Property NumeroCupom() As Integer
		Get
			NumeroCupom = mNumeroCupom
		End Get
		Set(ByVal Value As Integer)
			mNumeroCupom = Value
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

	Public Property DataCupom() As Date
		Get
			DataCupom = mDataCupom
		End Get
		Set(ByVal Value As Date)
			mDataCupom = Value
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

	Public Property Hora() As Date
		Get
			Hora = mHora
		End Get
		Set(ByVal Value As Date)
			mHora = Value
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

	Public Property TipoMovimento() As String
		Get
			TipoMovimento = mTipoMovimento
		End Get
		Set(ByVal Value As String)
			mTipoMovimento = Value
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

	Public Property ValorUnitario() As Decimal
		Get
			ValorUnitario = mValorUnitario
		End Get
		Set(ByVal Value As Decimal)
			mValorUnitario = Value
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

	Public Property ValorTotal() As Decimal
		Get
			ValorTotal = mValorTotal
		End Get
		Set(ByVal Value As Decimal)
			mValorTotal = Value
		End Set
	End Property

	Public Property FormaPagamento() As Short
		Get
			FormaPagamento = mFormaPagamento
		End Get
		Set(ByVal Value As Short)
			mFormaPagamento = Value
		End Set
	End Property

	Public Property ValorRecebido() As Decimal
		Get
			ValorRecebido = mValorRecebido
		End Get
		Set(ByVal Value As Decimal)
			mValorRecebido = Value
		End Set
	End Property

	Public Property CupomCancelado() As Boolean
		Get
			CupomCancelado = mCupomCancelado
		End Get
		Set(ByVal Value As Boolean)
			mCupomCancelado = Value
		End Set
	End Property

	Public Property ItemCancelado() As Boolean
		Get
			ItemCancelado = mItemCancelado
		End Get
		Set(ByVal Value As Boolean)
			mItemCancelado = Value
		End Set
	End Property

	Public Property Operador() As Short
		Get
			Operador = mOperador
		End Get
		Set(ByVal Value As Short)
			mOperador = Value
		End Set
	End Property

	Public Property CodigoAliquota() As Short
		Get
			CodigoAliquota = mCodigoAliquota
		End Get
		Set(ByVal Value As Short)
			mCodigoAliquota = Value
		End Set
	End Property

	Public Property ValorDesconto() As Decimal
		Get
			ValorDesconto = mValorDesconto
		End Get
		Set(ByVal Value As Decimal)
			mValorDesconto = Value
		End Set
	End Property

	Public Property NumeroJustificativa() As Integer
		Get
			NumeroJustificativa = mNumeroJustificativa
		End Get
		Set(ByVal Value As Integer)
			mNumeroJustificativa = Value
		End Set
	End Property

	Public Property CodigoCliente() As Integer
		Get
			CodigoCliente = mCodigoCliente
		End Get
		Set(ByVal Value As Integer)
			mCodigoCliente = Value
		End Set
	End Property

	Public Property CodigoGrupo() As Short
		Get
			CodigoGrupo = mCodigoGrupo
		End Get
		Set(ByVal Value As Short)
			mCodigoGrupo = Value
		End Set
	End Property

	Public Property OrigemVenda() As String
		Get
			OrigemVenda = mOrigemVenda
		End Get
		Set(ByVal Value As String)
			mOrigemVenda = Value
		End Set
	End Property

	Public Property Ilha() As Short
		Get
			Ilha = mIlha
		End Get
		Set(ByVal Value As Short)
			mIlha = Value
		End Set
	End Property

	Public Property PrecoCusto() As Decimal
		Get
			PrecoCusto = mPrecoCusto
		End Get
		Set(ByVal Value As Decimal)
			mPrecoCusto = Value
		End Set
	End Property

	''' <summary>
	''' Updates the row whose current key is given by the parameters, writing every column, key
	''' columns included, from the fields. Loading a row, changing key properties and passing the
	''' old key therefore moves the row to a new key. Returns True only when at least one row was
	''' affected; on any error it shows a message box and returns False.
	''' </summary>
	Public Function Alterar(ByVal pEmpresa As Short, ByVal pNumeroCupom As Integer, ByVal pData As Date, ByVal pIlha As Short, ByVal pOrigemVenda As String, ByVal pOrdem As Short) As Boolean

		Dim vRetorno As Boolean = False

		Try

			' gSQL is the shared statement text also used by the other methods, so it is rebuilt
			' from scratch here.
			gSQL = "UPDATE Movimento_Venda_Conveniencia SET "

			' The mode 2 helper calls take the column text first and the value second, and extend
			' gSQL in column order; only this first one has no leading comma, so the list starts
			' directly after SET.
			sqlNumero(2, "Empresa = ", CStr(mEmpresa))
			sqlNumero(2, ", [Numero do Cupom] = ", CStr(mNumeroCupom))
			sqlData(2, ", Data = ", CStr(mData))
			sqlData(2, ", [Data do Cupom] = ", CStr(mDataCupom))
			sqlNumero(2, ", Ordem = ", CStr(mOrdem))
			sqlHora(2, ", Hora = ", CStr(mHora))
			sqlTexto(2, ", Periodo = ", mPeriodo)
			sqlTexto(2, ", [Tipo do Movimento] = ", mTipoMovimento)
			sqlNumero(2, ", [Codigo do Produto] = ", CStr(mCodigoProduto))
			sqlValor(2, ", [Valor Unitario] = ", CStr(mValorUnitario))
			sqlValor(2, ", Quantidade = ", CStr(mQuantidade))
			sqlValor(2, ", [Valor Total] = ", CStr(mValorTotal))
			sqlNumero(2, ", [Forma de Pagamento] = ", CStr(mFormaPagamento))
			sqlValor(2, ", [Valor Recebido] = ", CStr(mValorRecebido))
			sqlBoolean(2, ", [Cupom Cancelado] = ", CStr(mCupomCancelado))
			sqlBoolean(2, ", [Item Cancelado] = ", CStr(mItemCancelado))
			sqlNumero(2, ", Operador = ", CStr(mOperador))
			sqlNumero(2, ", [Codigo da Aliquota] = ", CStr(mCodigoAliquota))
			sqlValor(2, ", [Valor do Desconto] = ", CStr(mValorDesconto))
			sqlNumero(2, ", [Numero da Justificativa] = ", CStr(mNumeroJustificativa))
			sqlNumero(2, ", [Codigo do Cliente] = ", CStr(mCodigoCliente))
			sqlNumero(2, ", [Codigo do Grupo] = ", CStr(mCodigoGrupo))
			sqlTexto(2, ", [Origem da Venda] = ", mOrigemVenda)
			sqlNumero(2, ", Ilha = ", CStr(mIlha))
			sqlValor(2, ", [Preco de Custo] = ", CStr(mPrecoCusto))

			' The WHERE clause uses the parameters, not the fields, so it still finds the stored
			' row after the key fields have been changed.
			gSQL &= " WHERE Empresa = " & pEmpresa
			gSQL &= " AND [Numero do Cupom] = " & pNumeroCupom
			gSQL &= " AND Data = " & PreparaData(pData)
			gSQL &= " AND Ilha = " & pIlha
			gSQL &= " AND [Origem da Venda] = " & PreparaTexto(pOrigemVenda)
			gSQL &= " AND Ordem = " & pOrdem

			cmd = New OleDb.OleDbCommand(gSQL, gConn)

			' ExecuteNonQuery returns the affected row count; 0 means no row had the given key,
			' which yields False without any message.
			If cmd.ExecuteNonQuery() > 0 Then
				vRetorno = True
			End If

		Catch
			MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try

		Return vRetorno

	End Function

	''' <summary>
	''' Deletes by the same six-column key as Alterar. Returns True only if a row was removed;
	''' errors are shown in a message box and give False.
	''' </summary>
	Public Function Excluir(ByVal pEmpresa As Short, ByVal pNumeroCupom As Integer, ByVal pData As Date, ByVal pIlha As Short, ByVal pOrigemVenda As String, ByVal pOrdem As Short) As Boolean

		Dim vRetorno As Boolean = False

		Try
			gSQL = "DELETE FROM Movimento_Venda_Conveniencia"
			gSQL &= " WHERE Empresa = " & pEmpresa
			gSQL &= " AND [Numero do Cupom] = " & pNumeroCupom
			gSQL &= " AND Data = " & PreparaData(pData)
			gSQL &= " AND Ilha = " & pIlha
			gSQL &= " AND [Origem da Venda] = " & PreparaTexto(pOrigemVenda)
			gSQL &= " AND Ordem = " & pOrdem

			cmd = New OleDb.OleDbCommand(gSQL, gConn)

			If cmd.ExecuteNonQuery() > 0 Then
				vRetorno = True
			End If

		Catch
			MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try

		Return vRetorno

	End Function

	''' <summary>
	''' Returns True when this Empresa has at least one row with the product code. It reads a single
	''' row through Localizar(1) but, unlike the Localizar methods, does not copy that row into the
	''' fields.
	''' </summary>
	Public Function ExisteProduto(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean

		Dim vRetorno As Boolean = False
		Dim YSQL As String

		' YSQL starts as Nothing, which string concatenation treats as empty, so the condition
		' begins with the WHERE text.
		YSQL &= " WHERE Empresa = " & pEmpresa
		YSQL &= "   AND [Codigo do Produto] = " & pCodigoProduto

		gSQL = PreparaSQL(YSQL, "")
		vRetorno = Localizar(1)
		' AtualizaRecordset leaves the reader open, so it is closed here before the command is
		' disposed.
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()

		Return vRetorno

	End Function

	''' <summary>
	''' Inserts the current field values as a new row. The 25 columns named here and the 25 value
	''' calls below must stay in the same order and count.
	''' </summary>
	Public Function Incluir() As Boolean

		Dim vRetorno As Boolean = False

		Try
			gSQL = "INSERT INTO Movimento_Venda_Conveniencia ( Empresa, [Numero do Cupom], Data, [Data do Cupom], Ordem, "
			gSQL &= "Hora, Periodo, [Tipo do Movimento], [Codigo do Produto], [Valor Unitario], "
			gSQL &= "Quantidade, [Valor Total], [Forma de Pagamento], [Valor Recebido], [Cupom Cancelado], "
			gSQL &= "[Item Cancelado], Operador, [Codigo da Aliquota], [Valor do Desconto], "
			gSQL &= "[Numero da Justificativa], [Codigo do Cliente], [Codigo do Grupo], "
			gSQL &= "[Origem da Venda], Ilha, [Preco de Custo] ) VALUES ( "

			' The mode 1 calls pass the value first and the text that follows it second. Each adds
			' ", " except the last, which closes the VALUES list with " )".
			sqlNumero(1, CStr(mEmpresa), ", ")
			sqlNumero(1, CStr(mNumeroCupom), ", ")
			sqlData(1, CStr(mData), ", ")
			sqlData(1, CStr(mDataCupom), ", ")
			sqlNumero(1, CStr(mOrdem), ", ")
			sqlHora(1, CStr(mHora), ", ")
			sqlTexto(1, mPeriodo, ", ")
			sqlTexto(1, mTipoMovimento, ", ")
			sqlNumero(1, CStr(mCodigoProduto), ", ")
			sqlValor(1, CStr(mValorUnitario), ", ")
			sqlValor(1, CStr(mQuantidade), ", ")
			sqlValor(1, CStr(mValorTotal), ", ")
			sqlNumero(1, CStr(mFormaPagamento), ", ")
			sqlValor(1, CStr(mValorRecebido), ", ")
			sqlBoolean(1, CStr(mCupomCancelado), ", ")
			sqlBoolean(1, CStr(mItemCancelado), ", ")
			sqlNumero(1, CStr(mOperador), ", ")
			sqlNumero(1, CStr(mCodigoAliquota), ", ")
			sqlValor(1, CStr(mValorDesconto), ", ")
			sqlNumero(1, CStr(mNumeroJustificativa), ", ")
			sqlNumero(1, CStr(mCodigoCliente), ", ")
			sqlNumero(1, CStr(mCodigoGrupo), ", ")
			sqlTexto(1, mOrigemVenda, ", ")
			sqlNumero(1, CStr(mIlha), ", ")
			sqlValor(1, CStr(mPrecoCusto), " )")

			cmd = New OleDb.OleDbCommand(gSQL, gConn)

			If cmd.ExecuteNonQuery() > 0 Then
				vRetorno = True
			End If

		Catch
			MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try

		Return vRetorno

	End Function

	''' <summary>
	''' Loads the row just before the current one in Ilha, Origem da Venda, Numero do Cupom, Data,
	''' Ordem order within the current Empresa, so the fields must hold the current row. At the
	''' first row it returns False and leaves the fields unchanged.
	''' </summary>
	Public Function LocalizarAnterior() As Boolean

		Dim vRetorno As Boolean = False
		Dim YSQL As String

		YSQL = " WHERE Empresa = " & mEmpresa
		' The nested OR/AND tests mean "key less than the current key", compared column by column.
		' With Ilha 2, Origem 'B', Cupom 10, a row with Ilha 1 qualifies, and so does one with
		' Ilha 2, Origem 'A'. A row with Ilha 2, Origem 'B', Cupom 11 does not. The eight closing
		' parentheses on the last line close the eight groups opened.
		YSQL &= " AND (Ilha < " & mIlha & " OR (Ilha = " & mIlha
		YSQL &= " AND ([Origem da Venda] < " & PreparaTexto(mOrigemVenda) & " OR ([Origem da Venda] = " & PreparaTexto(mOrigemVenda)
		YSQL &= " AND ([Numero do Cupom] < " & mNumeroCupom & " OR ([Numero do Cupom] = " & mNumeroCupom
		YSQL &= " AND (Data < " & PreparaData(mData) & " OR (Data = " & PreparaData(mData) & " AND Ordem < " & mOrdem & "))))))))"

		' Descending order with TOP 1 picks the largest key below the current one, which is the
		' immediate predecessor.
		gSQL = PreparaSQL(YSQL, "ORDER BY Ilha DESC, [Origem da Venda] DESC, [Numero do Cupom] DESC, Data DESC, Ordem DESC")

		If Localizar(1) = True Then
			vRetorno = True
			AtribuiValor()
		End If

		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()

		Return vRetorno

	End Function

	''' <summary>
	''' Loads the row with the exact six-column key into the fields. If none matches it returns
	''' False and leaves the fields as they were.
	''' </summary>
	Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pNumeroCupom As Integer, ByVal pData As Date, ByVal pIlha As Short, ByVal pOrigemVenda As String, ByVal pOrdem As Short) As Boolean

		Dim vRetorno As Boolean = False
		Dim YSQL As String

		YSQL = " WHERE Empresa = " & pEmpresa
		YSQL &= " AND [Numero do Cupom] = " & pNumeroCupom
		YSQL &= " AND Data = " & PreparaData(pData)
		YSQL &= " AND Ilha = " & pIlha
		YSQL &= " AND [Origem da Venda] = " & PreparaTexto(pOrigemVenda)
		YSQL &= " AND Ordem = " & pOrdem

		gSQL = PreparaSQL(YSQL, "")

		If Localizar(1) = True Then
			vRetorno = True
			AtribuiValor()
		End If

		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()

		Return vRetorno

	End Function

	''' <summary>
	''' Loads the lowest row in navigation order for the Empresa already in the field; only Empresa
	''' needs to be set before the call.
	''' </summary>
	Public Function LocalizarPrimeiro() As Boolean

		Dim vRetorno As Boolean = False
		Dim YSQL As String

		YSQL = " WHERE Empresa = " & mEmpresa

		gSQL = PreparaSQL(YSQL, "ORDER BY Ilha ASC, [Origem da Venda] ASC, [Numero do Cupom] ASC, Data ASC, Ordem ASC")

		If Localizar(1) = True Then
			vRetorno = True
			AtribuiValor()
		End If

		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()

		Return vRetorno

	End Function

	''' <summary>
	''' Mirrors LocalizarAnterior with &gt; tests and ascending order, so TOP 1 is the immediate
	''' successor; past the last row it returns False.
	''' </summary>
	Public Function LocalizarProximo() As Boolean

		Dim vRetorno As Boolean = False
		Dim YSQL As String

		YSQL = " WHERE Empresa = " & mEmpresa
		YSQL &= " AND (Ilha > " & mIlha & " OR (Ilha = " & mIlha
		YSQL &= " AND ([Origem da Venda] > " & PreparaTexto(mOrigemVenda) & " OR ([Origem da Venda] = " & PreparaTexto(mOrigemVenda)
		YSQL &= " AND ([Numero do Cupom] > " & mNumeroCupom & " OR ([Numero do Cupom] = " & mNumeroCupom
		YSQL &= " AND (Data > " & PreparaData(mData) & " OR (Data = " & PreparaData(mData) & " AND Ordem > " & mOrdem & "))))))))"

		gSQL = PreparaSQL(YSQL, "ORDER BY Ilha ASC, [Origem da Venda] ASC, [Numero do Cupom] ASC, Data ASC, Ordem ASC")

		If Localizar(1) = True Then
			vRetorno = True
			AtribuiValor()
		End If

		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()

		Return vRetorno

	End Function

	''' <summary>
	''' Unlike the other navigation methods, this is limited to one Ilha and Origem da Venda. It
	''' picks the highest Numero do Cupom, then the latest Data, then the highest Ordem; with cupons
	''' 7 and 9 it loads cupom 9's highest Ordem.
	''' </summary>
	Public Function LocalizarUltimo(ByVal pEmpresa As Short, ByVal pIlha As Short, ByVal pOrigemVenda As String) As Boolean

		Dim vRetorno As Boolean = False
		Dim YSQL As String

		YSQL = " WHERE Empresa = " & pEmpresa
		YSQL &= " AND Ilha = " & pIlha
		YSQL &= " AND [Origem da Venda] = " & PreparaTexto(pOrigemVenda)

		gSQL = PreparaSQL(YSQL, "ORDER BY [Numero do Cupom] DESC, Data DESC, Ordem DESC")

		If Localizar(1) = True Then
			vRetorno = True
			AtribuiValor()
		End If

		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()

		Return vRetorno

	End Function

	''' <summary>
	''' Runs any SELECT given by the caller and returns its rows as a DataSet table named
	''' Movimento_Venda_Conveniencia, whatever the query. On error it shows a message and returns
	''' Nothing, because the result is never assigned on that path.
	''' </summary>
	Public Function MontaDS(ByVal pSQL As String) As DataSet

		Dim ds As New DataSet

		Try
			daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(ds, "Movimento_Venda_Conveniencia")
			MontaDS = ds
		Catch
			MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
		End Try

	End Function

	''' <summary>
	''' Copies the reader's current row into the properties. It must run while drTabela is open and
	''' positioned on a row, which is why the Localizar callers call it before closing the reader.
	''' </summary>
	Private Sub AtribuiValor()

		Empresa = drTabela("Empresa")
		NumeroCupom = drTabela("Numero do Cupom")
		Data = drTabela("Data")
		' A null Data do Cupom or Hora becomes the "00:00:00" string converted to a midnight Date,
		' and a null Codigo do Grupo becomes 0. The other columns are assigned directly, so they
		' must not be null.
		If IsDBNull(drTabela("Data do Cupom")) Then
			DataCupom = "00:00:00"
		Else
			DataCupom = drTabela("Data do Cupom")
		End If
		Ordem = drTabela("Ordem")
		If IsDBNull(drTabela("Hora")) Then
			Hora = "00:00:00"
		Else
			Hora = drTabela("Hora")
		End If
		Periodo = drTabela("Periodo")
		TipoMovimento = drTabela("Tipo do Movimento")
		CodigoProduto = drTabela("Codigo do Produto")
		ValorUnitario = drTabela("Valor Unitario")
		Quantidade = drTabela("Quantidade")
		ValorTotal = drTabela("Valor Total")
		FormaPagamento = drTabela("Forma de Pagamento")
		ValorRecebido = drTabela("Valor Recebido")
		CupomCancelado = drTabela("Cupom Cancelado")
		ItemCancelado = drTabela("Item Cancelado")
		Operador = drTabela("Operador")
		CodigoAliquota = drTabela("Codigo da Aliquota")
		ValorDesconto = drTabela("Valor do Desconto")
		NumeroJustificativa = drTabela("Numero da Justificativa")
		CodigoCliente = drTabela("Codigo do Cliente")
		If Not IsDBNull(drTabela("Codigo do Grupo")) Then
			CodigoGrupo = drTabela("Codigo do Grupo")
		Else
			CodigoGrupo = 0
		End If
		OrigemVenda = drTabela("Origem da Venda")
		Ilha = drTabela("Ilha")
		PrecoCusto = drTabela("Preco de Custo")

	End Sub

	''' <summary>
	''' Runs gSQL as a reader, optionally limited to the first pQtdRegistro rows. With pLeRegistro
	''' True it also reads the first row and returns whether one existed; otherwise it returns True
	''' once the reader opens. The reader and command stay in drTabela and cmd for the caller to
	''' close.
	''' </summary>
	Private Function AtualizaRecordset(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean

		Dim vRetorno As Boolean = False
		Dim tam As Short

		tam = CShort(Len(gSQL))

		' Splices TOP into gSQL right after its first six characters, so gSQL must start with
		' SELECT. With 1, "SELECT Empresa, ..." becomes "SELECT TOP 1 Empresa, ...", the tail
		' being characters 7 through the original length.
		If pQtdRegistro > 0 Then
			gSQL = Mid(gSQL, 1, 6) & " TOP " & pQtdRegistro & Mid(gSQL, 7, tam - 6)
		End If

		Try
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader

			If pLeRegistro = True Then
				If drTabela.Read() = True Then
					vRetorno = True
				End If
			Else
				vRetorno = True
			End If

		Catch
			MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try

		Return vRetorno

	End Function

	''' <summary>
	''' Thin wrapper over AtualizaRecordset that reads the first row by default. Every caller in
	''' this class passes 1, so each lookup fetches at most one row.
	''' </summary>
	Private Function Localizar(ByVal pQtdRegistro As Short, Optional ByVal pLeRegistro As Boolean = True) As Boolean

		Dim vRetorno As Boolean = False

		If AtualizaRecordset(pQtdRegistro, pLeRegistro) = True Then
			vRetorno = True
		End If

		Return vRetorno

	End Function

	''' <summary>
	''' Builds the full SELECT of all 25 columns with the given condition and order. Trim drops the
	''' trailing space left when pTipoOrdem is empty and keeps SELECT at position 1, which the TOP
	''' splice in AtualizaRecordset relies on.
	''' </summary>
	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

		Dim vSQL As String

		vSQL = Trim("SELECT Empresa, [Numero do Cupom], Data, [Data do Cupom], Ordem, Hora, Periodo, [Tipo do Movimento], [Codigo do Produto], [Valor Unitario], Quantidade, [Valor Total], [Forma de Pagamento], [Valor Recebido], [Cupom Cancelado], [Item Cancelado], Operador, [Codigo da Aliquota], [Valor do Desconto], [Numero da Justificativa], [Codigo do Cliente], [Codigo do Grupo], [Origem da Venda], Ilha, [Preco de Custo] FROM Movimento_Venda_Conveniencia " & pCondicao & " " & pTipoOrdem)

		Return vSQL

	End Function

End Class
