Imports System
Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Holds one Mapa_Resumo row in its fields and moves it to and from the table through gSQL and
''' gConn. Empresa, Data and Numero together form the key that every WHERE clause and every
''' navigation method uses.
''' </summary>
Public Class cMovimentoMapaResumo
	Private mEmpresa as short
	Private mData as date
	Private mNumero as integer
	Private mECFNumero as short
	Private mContagemOperacaoInicial as integer
	Private mContagemOperacaoFinal as integer
	Private mTotalizadorGeralFinal as decimal
	Private mTotalizadorGeralInicial as decimal
	Private mCancelamentoItem as decimal
	Private mValorContabil as decimal
	Private mIsentas as decimal
	Private mSubstituicaoTributaria as decimal
	Private mICMS17 as decimal
	Private mContadorReducoesZ as integer
	Private mObservacao1 as string
	Private mObservacao2 as string
	Private mICMS12 as decimal
	Private mContagemReinicioOperacao as integer
	Private mDesconto as decimal
	Private mAcrescimo as decimal
	Private mNaoIncidencia as decimal

	''' <summary>
	''' Used only by MontaDS. A new adapter replaces it on each call.
	''' </summary>
	Private daTabela as OleDbDataAdapter
	''' <summary>
	''' AtualizaRecordset opens this reader and leaves it open so AtribuiValor can read the current
	''' row. Each Localizar* method closes it afterwards.
	''' </summary>
	Private drTabela as OleDbDataReader
	''' <summary>
	''' Every database method reuses this one command. Each method creates it, runs it, then
	''' disposes it.
	''' </summary>
	Private cmd As OleDbCommand

	Public Property Empresa() As short
		Get
			Return mEmpresa
		End Get
		Set
			mEmpresa = Value
		End Set
	End Property
	Public Property Data() As date
		Get
			Return mData
		End Get
		Set
			mData = Value
		End Set
	End Property
	Public Property Numero() As integer
		Get
			Return mNumero
		End Get
		Set
			mNumero = Value
		End Set
	End Property
	Public Property ECFNumero() As short
		Get
			Return mECFNumero
		End Get
		Set
			mECFNumero = Value
		End Set
	End Property
	Public Property ContagemOperacaoInicial() As integer
		Get
			Return mContagemOperacaoInicial
		End Get
		Set
			mContagemOperacaoInicial = Value
		End Set
	End Property
	Public Property ContagemOperacaoFinal() As integer
		Get
			Return mContagemOperacaoFinal
		End Get
		Set
			mContagemOperacaoFinal = Value
		End Set
	End Property
	Public Property TotalizadorGeralFinal() As decimal
		Get
			Return mTotalizadorGeralFinal
		End Get
		Set
			mTotalizadorGeralFinal = Value
		End Set
	End Property
	Public Property TotalizadorGeralInicial() As decimal
		Get
			Return mTotalizadorGeralInicial
		End Get
		Set
			mTotalizadorGeralInicial = Value
		End Set
	End Property
	Public Property CancelamentoItem() As decimal
		Get
			Return mCancelamentoItem
		End Get
		Set
			mCancelamentoItem = Value
		End Set
	End Property
	Public Property ValorContabil() As decimal
		Get
			Return mValorContabil
		End Get
		Set
			mValorContabil = Value
		End Set
	End Property
	Public Property Isentas() As decimal
		Get
			Return mIsentas
		End Get
		Set
			mIsentas = Value
		End Set
	End Property
	Public Property SubstituicaoTributaria() As decimal
		Get
			Return mSubstituicaoTributaria
		End Get
		Set
			mSubstituicaoTributaria = Value
		End Set
	End Property
	Public Property ICMS17() As decimal
		Get
			Return mICMS17
		End Get
		Set
			mICMS17 = Value
		End Set
	End Property
	Public Property ContadorReducoesZ() As integer
		Get
			Return mContadorReducoesZ
		End Get
		Set
			mContadorReducoesZ = Value
		End Set
	End Property
	Public Property Observacao1() As string
		Get
			Return mObservacao1
		End Get
		Set
			mObservacao1 = Value
		End Set
	End Property
	Public Property Observacao2() As string
		Get
			Return mObservacao2
		End Get
		Set
			mObservacao2 = Value
		End Set
	End Property
	Public Property ICMS12() As decimal
		Get
			Return mICMS12
		End Get
		Set
			mICMS12 = Value
		End Set
	End Property
	Public Property ContagemReinicioOperacao() As integer
		Get
			Return mContagemReinicioOperacao
		End Get
		Set
			mContagemReinicioOperacao = Value
		End Set
	End Property
	Public Property Desconto() As decimal
		Get
			Return mDesconto
		End Get
		Set
			mDesconto = Value
		End Set
	End Property
	Public Property Acrescimo() As decimal
		Get
			Return mAcrescimo
		End Get
		Set
			mAcrescimo = Value
		End Set
	End Property
	Public Property NaoIncidencia() As decimal
		Get
			Return mNaoIncidencia
		End Get
		Set
			mNaoIncidencia = Value
		End Set
	End Property

	''' <summary>
	''' The parameters give the key of the row as it is now stored, and SET writes the current field
	''' values. This lets the key columns themselves be changed. For example, Alterar(1, d, 5) with
	''' mNumero = 6 renumbers row 5 as 6.
	''' </summary>
	Public Function Alterar(ByVal nEmpresa as short, ByVal nData as date, ByVal nNumero as integer) as boolean
		Alterar = false
		Try
			gSQL = "UPDATE Mapa_Resumo SET "
			' With mode 2 the helpers take the column prefix and then the value. The WHERE clause
			' is appended to gSQL after these calls, so the SET list must already be in gSQL when
			' they finish.
			sqlNumero( 2, "Empresa = ", mEmpresa)
			sqlData( 2, ", Data = ", mData)
			sqlNumero( 2, ", Numero = ", mNumero)
			sqlNumero( 2, ", [ECF Numero] = ", mECFNumero)
			sqlNumero( 2, ", [Contagem de Operacao Inicial] = ", mContagemOperacaoInicial)
			sqlNumero( 2, ", [Contagem de Operacao Final] = ", mContagemOperacaoFinal)
			sqlValor( 2, ", [Totalizador Geral Final] = ", mTotalizadorGeralFinal)
			sqlValor( 2, ", [Totalizador Geral Inicial] = ", mTotalizadorGeralInicial)
			sqlValor( 2, ", [Cancelamento de Item] = ", mCancelamentoItem)
			sqlValor( 2, ", [Valor Contabil] = ", mValorContabil)
			sqlValor( 2, ", [Isentas] = ", mIsentas)
			sqlValor( 2, ", [Substituicao Tributaria] = ", mSubstituicaoTributaria)
			sqlValor( 2, ", [ICMS 17] = ", mICMS17)
			sqlNumero( 2, ", [Contador de Reducoes Z] = ", mContadorReducoesZ)
			sqlTexto( 2, ", [Observacao 1] = ", mObservacao1)
			sqlTexto( 2, ", [Observacao 2] = ", mObservacao2)
			sqlValor( 2, ", [ICMS 12] = ", mICMS12)
			sqlNumero( 2, ", [Contagem de Reinicio de Operacao] = ", mContagemReinicioOperacao)
			sqlValor( 2, ", Desconto = ", mDesconto)
			sqlValor( 2, ", Acrescimo = ", mAcrescimo)
			sqlValor( 2, ", [Nao Incidencia] = ", mNaoIncidencia)
			gSQL = gSQL & " WHERE Empresa = " & nEmpresa
			gSQL = gSQL & " AND Data = " & PreparaData( nData)
			gSQL = gSQL & " AND Numero = " & nNumero
			cmd = New OleDbCommand( gSQL, gConn)
			' If no row matches the key, no message is shown and the function returns False.
			If cmd.ExecuteNonQuery() > 0 Then
				Alterar = True
			End If
		Catch
			MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose
		End Try
	End Function

	''' <summary>
	''' Deletes by the key given in the parameters, not by the fields. It returns True only when at
	''' least one row was removed.
	''' </summary>
	Public Function Excluir(ByVal nEmpresa as short, ByVal nData as date, ByVal nNumero as integer) as boolean
		Excluir = false
		Try
			gSQL = "DELETE FROM Mapa_Resumo"
			gSQL = gSQL & " WHERE Empresa = " & nEmpresa
			gSQL = gSQL & " AND Data = " & PreparaData( nData)
			gSQL = gSQL & " AND Numero = " & nNumero
			cmd = New OleDbCommand( gSQL, gConn)
			If cmd.ExecuteNonQuery() > 0 Then
				Excluir = True
			End If
		Catch
			MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose
		End Try
	End Function

	''' <summary>
	''' Inserts the current field values as a new row.
	''' </summary>
	Public Function Incluir() As boolean
		Incluir = False
		Try
			gSQL = "INSERT INTO Mapa_Resumo ( Empresa, Data, Numero, [ECF Numero], [Contagem de Operacao Inicial], "
			gSQL &= "[Contagem de Operacao Final], [Totalizador Geral Final], [Totalizador Geral Inicial], [Cancelamento de Item], [Valor Contabil], "
			gSQL &= "[Isentas], [Substituicao Tributaria], [ICMS 17], [Contador de Reducoes Z], [Observacao 1], "
			gSQL &= "[Observacao 2], [ICMS 12], [Contagem de Reinicio de Operacao], Desconto, Acrescimo, "
			gSQL &= "[Nao Incidencia] ) VALUES ( "
			' With mode 1 the helpers take the value and then a separator. Their order must match
			' the column list above, value for value.
			sqlNumero( 1, mEmpresa, ", ")
			sqlData( 1, mData, ", ")
			sqlNumero( 1, mNumero, ", ")
			sqlNumero( 1, mECFNumero, ", ")
			sqlNumero( 1, mContagemOperacaoInicial, ", ")
			sqlNumero( 1, mContagemOperacaoFinal, ", ")
			sqlValor( 1, mTotalizadorGeralFinal, ", ")
			sqlValor( 1, mTotalizadorGeralInicial, ", ")
			sqlValor( 1, mCancelamentoItem, ", ")
			sqlValor( 1, mValorContabil, ", ")
			sqlValor( 1, mIsentas, ", ")
			sqlValor( 1, mSubstituicaoTributaria, ", ")
			sqlValor( 1, mICMS17, ", ")
			sqlNumero( 1, mContadorReducoesZ, ", ")
			sqlTexto( 1, mObservacao1, ", ")
			sqlTexto( 1, mObservacao2, ", ")
			sqlValor( 1, mICMS12, ", ")
			sqlNumero( 1, mContagemReinicioOperacao, ", ")
			sqlValor( 1, mDesconto, ", ")
			sqlValor( 1, mAcrescimo, ", ")
			' The last value closes the VALUES list with " )" instead of a comma.
			sqlValor( 1, mNaoIncidencia, " )")
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery() > 0 Then
				Incluir = True
			End If
		Catch
			MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK,MessageBoxIcon.Error)
		Finally	
			cmd.Dispose
		End Try
	End Function

	''' <summary>
	''' Moves to the row just before the current one in (Data, Numero) order. For example, with
	''' mData = 10/03 and mNumero = 5, it matches any earlier date, or 10/03 with Numero 4 or less.
	''' Sorting descending with TOP 1 then returns the nearest of these.
	''' </summary>
	Public Function LocalizarAnterior() As Boolean
		LocalizarAnterior = False
		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & mEmpresa
		sCondicao &= " AND (Data < " & PreparaData(mData) & " OR (Data = " & PreparaData(mData) & " AND Numero < " & mNumero & "))"
		gSQL = PreparaSQL(sCondicao, "ORDER BY Data DESC, Numero DESC")
		' AtribuiValor overwrites every field only when a row was found. With no previous row, the
		' fields keep their old values and the result is False.
		If Localizar( 1, True) Then
			LocalizarAnterior = True
			AtribuiValor()
		End If
		' The reader may be Nothing if AtualizaRecordset failed before ExecuteReader returned.
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose
	End Function

	''' <summary>
	''' Exact lookup by the full key passed in. The fields are filled only when the row exists.
	''' </summary>
	Public Function LocalizarCodigo(ByVal nEmpresa as short, ByVal nData as date, ByVal nNumero as integer) As Boolean
		LocalizarCodigo = False
		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & nEmpresa
		sCondicao &= " AND Data = " & PreparaData(nData)
		sCondicao &= " AND Numero = " & nNumero
		gSQL = PreparaSQL(sCondicao, "")
		If Localizar( 1, True) Then
			LocalizarCodigo = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose
	End Function

	''' <summary>
	''' Matches on company and date only, with no ORDER BY. When several Numero values share that
	''' date, the query does not fix which of them TOP 1 returns.
	''' </summary>
	Public Function LocalizarData(ByVal nEmpresa As short, ByVal nData As Date) As Boolean
		LocalizarData = False
		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & nEmpresa
		sCondicao &= " AND Data = " & PreparaData(nData)
		gSQL = PreparaSQL(sCondicao, "")
		If Localizar(1, True) Then
			LocalizarData = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose
	End Function

	''' <summary>
	''' Uses the current mEmpresa field, not a parameter, so Empresa must be set before calling.
	''' </summary>
	Public Function LocalizarPrimeiro() As Boolean
		LocalizarPrimeiro = False
		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & mEmpresa
		' The fixed date is a lower bound, so every later date qualifies. Ascending order with TOP
		' 1 then gives the earliest (Data, Numero).
		sCondicao &= " AND Data > " & PreparaData(CDate("01/01/1900"))
		gSQL = PreparaSQL(sCondicao, "ORDER BY Data ASC, Numero ASC")
		If Localizar( 1, True) Then
			LocalizarPrimeiro = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose
	End Function

	''' <summary>
	''' Mirror of LocalizarAnterior. It matches later dates, or the same date with a higher Numero,
	''' and the ascending sort puts the immediate successor first.
	''' </summary>
	Public Function LocalizarProximo() As Boolean
		LocalizarProximo = False
		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & mEmpresa
		sCondicao &= " AND (Data > " & PreparaData(mData) & " OR (Data = " & PreparaData(mData) & " AND Numero > " & mNumero & "))"
		gSQL = PreparaSQL(sCondicao, "ORDER BY Data ASC, Numero ASC")
		If Localizar( 1, True) Then
			LocalizarProximo = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose
	End Function

	''' <summary>
	''' Unlike LocalizarPrimeiro, the company comes from the parameter. The fixed upper date bound
	''' lets descending order with TOP 1 pick the latest row.
	''' </summary>
	Public Function LocalizarUltimo(ByVal nEmpresa as short) As Boolean
		LocalizarUltimo = False
		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & nEmpresa
		sCondicao &= " AND Data <= " & PreparaData(CDate("31/12/2500"))
		gSQL = PreparaSQL(sCondicao, "ORDER BY Data DESC, Numero DESC")
		If Localizar( 1, True) Then
			LocalizarUltimo = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose
	End Function

	''' <summary>
	''' Runs any SQL passed in and fills its result into a table named Mapa_Resumo. If an error
	''' occurs, the message is shown and the function ends without a Return, so it yields Nothing.
	''' </summary>
	Public Function MontaDS(ByVal pSQL As String) As DataSet
		Dim nDataSet As New DataSet
		Try	
			daTabela = New OleDbDataAdapter( pSQL, gConn)
			daTabela.Fill( nDataSet, "Mapa_Resumo")
			Return nDataSet
		Catch
			MessageBox.Show( Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
		End Try
	End Function

	''' <summary>
	''' Copies the current reader row into the properties, one column at a time.
	''' </summary>
	Private Sub AtribuiValor()
		Dim xLocal As Short
		Try
			' xLocal records which column was being read when an error occurs, and it is written
			' to the log. For example, xLocal=13 points at the ICMS 17 column. Fields assigned
			' before the failure keep their new values, and the rest keep their old ones.
			xLocal = 1
			Empresa = drTabela("Empresa")
			xLocal = 2
			Data = drTabela("Data")
			xLocal = 3
			Numero = drTabela("Numero")
			xLocal = 4
			ECFNumero = drTabela("ECF Numero")
			xLocal = 5
			ContagemOperacaoInicial = drTabela("Contagem de Operacao Inicial")
			xLocal = 6
			ContagemOperacaoFinal = drTabela("Contagem de Operacao Final")
			xLocal = 7
			TotalizadorGeralFinal = drTabela("Totalizador Geral Final")
			xLocal = 8
			TotalizadorGeralInicial = drTabela("Totalizador Geral Inicial")
			xLocal = 9
			CancelamentoItem = drTabela("Cancelamento de Item")
			xLocal = 10
			ValorContabil = drTabela("Valor Contabil")
			xLocal = 11
			Isentas = drTabela("Isentas")
			xLocal = 12
			SubstituicaoTributaria = drTabela("Substituicao Tributaria")
			xLocal = 13
			ICMS17 = drTabela("ICMS 17")
			xLocal = 14
			ContadorReducoesZ = drTabela("Contador de Reducoes Z")
			xLocal = 15
			' Only the two observation columns map DBNull to an empty string. A DBNull in any
			' other column fails its conversion and is logged with its xLocal.
			If IsDBNull(drTabela("Observacao 1")) Then
				Observacao1 = ""
			Else
				Observacao1 = drTabela("Observacao 1")
			End If
			xLocal = 16
			If IsDBNull(drTabela("Observacao 2")) Then
				Observacao2 = ""
			Else
				Observacao2 = drTabela("Observacao 2")
			End If
			xLocal = 17
			ICMS12 = drTabela("ICMS 12")
			xLocal = 18
			ContagemReinicioOperacao = drTabela("Contagem de Reinicio de Operacao")
			xLocal = 19
			Desconto = drTabela("Desconto")
			xLocal = 20
			Acrescimo = drTabela("Acrescimo")
			xLocal = 21
			NaoIncidencia = drTabela("Nao Incidencia")
		Catch e as Exception
			' Errors are only logged here, not rethrown, so the calling Localizar* method still
			' returns True.
			Call CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
		End Try
	End Sub

	''' <summary>
	''' Runs gSQL as a reader. Callers must close drTabela and dispose cmd afterwards.
	''' </summary>
	Private Function AtualizaRecordset( ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
		AtualizaRecordset = False
		Dim xTamanho As Short
		' xTamanho is a Short, so this path handles query text up to 32767 characters.
		xTamanho = Len(gSQL)
		If xQtdRegistro > 0 Then
			' Inserts TOP right after the first six characters, which assumes gSQL begins with
			' SELECT. For example, "SELECT Empresa, ..." becomes "SELECT TOP 1 Empresa, ...". A
			' count of zero or less leaves the query unchanged.
			gSQL = Mid( gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid( gSQL, 7, xTamanho - 6)
		End If
		Try
			cmd = New OleDbCommand( gSQL, gConn)
			drTabela = cmd.ExecuteReader
			' When asked to read, success means at least one row exists and the reader is
			' positioned on it. Otherwise, success only means the reader was opened.
			If xLeRegistro Then
				If drTabela.Read() Then
					AtualizaRecordset = True
				End If
			Else
				AtualizaRecordset = True
			End If
		Catch
			MessageBox.Show( Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Function

	''' <summary>
	''' Passes straight through to AtualizaRecordset, keeping its result.
	''' </summary>
	Private Function Localizar( ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
		Localizar = False
		If AtualizaRecordset( xQtdRegistro, xLeRegistro) Then
			Localizar = True
		End If
	End Function

	Private Function PreparaSQL( ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
		' The column list matches the names AtribuiValor reads. Trim removes the trailing space
		' left when xTipoOrdem is empty, and it also makes sure the text starts with SELECT, as
		' the TOP insertion requires.
		PreparaSQL = Trim("SELECT Empresa, Data, Numero, [ECF Numero], [Contagem de Operacao Inicial], [Contagem de Operacao Final], [Totalizador Geral Final], [Totalizador Geral Inicial], [Cancelamento de Item], [Valor Contabil], [Isentas], [Substituicao Tributaria], [ICMS 17], [Contador de Reducoes Z], [Observacao 1], [Observacao 2], [ICMS 12], [Contagem de Reinicio de Operacao], Desconto, Acrescimo, [Nao Incidencia] FROM Mapa_Resumo " & xCondicao & " " & xTipoOrdem)
	End Function

End Class
