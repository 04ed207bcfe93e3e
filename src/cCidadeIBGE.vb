Imports System.Data.OleDb

''' <summary>
''' Maps one CidadeIBGE row to the Codigo, Nome and UF fields; each command method builds its SQL
''' text in the shared gSQL and runs it on gConn.
''' </summary>
Public Class cCidadeIBGE
	Private mCodigo As String
	Private mNome As String
	Private mUF As String

	''' <summary>
	''' These three are reassigned on every call and shared by all methods, so calls on one instance
	''' must not overlap.
	''' </summary>
	Private daTabela As OleDbDataAdapter
	Private drTabela As OleDbDataReader
	Private cmd As OleDbCommand

	Public Property Codigo() As String
		Get
			Codigo = mCodigo
		End Get
		Set(ByVal Value As String)
			mCodigo = Value
		End Set
	End Property

	Public Property Nome() As String
		Get
			Nome = mNome
		End Get
		Set(ByVal Value As String)
			mNome = Value
		End Set
	End Property

	Public Property UF() As String
		Get
			UF = mUF
		End Get
		Set(ByVal Value As String)
			mUF = Value
		End Set
	End Property

	''' <summary>
	''' pCodigo is the key before the change, so the SET clause can also replace Codigo with
	''' mCodigo. The result is True only when a row was updated; zero rows is logged and gives
	''' False.
	''' </summary>
	Public Function Alterar(ByVal pCodigo As String) As Boolean
		Alterar = False
		Try
			gSQL = "UPDATE CidadeIBGE SET "
			sqlTexto(2, "Codigo = ", mCodigo)
			sqlTexto(2, ", Nome = ", mNome)
			sqlTexto(2, ", UF = ", mUF)
			' The WHERE clause must follow the SET pieces, because each sqlTexto call appends to
			' gSQL in order.
			gSQL = gSQL & " WHERE Codigo = " & PreparaTexto(pCodigo)
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Alterar = True
			Else
				CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", Err.Description, gSQL)
			End If
		Catch
			CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
		Finally
			cmd.Dispose()
		End Try
	End Function

	''' <summary>
	''' The result is True only when at least one row with pCodigo was deleted.
	''' </summary>
	Public Function Excluir(ByVal pCodigo As String) As Boolean
		Excluir = False
		Try
			gSQL = "DELETE FROM CidadeIBGE"
			gSQL = gSQL & " WHERE Codigo = " & PreparaTexto(pCodigo)
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Excluir = True
			Else
				CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", Err.Description, gSQL)
			End If
		Catch
			CriaLogRN(Me.GetType.Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)
		Finally
			cmd.Dispose()
		End Try
	End Function

	Public Function Incluir() As Boolean
		Incluir = False
		Try
			' The three sqlTexto calls must keep the column order of this list, and the last one
			' closes the parenthesis.
			gSQL = "INSERT INTO CidadeIBGE ( Codigo, Nome, UF ) VALUES ( "
			sqlTexto(1, Codigo, ", ")
			sqlTexto(1, Nome, ", ")
			sqlTexto(1, UF, " )")
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Incluir = True
			Else
				CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", Err.Description, gSQL)
			End If
		Catch
			CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
		Finally
			cmd.Dispose()
		End Try
	End Function

	''' <summary>
	''' Uses the current mCodigo, so a record must already be loaded. For example, with codes 10, 20
	''' and 30 and the current code 20, the query finds 10.
	''' </summary>
	Public Function LocalizarAnterior() As Boolean
		Dim wCondicao As String
		LocalizarAnterior = False
		wCondicao = " WHERE Codigo < " & PreparaTexto(mCodigo)
		gSQL = PreparaSQL(wCondicao, "ORDER BY Codigo DESC")
		LocalizarAnterior = Localizar(1, True, True, True)
	End Function

	Public Function LocalizarCodigo(ByVal pCodigo As String) As Boolean
		Dim wCondicao As String
		LocalizarCodigo = False
		wCondicao = " WHERE Codigo = " & PreparaTexto(pCodigo)
		gSQL = PreparaSQL(wCondicao, "")
		LocalizarCodigo = Localizar(1, True, True, True)
	End Function

	''' <summary>
	''' Both UF and Nome must match exactly.
	''' </summary>
	Public Function LocalizarNome(ByVal pUF As String, ByVal pNome As String) As Boolean
		Dim wCondicao As String
		wCondicao = " WHERE UF = " & PreparaTexto(pUF)
		wCondicao = wCondicao & "  AND Nome = " & PreparaTexto(pNome)
		LocalizarNome = False
		gSQL = PreparaSQL(wCondicao, "")
		LocalizarNome = Localizar(1, True, True, True)
	End Function

	Public Function LocalizarPrimeiro() As Boolean
		LocalizarPrimeiro = False
		gSQL = PreparaSQL("", "ORDER BY Codigo ASC")
		LocalizarPrimeiro = Localizar(1, True, True, True)
	End Function

	Public Function LocalizarProximo() As Boolean
		Dim wCondicao As String
		LocalizarProximo = False
		wCondicao = " WHERE Codigo > " & PreparaTexto(mCodigo)
		gSQL = PreparaSQL(wCondicao, "ORDER BY Codigo ASC")
		LocalizarProximo = Localizar(1, True, True, True)
	End Function

	Public Function LocalizarUltimo() As Boolean
		LocalizarUltimo = False
		gSQL = PreparaSQL("", "ORDER BY Codigo DESC")
		LocalizarUltimo = Localizar(1, True, True, True)
	End Function

	''' <summary>
	''' The data goes into a table named CidadeIBGE. On failure, a new empty DataSet replaces any
	''' partly filled one.
	''' </summary>
	Public Function MontaDS(ByVal pSQL As String) As DataSet
		MontaDS = New DataSet
		Try
			daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(MontaDS, "CidadeIBGE")
		Catch
			CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
			MontaDS = New DataSet
		End Try
	End Function

	Private Sub AtribuiValor()
		Dim wLocal As Short
		Try
			' wLocal records which column was being read (1 to 3) and is logged as xLocal. Columns
			' read before a failure stay assigned.
			wLocal = 1
			Codigo = drTabela.Item("Codigo")
			wLocal = 2
			Nome = drTabela.Item("Nome")
			wLocal = 3
			UF = drTabela.Item("UF")
		Catch wErro As Exception
			CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & wLocal)
		End Try
	End Sub

	''' <summary>
	''' The result is True when a row was read, or just when the query ran if pLeRegistro is False.
	''' With pFecha False, the reader stays open in drTabela.
	''' </summary>
	Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
		Dim wTamanho As Short
		Localizar = False
		wTamanho = Len(gSQL)
		If pQtdRegistro > 0 Then
			' This puts " Top n" after the first six characters, so gSQL must begin with SELECT.
			' For example, "SELECT Codigo, ..." with 1 becomes "SELECT Top 1 Codigo, ...". A count
			' of 0 leaves gSQL unchanged.
			gSQL = Mid$(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid$(gSQL, 7, wTamanho - 6)
		End If
		Try
			cmd = New OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader()
			If pLeRegistro Then
				If drTabela.Read() Then
					Localizar = True
					If pAtribuiValor Then
						AtribuiValor()
					End If
				End If
			Else
				Localizar = True
			End If
		Catch
			CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
		Finally
			If pFecha Then
				If drTabela IsNot Nothing Then drTabela.Close()
				cmd.Dispose()
			End If
		End Try
	End Function

	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
		' Trim removes the trailing space when pTipoOrdem is empty. pCondicao brings its own
		' leading space.
		PreparaSQL = Trim$("SELECT Codigo, Nome, UF FROM CidadeIBGE " & pCondicao & " " & pTipoOrdem)
	End Function
End Class
