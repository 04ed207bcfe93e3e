''' <summary>
''' Keeps one row of the MovimentoNFeSaidaCancelada table in memory, keyed by Empresa, Data, Serie
''' and Numero, and reads and writes it by building SQL text in the shared gSQL and running it on
''' the shared gConn. The properties hold the row's values. Incluir, Alterar and Excluir write them
''' out. The Localizar methods run a SELECT through Localizar and copy the row found back into the
''' properties via AtribuiValor. LocalizarAnterior and LocalizarProximo treat the current key fields
''' as a cursor, so a record must already be loaded (for example by LocalizarCodigo) before they are
''' called. Each call overwrites gSQL, so it holds only the last statement built.
''' </summary>
Public Class cMovimentoNFeSaidaCancelada
	Private mEmpresa As Short
	Private mData As Date
	Private mSerie As String
	Private mNumero As Integer
	Private mDataCancelamento As Date
	Private mJustificativa As String
	Private mNumeroNFe As String
	Private mNumeroLote As Integer
	Private mNumeroRecepcao As Long
	Private mNumeroProtocolo As Long
	Private mEtapaConcluida As Short
	Private daTabela As OleDb.OleDbDataAdapter
	''' <summary>
	''' Shared with Localizar, which leaves this reader open when called with pFecha False, so the
	''' caller must close it.
	''' </summary>
	Private drTabela As OleDb.OleDbDataReader
	Private cmd As OleDb.OleDbCommand
	'UPGRADE_NOTE: Property Empresa foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property Empresa() As Short
		Get
			Empresa = mEmpresa
		End Get
		Set(ByVal Value As Short)
			mEmpresa = Value
		End Set
	End Property
	'UPGRADE_NOTE: Property Data foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property Data() As Date
		Get
			Data = mData
		End Get
		Set(ByVal Value As Date)
			mData = Value
		End Set
	End Property
	'UPGRADE_NOTE: Property Serie foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property Serie() As String
		Get
			Serie = mSerie
		End Get
		Set(ByVal Value As String)
			mSerie = Value
		End Set
	End Property
	'UPGRADE_NOTE: Property Numero foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property Numero() As Integer
		Get
			Numero = mNumero
		End Get
		Set(ByVal Value As Integer)
			mNumero = Value
		End Set
	End Property
	'UPGRADE_NOTE: Property DataCancelamento foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property DataCancelamento() As Date
		Get
			DataCancelamento = mDataCancelamento
		End Get
		Set(ByVal Value As Date)
			mDataCancelamento = Value
		End Set
	End Property
	'UPGRADE_NOTE: Property Justificativa foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property Justificativa() As String
		Get
			Justificativa = mJustificativa
		End Get
		Set(ByVal Value As String)
			mJustificativa = Value
		End Set
	End Property
	'UPGRADE_NOTE: Property NumeroNFe foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property NumeroNFe() As String
		Get
			NumeroNFe = mNumeroNFe
		End Get
		Set(ByVal Value As String)
			mNumeroNFe = Value
		End Set
	End Property
	'UPGRADE_NOTE: Property NumeroLote foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property NumeroLote() As Integer
		Get
			NumeroLote = mNumeroLote
		End Get
		Set(ByVal Value As Integer)
			mNumeroLote = Value
		End Set
	End Property
	'UPGRADE_NOTE: Property NumeroRecepcao foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property NumeroRecepcao() As Long
		Get
			NumeroRecepcao = mNumeroRecepcao
		End Get
		Set(ByVal Value As Long)
			mNumeroRecepcao = Value
		End Set
	End Property
	'UPGRADE_NOTE: Property NumeroProtocolo foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property NumeroProtocolo() As Long
		Get
			NumeroProtocolo = mNumeroProtocolo
		End Get
		Set(ByVal Value As Long)
			mNumeroProtocolo = Value
		End Set
	End Property
	'UPGRADE_NOTE: Property EtapaConcluida foi atualizada. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4BFF9AF-8EC0-4DE5-BA21-8E782A81D241"'
	Public Property EtapaConcluida() As Short
		Get
			EtapaConcluida = mEtapaConcluida
		End Get
		Set(ByVal Value As Short)
			mEtapaConcluida = Value
		End Set
	End Property
	''' <summary>
	''' The p parameters give the key of the row as it is now stored, and the SET list writes every
	''' current field, key columns included, so this can also move a row to a new key. It returns
	''' True only when at least one row was updated; zero rows is logged and gives False.
	''' </summary>
	Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
		Alterar = False
		Try
			' The sqlNumero, sqlData and sqlTexto calls with first argument 2 extend gSQL with the
			' column text followed by the value, building the SET list before the WHERE clause is
			' appended.
			gSQL = "UPDATE MovimentoNFeSaidaCancelada SET "
			sqlNumero(2, "Empresa = ", mEmpresa.ToString)
			sqlData(2, ", Data = ", mData.ToString)
			sqlTexto(2, ", Serie = ", mSerie)
			sqlNumero(2, ", Numero = ", mNumero.ToString)
			sqlData(2, ", [Data do Cancelamento] = ", mDataCancelamento.ToString)
			sqlTexto(2, ", Justificativa = ", mJustificativa)
			sqlTexto(2, ", [Numero da NFe] = ", mNumeroNFe)
			sqlNumero(2, ", [Numero do Lote] = ", mNumeroLote.ToString)
			sqlNumero(2, ", [Numero da Recepcao] = ", mNumeroRecepcao.ToString)
			sqlNumero(2, ", [Numero do Protocolo] = ", mNumeroProtocolo.ToString)
			sqlNumero(2, ", [Etapa Concluida] = ", mEtapaConcluida.ToString)
			gSQL = gSQL & " WHERE Empresa = " & pEmpresa
			gSQL = gSQL & " AND Data = " & PreparaData(pData)
			gSQL = gSQL & " AND Serie = " & PreparaTexto(pSerie)
			gSQL = gSQL & " AND Numero = " & pNumero
			
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Alterar = True
			Else
				CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", "Err.Description", gSQL)
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
			
		Finally
			cmd.Dispose()
			
		End Try
	End Function
	''' <summary>
	''' Deletes by the full key and returns True only if at least one row was removed.
	''' </summary>
	Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
		Excluir = False
		Try
			gSQL = "DELETE FROM MovimentoNFeSaidaCancelada"
			gSQL = gSQL & " WHERE Empresa = " & pEmpresa
			gSQL = gSQL & " AND Data = " & PreparaData(pData)
			gSQL = gSQL & " AND Serie = " & PreparaTexto(pSerie)
			gSQL = gSQL & " AND Numero = " & pNumero
			
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Excluir = True
			Else
				CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", "Err.Description", gSQL)
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)
			
		Finally
			cmd.Dispose()
			
		End Try
	End Function
	''' <summary>
	''' Inserts the current field values, so the four key properties must be set first. It returns
	''' True only if the insert reports an affected row.
	''' </summary>
	Function Incluir() As Boolean
		Incluir = False
		Try
			gSQL = "INSERT INTO MovimentoNFeSaidaCancelada ( Empresa, Data, Serie, Numero, [Data do Cancelamento], "
			gSQL = gSQL & "Justificativa, [Numero da NFe], [Numero do Lote], [Numero da Recepcao], [Numero do Protocolo], "
			gSQL = gSQL & "[Etapa Concluida] ) VALUES ( "
			' With first argument 1 each helper call adds a value and then the separator, so the
			' last call closes the VALUES list with " )".
			sqlNumero(1, Empresa.ToString, ", ")
			sqlData(1, Data.ToString, ", ")
			sqlTexto(1, Serie, ", ")
			sqlNumero(1, Numero.ToString, ", ")
			sqlData(1, DataCancelamento.ToString, ", ")
			sqlTexto(1, Justificativa, ", ")
			sqlTexto(1, NumeroNFe, ", ")
			sqlTexto(1, CStr(NumeroLote), ", ")
			sqlTexto(1, CStr(NumeroRecepcao), ", ")
			sqlTexto(1, CStr(NumeroProtocolo), ", ")
			sqlNumero(1, EtapaConcluida.ToString, " )")
			
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Incluir = True
			Else
				CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "Err.Description", gSQL)
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
			
		Finally
			cmd.Dispose()
			
		End Try
	End Function
	''' <summary>
	''' Moves to the record just before the current one in the order Data, Serie, Numero. Rows of
	''' the same Empresa up to the current date are read newest first; the scan skips rows until it
	''' meets the current key, and the next row read is loaded. For example, with rows (day 1, A,
	''' 1), (day 1, A, 2) and (day 2, A, 1) and current (day 1, A, 2), the descending read gives
	''' (day 2, A, 1), then the match, then (day 1, A, 1), which is loaded. If the current key is
	''' not found or is the oldest, it returns False and the fields keep their values.
	''' </summary>
	Function LocalizarAnterior() As Boolean
		Dim vAchou As Boolean = False
		LocalizarAnterior = False
		Dim vCondicao As String = " WHERE Empresa = " & mEmpresa
		vCondicao = vCondicao & " AND Data <= " & PreparaData(mData)
		gSQL = PreparaSQL(vCondicao, "ORDER BY Data DESC, Serie DESC, Numero DESC")
		' Called with no Top, no read and no close, so the reader stays open for the loop below,
		' and this method closes it.
		If Localizar(0, False, False, False) Then
			Do While drTabela.Read
				If Not vAchou Then
					If (drTabela("Data") = mData) And (drTabela("Serie") = mSerie) And (drTabela("Numero") = mNumero) Then
						vAchou = True
					End If
				Else
					LocalizarAnterior = True
					AtribuiValor()
					Exit Do
				End If
			Loop
		End If
		' Closing the reader before Cancel and Dispose releases the reader that Localizar left
		' open.
		If drTabela IsNot Nothing Then drTabela.Close()
		cmd.Cancel()
		cmd.Dispose()
	End Function
	''' <summary>
	''' Exact key lookup with Top 1. On success the row is loaded into the fields and the reader is
	''' closed.
	''' </summary>
	Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
		LocalizarCodigo = False
		Dim vCondicao As String = " WHERE Empresa = " & pEmpresa
		vCondicao = vCondicao & " AND Data = " & PreparaData(pData)
		vCondicao = vCondicao & " AND Serie = " & PreparaTexto(pSerie)
		vCondicao = vCondicao & " AND Numero = " & pNumero
		gSQL = PreparaSQL(vCondicao, "")
		LocalizarCodigo = Localizar(1, True, True, True)
	End Function
	''' <summary>
	''' Uses the Empresa already in the object, unlike LocalizarUltimo, which takes it as a
	''' parameter.
	''' </summary>
	Function LocalizarPrimeiro() As Boolean
		LocalizarPrimeiro = False
		Dim vCondicao As String = " WHERE Empresa = " & mEmpresa
		gSQL = PreparaSQL(vCondicao, "ORDER BY Data ASC, Serie ASC, Numero ASC")
		LocalizarPrimeiro = Localizar(1, True, True, True)
	End Function
	''' <summary>
	''' The mirror of LocalizarAnterior. It reads ascending from the current date, finds the current
	''' key, and loads the row after it. It returns False when the current record is the last one or
	''' is not found.
	''' </summary>
	Function LocalizarProximo() As Boolean
		Dim vAchou As Boolean = False
		LocalizarProximo = False
		Dim vCondicao As String = " WHERE Empresa = " & mEmpresa
		vCondicao = vCondicao & " AND Data >= " & PreparaData(mData)
		gSQL = PreparaSQL(vCondicao, "ORDER BY Data ASC, Serie ASC, Numero ASC")
		If Localizar(0, False, False, False) Then
			Do While drTabela.Read
				If Not vAchou Then
					If (drTabela("Data") = mData) And (drTabela("Serie") = mSerie) And (drTabela("Numero") = mNumero) Then
						vAchou = True
					End If
				Else
					LocalizarProximo = True
					AtribuiValor()
					Exit Do
				End If
			Loop
		End If
		If drTabela IsNot Nothing Then drTabela.Close()
		cmd.Cancel()
		cmd.Dispose()
	End Function
	''' <summary>
	''' Loads the newest record of the given Empresa by descending order with Top 1.
	''' </summary>
	Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
		LocalizarUltimo = False
		Dim vCondicao As String = " WHERE Empresa = " & pEmpresa
		gSQL = PreparaSQL(vCondicao, "ORDER BY Data DESC, Serie DESC, Numero DESC")
		LocalizarUltimo = Localizar(1, True, True, True)
	End Function
	''' <summary>
	''' Runs any query text into a DataSet table named MovimentoNFeSaidaCancelada. On error it logs
	''' and returns an empty DataSet, so the result is never Nothing.
	''' </summary>
	Function MontaDS(ByVal pSQL As String) As DataSet
		Dim vDS As New DataSet
		Try
			daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(vDS, "MovimentoNFeSaidaCancelada")
			MontaDS = vDS
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
			vDS = New DataSet
			MontaDS = vDS
		Finally
			
		End Try
	End Function
	''' <summary>
	''' Copies the reader's current row into the properties. xLocal records the step reached, so the
	''' log shows which column failed. After a failure, the earlier fields hold the new row's values
	''' and the later ones keep their old values.
	''' </summary>
	Private Sub AtribuiValor()
		Dim xLocal As Short
		Try
			xLocal = 1
			Empresa = drTabela("Empresa")
			xLocal = 2
			Data = drTabela("Data")
			xLocal = 3
			Serie = drTabela("Serie")
			xLocal = 4
			Numero = drTabela("Numero")
			xLocal = 5
			If IsDBNull(drTabela("Data do Cancelamento")) Then
				' A null cancellation date becomes the time-only string converted to Date, which
				' is midnight on the default date.
				DataCancelamento = "00:00:00"
			Else
				DataCancelamento = drTabela("Data do Cancelamento")
			End If
			xLocal = 6
			Justificativa = drTabela("Justificativa")
			xLocal = 7
			NumeroNFe = drTabela("Numero da NFe")
			xLocal = 8
			NumeroLote = drTabela("Numero do Lote")
			xLocal = 9
			NumeroRecepcao = drTabela("Numero da Recepcao")
			xLocal = 10
			NumeroProtocolo = drTabela("Numero do Protocolo")
			xLocal = 11
			EtapaConcluida = drTabela("Etapa Concluida")
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
			
			
		End Try
	End Sub
	''' <summary>
	''' pQtdRegistro above zero limits the rows with Top. pLeRegistro reads the first row, and the
	''' result is then True only if a row exists; without it the result is True as soon as the query
	''' runs. pAtribuiValor loads that row, and pFecha closes the reader and command. Any exception
	''' gives False.
	''' </summary>
	Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
		Localizar = False
		Dim vPos As Short = Len(gSQL)
		If pQtdRegistro > 0 Then
			' Puts " Top n" after the first six characters, the SELECT keyword. With n = 1,
			' "SELECT Empresa, ..." becomes "SELECT Top 1 Empresa, ...".
			gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, vPos - 6)
		End If
		Try
			
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader
			If pLeRegistro Then
				If (drTabela.Read) Then
					Localizar = True
					If pAtribuiValor Then AtribuiValor()
				End If
			Else
				Localizar = True
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
			
		Finally
			If pFecha Then
				If drTabela IsNot Nothing Then drTabela.Close()
				cmd.Dispose()
			End If
			
		End Try
	End Function
	''' <summary>
	''' Trim drops the trailing space left when no ORDER BY text is given. pCondicao must start with
	''' its own WHERE.
	''' </summary>
	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
		PreparaSQL = Trim("SELECT Empresa, Data, Serie, Numero, [Data do Cancelamento], Justificativa, [Numero da NFe], [Numero do Lote], [Numero da Recepcao], [Numero do Protocolo], [Etapa Concluida] FROM MovimentoNFeSaidaCancelada " & pCondicao & " " & pTipoOrdem)
	End Function
End Class
