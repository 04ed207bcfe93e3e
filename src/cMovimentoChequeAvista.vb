' Reads and writes rows of the Movimento_Cheque_Avista table over the shared connection gConn,
' holding one row in its properties. Lookups and navigation (first, last, previous, next) build a
' SELECT into the global gSQL and run it through Localizar and AtualizaRecordset into the shared
' reader drTabela. AtribuiValor then copies the found row, and the caller closes the reader and
' disposes cmd. Incluir, Alterar and Excluir each run one command and return True when at least
' one row is affected, showing any error in a message box. Because gSQL, cmd and drTabela are
' shared, each query finishes with its reader before the next one starts.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Public Class cMovimentoChequeAvista
	
	''' <summary>
	''' A row's key is Empresa, DataEmissao, Periodo, TipoMovimento and OrdemDigitacao together.
	''' LocalizarCodigo, Alterar and Excluir match on all five, and navigation orders by them in
	''' that sequence.
	''' </summary>
	Private mEmpresa As Short
	Private mDataEmissao As Date
	Private mPeriodo As String
	Private mTipoMovimento As String
	Private mValor As Decimal
	Private mOrdemDigitacao As Short
	Private mCodigoBarra1 As String
	Private mCodigoBarra2 As String
	Private mCodigoBarra3 As String
	
	Dim daTabela As OleDb.OleDbDataAdapter
	''' <summary>
	''' AtualizaRecordset sets this reader and command, and the calling method closes the reader and
	''' disposes the command once it has copied what it needs.
	''' </summary>
	Dim drTabela As OleDb.OleDbDataReader
	Dim cmd As OleDb.OleDbCommand
	
	Public Property Empresa() As Short
		Get
			Empresa = mEmpresa
		End Get
		Set(ByVal Value As Short)
			mEmpresa = Value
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
	
	Public Property Valor() As Decimal
		Get
			Valor = mValor
		End Get
		Set(ByVal Value As Decimal)
			mValor = Value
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
	
	Public Property CodigoBarra1() As String
		Get
			CodigoBarra1 = mCodigoBarra1
		End Get
		Set(ByVal Value As String)
			mCodigoBarra1 = Value
		End Set
	End Property
	
	Public Property CodigoBarra2() As String
		Get
			CodigoBarra2 = mCodigoBarra2
		End Get
		Set(ByVal Value As String)
			mCodigoBarra2 = Value
		End Set
	End Property
	
	Public Property CodigoBarra3() As String
		Get
			CodigoBarra3 = mCodigoBarra3
		End Get
		Set(ByVal Value As String)
			mCodigoBarra3 = Value
		End Set
	End Property
	
	''' <summary>
	''' On a match the properties are overwritten. Otherwise they keep their previous values and the
	''' result is False.
	''' </summary>
	Public Function LocalizarCodigo(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, ByVal nPeriodo As String, ByVal nTipoMovimento As String, ByVal nOrdemDigitacao As Short) As Boolean
		
		Dim xSQL As String
		
		LocalizarCodigo = False
		
		xSQL = " WHERE Empresa = " & CStr(nEmpresa)
		xSQL = xSQL & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
		xSQL = xSQL & " AND Periodo = " & PreparaTexto(nPeriodo)
		xSQL = xSQL & " AND [Tipo do Movimento] = " & PreparaTexto(nTipoMovimento)
		xSQL = xSQL & " AND [Ordem da Digitacao] = " & CStr(nOrdemDigitacao)
		
		gSQL = PreparaSQL(xSQL, "")
		
		' With TOP 1 and read-first, drTabela sits on the matching row when this returns True.
		If Localizar(1, True) Then
			LocalizarCodigo = True
			AtribuiValor()
		End If
		
		' drTabela is Nothing here only if the query threw, since AtualizaRecordset clears it
		' before executing.
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	''' <summary>
	''' The current key comes from the properties, not from arguments.
	''' </summary>
	Public Function LocalizarAnterior() As Boolean
		
		Dim xSQL As String
		
		Dim nFlag As Boolean
		
		LocalizarAnterior = False
		
		nFlag = False
		
		xSQL = " WHERE Empresa = " & CStr(mEmpresa)
		' This is a lexicographic "less than or equal" on the key, so the current row itself is
		' included. With OrdemDigitacao 3 and rows 1 to 5 sharing the other key parts, rows 3, 2
		' and 1 come back, then earlier periods or dates.
		xSQL = xSQL & " AND ([Data de Emissao] < " & PreparaData(mDataEmissao)
		xSQL = xSQL & " OR ([Data de Emissao] = " & PreparaData(mDataEmissao) & " AND (Periodo < " & PreparaTexto(mPeriodo)
		xSQL = xSQL & " OR (Periodo = " & PreparaTexto(mPeriodo) & " AND ([Tipo do Movimento] < " & PreparaTexto(mTipoMovimento)
		xSQL = xSQL & " OR ([Tipo do Movimento] = " & PreparaTexto(mTipoMovimento) & " AND [Ordem da Digitacao] <= " & CStr(mOrdemDigitacao) & "))))))"
		
		gSQL = PreparaSQL(xSQL, "ORDER BY Empresa DESC, [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC, [Ordem da Digitacao] DESC")
		
		' Reads up to 55 rows in descending key order, starting at the current record. The row
		' after it is the previous record. If the current record is the last one, the result is
		' False.
		If Localizar(55, False) Then
			Do While drTabela.Read()
				If nFlag = False Then
					' Empresa is not compared because the WHERE already fixes it. If the current
					' row no longer exists, nFlag never turns True and the result stays False.
					If drTabela("Data de Emissao") = mDataEmissao And drTabela("Tipo do Movimento") = mTipoMovimento And drTabela("Periodo") = mPeriodo And drTabela("Ordem da Digitacao") = mOrdemDigitacao Then
						nFlag = True
					End If
				Else
					LocalizarAnterior = True
					Exit Do
				End If
			Loop 
		End If
		
		' This runs while the reader is still on the row found by the loop, before it is closed
		' below.
		If LocalizarAnterior Then
			AtribuiValor()
		End If
		
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	Public Function LocalizarNome(ByVal nNome As String) As Boolean
		
		Dim xSQL As String
		
		LocalizarNome = False
		
		xSQL = " WHERE Nome = " & PreparaTexto(nNome)
		
		gSQL = PreparaSQL(xSQL, "")
		
		If Localizar(1, True) Then
			LocalizarNome = True
			AtribuiValor()
		End If
		
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	''' <summary>
	''' Empresa comes from the property, so it must be set before calling. TOP 1 in ascending order
	''' picks the company's smallest key.
	''' </summary>
	Public Function LocalizarPrimeiro() As Boolean
		
		Dim xSQL As String
		
		LocalizarPrimeiro = False
		
		xSQL = " WHERE Empresa = " & CStr(mEmpresa)
		
		gSQL = PreparaSQL(xSQL, "ORDER BY Empresa ASC, [Data de Emissao] ASC, Periodo ASC, [Tipo do Movimento] ASC, [Ordem da Digitacao] ASC")
		
		If Localizar(1, True) Then
			LocalizarPrimeiro = True
			AtribuiValor()
		End If
		
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	''' <summary>
	''' The filter is "greater than or equal" and the order ascending. With OrdemDigitacao 3 among
	''' rows 1 to 5, rows 3, 4 and 5 come back and row 4 is loaded.
	''' </summary>
	Public Function LocalizarProximo() As Boolean
		
		Dim xSQL As String
		
		Dim nFlag As Boolean
		
		LocalizarProximo = False
		
		nFlag = False
		
		xSQL = " WHERE Empresa = " & CStr(mEmpresa)
		xSQL = xSQL & " AND ([Data de Emissao] > " & PreparaData(mDataEmissao)
		xSQL = xSQL & " OR ([Data de Emissao] = " & PreparaData(mDataEmissao) & " AND (Periodo > " & PreparaTexto(mPeriodo)
		xSQL = xSQL & " OR (Periodo = " & PreparaTexto(mPeriodo) & " AND ([Tipo do Movimento] > " & PreparaTexto(mTipoMovimento)
		xSQL = xSQL & " OR ([Tipo do Movimento] = " & PreparaTexto(mTipoMovimento) & " AND [Ordem da Digitacao] >= " & CStr(mOrdemDigitacao) & "))))))"
		
		gSQL = PreparaSQL(xSQL, "ORDER BY Empresa ASC, [Data de Emissao] ASC, Periodo ASC, [Tipo do Movimento] ASC, [Ordem da Digitacao] ASC")
		
		' The same scan as LocalizarAnterior, in ascending order. The filter starts at the current
		' key, so the current record is the first row returned.
		If Localizar(55, False) Then
			Do While drTabela.Read()
				If nFlag = False Then
					If drTabela("Data de Emissao") = mDataEmissao And drTabela("Tipo do Movimento") = mTipoMovimento And drTabela("Periodo") = mPeriodo And drTabela("Ordem da Digitacao") = mOrdemDigitacao Then
						nFlag = True
					End If
				Else
					LocalizarProximo = True
					Exit Do
				End If
			Loop 
		End If
		
		If LocalizarProximo Then
			AtribuiValor()
		End If
		
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	''' <summary>
	''' Unlike LocalizarPrimeiro, the company comes from the argument. Descending order with TOP 1
	''' yields the largest key.
	''' </summary>
	Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean
		
		Dim xSQL As String
		
		LocalizarUltimo = False
		
		xSQL = " WHERE Empresa = " & CStr(nEmpresa)
		
		gSQL = PreparaSQL(xSQL, "ORDER BY Empresa DESC, [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC, [Ordem da Digitacao] DESC")
		
		If Localizar(1, True) Then
			LocalizarUltimo = True
			AtribuiValor()
		End If
		
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	Public Function Incluir() As Boolean
		
		Dim nTotReg As Integer
		
		Incluir = False
		Try
			' This must run before gSQL is built below, because ProximoRegistro overwrites gSQL
			' and uses cmd and drTabela for its own query.
			mOrdemDigitacao = ProximoRegistro(mEmpresa)
			
			gSQL = "INSERT INTO Movimento_Cheque_Avista ( Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], Valor, "
			gSQL = gSQL & "[Ordem da Digitacao], [Codigo de Barra 1], [Codigo de Barra 2], [Codigo de Barra 3] ) VALUES ( "
			
			sqlNumero(1, CStr(mEmpresa), ", ")
			sqlData(1, CStr(mDataEmissao), ", ")
			sqlTexto(1, mPeriodo, ", ")
			sqlTexto(1, mTipoMovimento, ", ")
			sqlValor(1, CStr(mValor), ", ")
			sqlNumero(1, CStr(mOrdemDigitacao), ", ")
			sqlTexto(1, mCodigoBarra1, ", ")
			sqlTexto(1, mCodigoBarra2, ", ")
			sqlTexto(1, mCodigoBarra3, " )")
			
			' The command text is whatever gSQL holds after the sqlNumero, sqlData, sqlTexto and
			' sqlValor calls above.
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			
			nTotReg = cmd.ExecuteNonQuery
			
			If nTotReg > 0 Then
				Incluir = True
			End If
			
		Catch 
			
			MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
			
		Finally
			
			cmd.Dispose()
			
		End Try
		
	End Function
	
	''' <summary>
	''' The row located by the argument key receives all current property values, so its key may
	''' change. Passing OrdemDigitacao 3 while the property holds 7 renumbers that row to 7.
	''' </summary>
	Public Function Alterar(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, ByVal nPeriodo As String, ByVal nTipoMovimento As String, ByVal nOrdemDigitacao As Short) As Boolean
		
		Dim nTotReg As Integer
		
		Alterar = False
		Try
			
			gSQL = "UPDATE Movimento_Cheque_Avista SET "
			sqlNumero(2, "Empresa = ", CStr(mEmpresa))
			sqlData(2, ", [Data de Emissao] = ", CStr(mDataEmissao))
			sqlTexto(2, ", Periodo = ", mPeriodo)
			sqlTexto(2, ", [Tipo do Movimento] = ", mTipoMovimento)
			sqlValor(2, ", Valor = ", CStr(mValor))
			sqlNumero(2, ", [Ordem da Digitacao] = ", CStr(mOrdemDigitacao))
			sqlTexto(2, ", [Codigo de Barra 1] = ", mCodigoBarra1)
			sqlTexto(2, ", [Codigo de Barra 2] = ", mCodigoBarra2)
			sqlTexto(2, ", [Codigo de Barra 3] = ", mCodigoBarra3)
			
			' The WHERE uses the arguments rather than the properties, so it finds the row as it
			' was before the SET.
			gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
			gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
			gSQL = gSQL & " AND Periodo = " & PreparaTexto(nPeriodo)
			gSQL = gSQL & " AND [Tipo do Movimento] = " & PreparaTexto(nTipoMovimento)
			gSQL = gSQL & " AND [Ordem da Digitacao] = " & CStr(nOrdemDigitacao)
			
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			
			nTotReg = cmd.ExecuteNonQuery
			
			If nTotReg > 0 Then
				Alterar = True
			End If
			
		Catch 
			
			MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
			
		Finally
			
			cmd.Dispose()
			
		End Try
		
	End Function
	
	''' <summary>
	''' The properties are left untouched.
	''' </summary>
	Public Function Excluir(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, ByVal nPeriodo As String, ByVal nTipoMovimento As String, ByVal nOrdemDigitacao As Short) As Boolean
		
		Dim nTotReg As Integer
		
		Excluir = False
		
		Try
			
			gSQL = "DELETE FROM Movimento_Cheque_Avista"
			gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
			gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
			gSQL = gSQL & " AND Periodo = " & PreparaTexto(nPeriodo)
			gSQL = gSQL & " AND [Tipo do Movimento] = " & PreparaTexto(nTipoMovimento)
			gSQL = gSQL & " AND [Ordem da Digitacao] = " & CStr(nOrdemDigitacao)
			
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			
			nTotReg = cmd.ExecuteNonQuery
			
			If nTotReg > 0 Then
				Excluir = True
			End If
			
		Catch 
			
			MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
			
		Finally
			
			cmd.Dispose()
			
		End Try
		
	End Function
	
	''' <summary>
	''' Trim drops the trailing space left when xTipoOrdem is empty. The text starts with SELECT,
	''' which AtualizaRecordset relies on when it inserts TOP.
	''' </summary>
	Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
		
		PreparaSQL = Trim("SELECT Empresa, [Data de Emissao], Periodo, [Tipo do Movimento], Valor, [Ordem da Digitacao], [Codigo de Barra 1], [Codigo de Barra 2], [Codigo de Barra 3] FROM Movimento_Cheque_Avista " & xCondicao & " " & xTipoOrdem)
		
	End Function
	
	''' <summary>
	''' Takes the company from nEmpresa but the date, period and movement type from the properties.
	''' With existing orders 1, 2 and 5 the result is 6; with none it is 1.
	''' </summary>
	Public Function ProximoRegistro(ByVal nEmpresa As Short) As Integer
		
		ProximoRegistro = 1
		
		gSQL = ""
		gSQL = gSQL & "SELECT [Ordem da Digitacao]"
		gSQL = gSQL & "     FROM Movimento_Cheque_Avista"
		gSQL = gSQL & "    WHERE Empresa = " & CStr(nEmpresa)
		gSQL = gSQL & "      AND [Data de Emissao] = " & PreparaData(mDataEmissao)
		gSQL = gSQL & "      AND Periodo = " & PreparaTexto(mPeriodo)
		gSQL = gSQL & "      AND [Tipo do Movimento] = " & PreparaTexto(mTipoMovimento)
		gSQL = gSQL & " ORDER BY [Ordem da Digitacao] DESC"
		
		If Localizar(1, True) Then
			ProximoRegistro = drTabela("Ordem da Digitacao") + 1
		End If
		
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	Public Function TotalPeriodo(ByVal nEmpresa As Short, ByVal nDataEmissao As Date, ByVal nPeriodo As String, ByVal nTipoMovimento As String) As Decimal
		
		TotalPeriodo = 0
		
		gSQL = "SELECT SUM(Valor) AS Total FROM Movimento_Cheque_Avista"
		gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
		gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(nDataEmissao)
		gSQL = gSQL & " AND Periodo = " & PreparaTexto(nPeriodo)
		gSQL = gSQL & " AND [Tipo do Movimento] = " & PreparaTexto(nTipoMovimento)
		
		' A count of zero skips TOP. The aggregate yields one row whose Total is DBNull when
		' nothing matches, and then the result stays 0.
		If Localizar(0, True) Then
			If Not IsDBNull(drTabela("Total")) Then
				TotalPeriodo = drTabela("Total")
			End If
		End If
		
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	''' <summary>
	''' When xLeRegistro is True the reader is advanced to the first row, and the result is False if
	''' there is none. When it is False the reader stays before the first row so the caller loops
	''' with Read.
	''' </summary>
	Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
		
		Dim nLen As Short
		
		AtualizaRecordset = False
		
		nLen = Len(gSQL)
		If xQtdRegistro > 0 Then
			' TOP is spliced in after the first six characters, which must be SELECT. "SELECT
			' Empresa, ..." with 55 becomes "SELECT TOP 55 Empresa, ...".
			gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, nLen - 6)
		End If
		
		Try
			' The reader is cleared first so that, if ExecuteReader throws, callers see Nothing
			' and skip closing a stale reader.
			drTabela = Nothing
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader
			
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
	''' The reader must be on a row. Option Strict Off lets each Object value convert implicitly to
	''' its property type.
	''' </summary>
	Private Sub AtribuiValor()
		Empresa = drTabela("Empresa")
		DataEmissao = drTabela("Data de Emissao")
		Periodo = drTabela("Periodo")
		TipoMovimento = drTabela("Tipo do Movimento")
		Valor = drTabela("Valor")
		OrdemDigitacao = drTabela("Ordem da Digitacao")
		CodigoBarra1 = drTabela("Codigo de Barra 1")
		CodigoBarra2 = drTabela("Codigo de Barra 2")
		CodigoBarra3 = drTabela("Codigo de Barra 3")
	End Sub
	
	''' <summary>
	''' Every lookup in the class goes through this wrapper.
	''' </summary>
	Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
		
		Localizar = False
		
		If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
			Localizar = True
		End If
		
	End Function
End Class
