Option Strict Off
Option Explicit On

Public Class cBombaFisica
	' ---------------------------------------------------------------------------------------
	' Propriedades
	' ---------------------------------------------------------------------------------------
	Private mEmpresa As Short
	Private mCodigo As Short
	Private mFabricante As String
	Private mModelo As String
	Private mNumeroSerie As String
	''' <summary>
	''' Saved and loaded through sqlBoolean and the [Leitura Digital] column, unlike the text
	''' fields, which go through sqlTexto.
	''' </summary>
	Private mLeituraDigital As Boolean
	Private mQuantidadeDigitoLeitura As Short
	Private mNumeroLacre As String
	''' <summary>
	''' When the stored column is DBNull, AtribuiValor assigns the string "00:00:00", which Option
	''' Strict Off converts to a time-only Date, so the field holds midnight on Date's minimum day
	''' instead of a database date.
	''' </summary>
	Private mDataAplicacaoLacre As Date
	
	Public Property Empresa() As Short
		Get
			Empresa = mEmpresa
		End Get
		Set(ByVal Value As Short)
			mEmpresa = Value
		End Set
	End Property
	
	Public Property Codigo() As Short
		Get
			Codigo = mCodigo
		End Get
		Set(ByVal Value As Short)
			mCodigo = Value
		End Set
	End Property
	
	Public Property Fabricante() As String
		Get
			Fabricante = mFabricante
		End Get
		Set(ByVal Value As String)
			mFabricante = Value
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
	
	Public Property NumeroSerie() As String
		Get
			NumeroSerie = mNumeroSerie
		End Get
		Set(ByVal Value As String)
			mNumeroSerie = Value
		End Set
	End Property
	
	Public Property LeituraDigital() As Boolean
		Get
			LeituraDigital = mLeituraDigital
		End Get
		Set(ByVal Value As Boolean)
			mLeituraDigital = Value
		End Set
	End Property
	
	Public Property QuantidadeDigitoLeitura() As Short
		Get
			QuantidadeDigitoLeitura = mQuantidadeDigitoLeitura
		End Get
		Set(ByVal Value As Short)
			mQuantidadeDigitoLeitura = Value
		End Set
	End Property
	
	Public Property NumeroLacre() As String
		Get
			NumeroLacre = mNumeroLacre
		End Get
		Set(ByVal Value As String)
			mNumeroLacre = Value
		End Set
	End Property
	
	Public Property DataAplicacaoLacre() As Date
		Get
			DataAplicacaoLacre = mDataAplicacaoLacre
		End Get
		Set(ByVal Value As Date)
			mDataAplicacaoLacre = Value
		End Set
	End Property
	
	' ---------------------------------------------------------------------------------------
	' Objeto de acesso aos dados
	' ---------------------------------------------------------------------------------------
	Private daTabela As OleDb.OleDbDataAdapter
	''' <summary>
	''' Open reader shared by the lookup functions: AtualizaRecordset opens it, AtribuiValor reads
	''' the current row from it, and each public lookup closes it before returning.
	''' </summary>
	Private drTabela As OleDb.OleDbDataReader
	''' <summary>
	''' Command reused by every statement in the class; each public function disposes it in its own
	''' cleanup, so only one command is live per call.
	''' </summary>
	Private cmd As OleDb.OleDbCommand
	
	' ---------------------------------------------------------------------------------------
	' Funções de manipulação do registro
	' ---------------------------------------------------------------------------------------
	Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
		' Returns True only when the UPDATE touches at least one row; a key with no match returns
		' False without any message.
		Dim Alterado As Boolean = False
		Try
			' The SET clause is built from the current property fields in column order, with mode
			' 2 and the label passed before the value, while Incluir uses mode 1 with the value
			' first and the separator after.
			gSQL = "UPDATE BombaFisica SET "
			sqlTexto(2, "Fabricante = ", mFabricante)
			sqlTexto(2, ", Modelo = ", mModelo)
			sqlTexto(2, ", [Numero de Serie] = ", mNumeroSerie)
			sqlBoolean(2, ", [Leitura Digital] = ", mLeituraDigital)
			sqlNumero(2, ", [Quantidade de Digito da Leitura] = ", mQuantidadeDigitoLeitura)
			sqlTexto(2, ", [Numero do Lacre] = ", mNumeroLacre)
			sqlData(2, ", [Data de Aplicacao do Lacre] = ", mDataAplicacaoLacre)
			' The key comes from the parameters, not from mEmpresa and mCodigo, so the record
			' updated can differ from the one whose fields are held, and Empresa and Codigo
			' themselves are never changed here.
			gSQL = gSQL & " WHERE Empresa = " & pEmpresa
			gSQL = gSQL & " AND Codigo = " & pCodigo

			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			' ExecuteNonQuery gives the count of affected rows, and any positive count counts as
			' success.
			If cmd.ExecuteNonQuery > 0 Then
				Alterado = True
			End If
		Catch ex As Exception
			' On failure the message is shown and the function still returns False, so callers
			' only see the Boolean.
			MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try
		Return Alterado
	End Function

	Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
		' Deletes by the passed key pair; it returns True when a row was removed and False when
		' none matched or an error was shown.
		Dim Excluido As Boolean = False
		Try
			gSQL = "DELETE FROM BombaFisica"
			gSQL = gSQL & " WHERE Empresa = " & pEmpresa
			gSQL = gSQL & " AND Codigo = " & pCodigo
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Excluido = True
			End If
		Catch ex As Exception
			MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try
		Return Excluido
	End Function

	Public Function Incluir() As Boolean
		Dim Incluido As Boolean = False
		Try
			' The column list and the value calls below must stay in the same order, nine columns
			' matched to nine values.
			gSQL = "INSERT INTO BombaFisica ( Empresa, Codigo, Fabricante, "
			gSQL = gSQL & " Modelo, [Numero de Serie], [Leitura Digital], "
			gSQL = gSQL & " [Quantidade de Digito da Leitura], [Numero do Lacre], "
			gSQL = gSQL & " [Data de Aplicacao do Lacre] "
			gSQL = gSQL & " ) VALUES ( "
			' Each call appends one value followed by ", ", and the last one closes the list with
			' " )", which completes the statement.
			sqlNumero(1, mEmpresa, ", ")
			sqlNumero(1, mCodigo, ", ")
			sqlTexto(1, mFabricante, ", ")
			sqlTexto(1, mModelo, ", ")
			sqlTexto(1, mNumeroSerie, ", ")
			sqlBoolean(1, mLeituraDigital, ", ")
			sqlNumero(1, mQuantidadeDigitoLeitura, ", ")
			sqlTexto(1, mNumeroLacre, ", ")
			sqlData(1, mDataAplicacaoLacre, " )")
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Incluido = True
			End If
		Catch ex As Exception
			MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try
		Return Incluido
	End Function

	Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
		Dim Localizado As Boolean = False
		' Numeric keys are concatenated directly into the criterion text, as in "WHERE Empresa = 1
		' AND Codigo = 5".
		Dim Criterio As String = "WHERE Empresa = " & pEmpresa
		Criterio = Criterio & " AND Codigo = " & pCodigo
		gSQL = PreparaSQL(Criterio, "")
		' Limits the query to TOP 1 and reads that row; only on success are the fields
		' overwritten, so a miss leaves the previous record's values in place.
		If Localizar(1, True) Then
			Localizado = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		Return Localizado
	End Function

	''' <summary>
	''' Looks up by [Codigo do Produto] and returns the first row's [Tipo de Combustivel], or ""
	''' when nothing matches; it does not call AtribuiValor, so the property fields stay untouched.
	''' </summary>
	Public Function LocalizarCodigoProduto(ByVal pEmpresa As Short, ByVal pCodigo As Integer) As String
		Dim TipoCombustivel As String = ""
		Dim Criterio As String = "WHERE Empresa = " & pEmpresa
		Criterio = Criterio & " AND [Codigo do Produto] = " & pCodigo
		gSQL = PreparaSQL(Criterio, "")
		If Localizar(1, True) Then
			TipoCombustivel = drTabela("Tipo de Combustivel")
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		Return TipoCombustivel
	End Function

	Public Function LocalizarAnterior() As Boolean
		Dim Localizado As Boolean = False
		' Navigation is relative to the record currently held: with codes 3, 5 and 9 and mCodigo =
		' 5, the filter "Codigo < 5" ordered DESC with TOP 1 returns 3.
		Dim Criterio As String = "WHERE Empresa = " & mEmpresa
		Criterio = Criterio & " AND Codigo < " & mCodigo
		gSQL = PreparaSQL(Criterio, "ORDER BY Codigo DESC")
		If Localizar(1, True) Then
			Localizado = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		Return Localizado
	End Function

	Public Function LocalizarPrimeiro() As Boolean
		Dim Localizado As Boolean = False
		' Uses the held mEmpresa, so Empresa must be set before moving to the first record.
		Dim Criterio As String = "WHERE Empresa = " & mEmpresa
		gSQL = PreparaSQL(Criterio, "ORDER BY Codigo ASC")
		If Localizar(1, True) Then
			Localizado = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		Return Localizado
	End Function

	Public Function LocalizarProximo() As Boolean
		Dim Localizado As Boolean = False
		Dim Criterio As String = "WHERE Empresa = " & mEmpresa
		' With codes 3, 5 and 9 and mCodigo = 5, the filter "Codigo > 5" ordered ASC returns 9; at
		' the last code no row is found and the function returns False.
		Criterio = Criterio & " AND Codigo > " & mCodigo
		gSQL = PreparaSQL(Criterio, "ORDER BY Codigo ASC")
		If Localizar(1, True) Then
			Localizado = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		Return Localizado
	End Function

	Public Function LocalizarTipoCombustivel(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String) As Boolean
		Dim Localizado As Boolean = False
		Dim Criterio As String = "WHERE Empresa = " & pEmpresa
		' The text value goes through PreparaTexto before it is joined to the criterion, whereas
		' numbers are appended as they are.
		Criterio = Criterio & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
		gSQL = PreparaSQL(Criterio, "")
		If Localizar(1, True) Then
			Localizado = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		Return Localizado
	End Function

	Public Function LocalizarTipoCombustivelPreco(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String, ByVal pTipoPreco As String) As Boolean
		Dim Localizado As Boolean = False
		Dim Criterio As String = "WHERE Empresa = " & pEmpresa
		Criterio = Criterio & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
		Criterio = Criterio & " AND [Tipo de Preco] = " & PreparaTexto(pTipoPreco)
		' When several pumps share the fuel and price type, ASC ordering with TOP 1 picks the one
		' with the lowest code.
		gSQL = PreparaSQL(Criterio, "ORDER BY Codigo ASC")
		If Localizar(1, True) Then
			Localizado = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		Return Localizado
	End Function

	''' <summary>
	''' Unlike LocalizarPrimeiro, the company comes from the parameter rather than mEmpresa; after a
	''' hit, AtribuiValor overwrites mEmpresa with the row's value.
	''' </summary>
	Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
		Dim Localizado As Boolean = False
		Dim Criterio As String = "WHERE Empresa = " & pEmpresa
		gSQL = PreparaSQL(Criterio, "ORDER BY Codigo DESC")
		If Localizar(1, True) Then
			Localizado = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		Return Localizado
	End Function

	' ---------------------------------------------------------------------------------------
	' Função que monta um DataSet conforme o SQL passado
	' ---------------------------------------------------------------------------------------
	Public Function MontaDS(ByVal pSQL As String) As System.Data.DataSet
		' Runs any SQL given and fills it into a table named "Bomba"; on error it shows a message
		' and returns Nothing rather than an empty set.
		Dim ds As New System.Data.DataSet()
		Try
			daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(ds, "Bomba")
			Return ds
		Catch ex As Exception
			MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
		End Try
		Return Nothing
	End Function

	' ---------------------------------------------------------------------------------------
	' Funções privadas para atender a funcionalidade da classe
	' ---------------------------------------------------------------------------------------
	Private Sub AtribuiValor()
		Dim xLocal As Short
		
		Try
			' xLocal records which column was being read, so the log entry shows where a
			' conversion failed; fields assigned before that step keep their new values and later
			' ones keep their old values.
			xLocal = 1
			Empresa = drTabela("Empresa")
			xLocal = 2
			Codigo = drTabela("Codigo")
			xLocal = 3
			Fabricante = drTabela("Fabricante")
			xLocal = 4
			Modelo = drTabela("Modelo")
			xLocal = 5
			NumeroSerie = drTabela("Numero de Serie")
			xLocal = 6
			LeituraDigital = drTabela("Leitura Digital")
			xLocal = 7
			QuantidadeDigitoLeitura = drTabela("Quantidade de Digito da Leitura")
			xLocal = 8
			NumeroLacre = drTabela("Numero do Lacre")
			xLocal = 9
			' [Tipo de Combustivel] is selected by PreparaSQL but not stored in any field here;
			' only LocalizarCodigoProduto reads it.
			If IsDBNull(drTabela("Data de Aplicacao do Lacre")) Then
				DataAplicacaoLacre = "00:00:00"
			Else
				DataAplicacaoLacre = drTabela("Data de Aplicacao do Lacre")
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
		End Try
	End Sub

	' o parametro pQtdRegistro indica a quantidade de registros a serem lidos
	' na consulta, caso seja <= 0 indica que não tem limite de registros a
	' serem lidos
	Private Function AtualizaRecordset(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
		Dim OK As Boolean = False
		Dim Tamanho As Short = Len(gSQL)
		' Inserts TOP after the first six characters, so gSQL must begin with "SELECT": "SELECT
		' Empresa, ..." with 1 becomes "SELECT TOP 1 Empresa, ...". A value of zero or less leaves
		' the query unlimited.
		If pQtdRegistro > 0 Then
			gSQL = Mid$(gSQL, 1, 6) & " TOP " & pQtdRegistro & Mid$(gSQL, 7, Tamanho - 6)
		End If
		Try
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			' The reader is left open in drTabela so callers can read the row; closing it is up to
			' the caller.
			drTabela = cmd.ExecuteReader()
			' With pLeRegistro True, success means a row exists and is positioned; with False,
			' success only means the query executed.
			If pLeRegistro Then
				If drTabela.Read Then
					OK = True
				End If
			Else
				OK = True
			End If
		Catch ex As Exception
			MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
		Return OK
	End Function

	Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
		Dim Localizado As Boolean = False
		' Thin wrapper that passes AtualizaRecordset's result through unchanged.
		If AtualizaRecordset(pQtdRegistro, pLeRegistro) Then
			Localizado = True
		End If
		Return Localizado
	End Function

	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
		Dim Retorno As String
		Retorno = "SELECT Empresa, Codigo, Fabricante, Modelo, [Numero de Serie], [Leitura Digital], [Quantidade de Digito da Leitura], [Numero do Lacre], [Data de Aplicacao do Lacre], [Tipo de Combustivel] FROM BombaFisica " & pCondicao & " " & pTipoOrdem
		' Trim removes the trailing space left when pTipoOrdem is "", giving "... FROM BombaFisica
		' WHERE Empresa = 1".
		PreparaSQL = Trim(Retorno)
	End Function
End Class
