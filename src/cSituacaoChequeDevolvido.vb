''' <summary>
''' Holds one row of the Situacao_Cheque_Devolvido table, a code and a name, and moves it between
''' these properties and the database through the shared connection gConn. Each lookup writes a
''' SELECT from PreparaSQL into the shared gSQL, and Localizar runs it as a TOP 1 query through
''' AtualizaRecordset, copying the first row into the properties with AtribuiValor. The previous and
''' next lookups start from the code currently held, so a record should be loaded first. Incluir,
''' Alterar and Excluir build their own SQL, show any error in a message box and then return False.
''' </summary>
Public Class cSituacaoChequeDevolvido
	Private mCodigo As Int16
	Private mNome As String
	Private daTabela As OleDb.OleDbDataAdapter
	Private drTabela As OleDb.OleDbDataReader
	Private cmd As OleDb.OleDbCommand

	Property Codigo() As Int16
		Get
			Codigo = mCodigo
		End Get
		Set(ByVal pCodigo As Int16)
			mCodigo = pCodigo
		End Set
	End Property

	Property Nome() As String
		Get
			Nome = mNome
		End Get
		Set(ByVal pNome As String)
			mNome = pNome
		End Set
	End Property

	Public Function LocalizarCodigo(ByVal pCodigo As Int16) As Boolean
		Dim mRetorno As Boolean = False

		' Only an exact code match returns a row; when none does, the properties keep their
		' current values.
		gSQL = PreparaSQL("WHERE Codigo = " & CStr(pCodigo), "")
		mRetorno = Localizar(1)
		Return mRetorno
	End Function

	Public Function LocalizarAnterior() As Boolean
		Dim mRetorno As Boolean = False

		' Filtering below the held code and sorting descending makes the first row the nearest
		' lower code; when no lower code exists, the result is False and nothing changes.
		gSQL = PreparaSQL("WHERE Codigo < " & CStr(mCodigo), "ORDER BY Codigo DESC")
		mRetorno = Localizar(1)
		Return mRetorno
	End Function

	Public Function LocalizarNome(ByVal pNome As String) As Boolean
		Dim mRetorno As Boolean = False

		gSQL = PreparaSQL("WHERE Nome = " & PreparaTexto(pNome), "")
		mRetorno = Localizar(1)
		Return mRetorno
	End Function

	Public Function LocalizarPrimeiro() As Boolean
		Dim mRetorno As Boolean = False

		' Codes of zero or less are never reached by this lookup.
		gSQL = PreparaSQL("WHERE Codigo > " & CStr(0), "ORDER BY Codigo ASC")
		mRetorno = Localizar(1)
		Return mRetorno
	End Function

	Public Function LocalizarProximo() As Boolean
		Dim mRetorno As Boolean = False

		gSQL = PreparaSQL("WHERE Codigo > " & CStr(mCodigo), "ORDER BY Codigo ASC")
		mRetorno = Localizar(1)
		Return mRetorno
	End Function

	Public Function LocalizarUltimo() As Boolean
		Dim mRetorno As Boolean = False

		' Codes of 9999 and above are skipped by this lookup, although Int16 allows values up to
		' 32767.
		gSQL = PreparaSQL("WHERE Codigo < " & CStr(9999), "ORDER BY Codigo DESC")
		mRetorno = Localizar(1)
		Return mRetorno
	End Function

	Public Function Incluir() As Boolean
		Dim mRetorno As Boolean = False

		Try
			gSQL = "INSERT INTO Situacao_Cheque_Devolvido ( Codigo, Nome ) VALUES ( "
			sqlNumero(1, CStr(mCodigo), ", ")
			sqlTexto(1, mNome, " )")

			cmd = New OleDb.OleDbCommand(gSQL, gConn)

			If cmd.ExecuteNonQuery() > 0 Then mRetorno = True
		Catch
			MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try

		Return mRetorno
	End Function

	Public Function Alterar(ByVal pCodigo As Int16) As Boolean
		Dim mRetorno As Boolean = False

		Try
			gSQL = "UPDATE Situacao_Cheque_Devolvido SET "
			' Only the name is rewritten, and the row is chosen by pCodigo rather than by the held
			' Codigo.
			sqlTexto(2, "Nome = ", mNome)
			gSQL = gSQL & " WHERE Codigo = " & CStr(pCodigo)

			cmd = New OleDb.OleDbCommand(gSQL, gConn)

			If cmd.ExecuteNonQuery() > 0 Then mRetorno = True
		Catch
			MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try

		Return mRetorno
	End Function

	Public Function Excluir(ByVal pCodigo As Int16) As Boolean
		Dim mRetorno As Boolean = False

		Try
			gSQL = "DELETE FROM Situacao_Cheque_Devolvido"
			gSQL = gSQL & " WHERE Codigo = " & CStr(pCodigo)

			cmd = New OleDb.OleDbCommand(gSQL, gConn)

			' The result is True only when a row was affected, so a code that is absent gives
			' False without a message.
			If cmd.ExecuteNonQuery() > 0 Then mRetorno = True
		Catch
			MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try

		Return mRetorno
	End Function

	Public Function MontaDS(ByVal pSQL As String) As DataSet
		Dim ds As New DataSet()

		Try
			daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(ds, "Situacao_Cheque_Devolvido")
			Return ds
		Catch
			MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
		End Try
	End Function

	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
		Dim mRetorno As String
		' Trim drops the trailing space left when no ordering is given.
		mRetorno = Trim("SELECT Codigo, Nome FROM Situacao_Cheque_Devolvido " & pCondicao & " " & pTipoOrdem)
		Return mRetorno
	End Function

	Private Function AtualizaRecordset(ByVal pQtdRegistro As Int16) As Boolean
		Dim Ret As Boolean = False
		Dim pTam As Int16

		pTam = Len(gSQL)
		If pQtdRegistro > 0 Then
			' Inserts TOP after the first six characters, which hold SELECT, so with 1 the query
			' "SELECT Codigo, Nome ..." becomes "SELECT TOP 1 Codigo, Nome ...". A count of zero
			' or less leaves the query unlimited.
			gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(pQtdRegistro) & Mid(gSQL, 7, pTam - 6)
		End If

		Try
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			' The reader is left open so that AtribuiValor can read the current row, and Localizar
			' closes it afterwards.
			drTabela = cmd.ExecuteReader()
			If drTabela.Read() = True Then Ret = True
		Catch
			MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try

		Return Ret
	End Function

	Private Sub AtribuiValor()
		Codigo = drTabela("Codigo")
		Nome = drTabela("Nome")
	End Sub

	Private Function Localizar(ByVal pQtdRegistro As Int16) As Boolean
		Dim mRetorno As Boolean = False

		If AtualizaRecordset(pQtdRegistro) = True Then
			mRetorno = True
			AtribuiValor()
		End If
		' The reader is closed and the command disposed after the values are copied, whether or
		' not a row was found.
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()

		Return mRetorno
	End Function
End Class
