' Loads, navigates and edits rows of the Cliente_Conveniado table, keyed by the pair Codigo do
' Convenio and Codigo do Conveniado, over the OleDb connection gConn. Each lookup builds a SELECT
' with PreparaSQL into the shared gSQL and runs it through Localizar and AtualizaRecordset. That
' leaves an open reader in drTabela and its command in cmd, and AtribuiValor copies the current
' row into the three fields. The calling method then closes the reader and disposes the command.
' The fields also serve as the cursor for LocalizarAnterior and LocalizarProximo and as the values
' written by Incluir and Alterar.
Option Strict Off
Option Explicit On 
Imports System.Data.OleDb
Imports System.Windows.Forms
Public Class cClienteConveniado
	
	''' <summary>
	''' The three fields hold the current record. AtribuiValor fills them after a successful lookup,
	''' and Incluir, Alterar and the previous/next searches read them.
	''' </summary>
	Private mCodigoConvenio As Short 'local copy
	Private mCodigoConveniado As Integer 'local copy
	Private mNome As String 'local copy
	
	Private daTabela As OleDbDataAdapter
	''' <summary>
	''' The reader and command are left open by AtualizaRecordset so the public method can read rows
	''' from them, and each public lookup closes or disposes them before returning.
	''' </summary>
	Private drTabela As OleDbDataReader
	Private cmd As OleDbCommand
	
	Public Property CodigoConvenio() As Short
		Get
			
			CodigoConvenio = mCodigoConvenio
			
		End Get
		Set(ByVal Value As Short)
			
			mCodigoConvenio = Value
			
		End Set
	End Property
	
	Public Property CodigoConveniado() As Integer
		Get
			
			CodigoConveniado = mCodigoConveniado
			
		End Get
		Set(ByVal Value As Integer)
			
			mCodigoConveniado = Value
			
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
	
	Public Function LocalizarCodigo(ByVal nCodigoConvenio As Short, ByVal nCodigoConveniado As Integer) As Boolean
		
		LocalizarCodigo = False
		
		' The key values are concatenated into the WHERE text, and Localizar(1, True) adds TOP 1
		' and reads the single matching row.
		Dim w_Condicao As String = " WHERE [Codigo do Convenio] = " & nCodigoConvenio
		w_Condicao = w_Condicao & " AND [Codigo do Conveniado] = " & nCodigoConveniado
		
		gSQL = PreparaSQL(w_Condicao, "")
		
		' Try/Finally closes the reader and disposes the command even if AtribuiValor throws while
		' copying the row.
		Try
		If Localizar(1, True) = True Then
			
			LocalizarCodigo = True
			
			Call AtribuiValor()
			
		End If
		
		Finally
			If drTabela IsNot Nothing Then drTabela.Close()
			cmd.Dispose()
		End Try
		
	End Function
	
	Public Function LocalizarAnterior() As Boolean
		
		LocalizarAnterior = False
		
		Dim w_Condicao As String = ""
		Dim w_Salta As Boolean = False
		
		' All rows up to the current convenio are read in descending key order, and the row after
		' the current key is the previous record.
		w_Condicao = " WHERE [Codigo do Convenio] <= " & mCodigoConvenio
		
		gSQL = PreparaSQL(w_Condicao, "ORDER BY [Codigo do Convenio] DESC, [Codigo do Conveniado] DESC")
		
		' A count of 0 skips TOP and False skips the first Read, so the loop below sees every row
		' from the start.
		If Localizar(0, False) = True Then
			
			Do While drTabela.Read
				
				' Rows are skipped until the current key is seen, then the next row is taken. With
				' rows (1,5),(1,3),(0,9) and current (1,5), the flag is set on (1,5) and (1,3) is
				' returned. If the current key is absent or is the last row, the result stays
				' False.
				If w_Salta = False Then
					
					If (drTabela.Item("Codigo do Convenio") = mCodigoConvenio) And (drTabela.Item("Codigo do Conveniado") = mCodigoConveniado) Then
						
						w_Salta = True
						
					End If
					
				Else
					
					LocalizarAnterior = True
					Exit Do
					
				End If
				
			Loop 
			
		End If
		
		' After Exit Do the reader still sits on the found row, so AtribuiValor copies that row.
		If LocalizarAnterior = True Then
			
			Call AtribuiValor()
			
		End If
		
		If drTabela IsNot Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	Public Function LocalizarNome(ByVal nCodigoConvenio As Short, ByVal nNome As String) As Boolean
		
		LocalizarNome = False
		
		Dim w_Condicao As String = " WHERE [Codigo do Convenio] = " & nCodigoConvenio
		w_Condicao = w_Condicao & " AND Nome = ?"
		
		gSQL = PreparaSQL(w_Condicao, "")
		
		' The name is bound as a parameter rather than concatenated, and a Nothing name is sent as
		' DBNull.
		If Localizar(1, True, New OleDbParameter("@Nome", If(CObj(nNome), DBNull.Value))) = True Then
			
			LocalizarNome = True
			
			Call AtribuiValor()
			
		End If
		
		If drTabela IsNot Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	Public Function LocalizarPrimeiro() As Boolean
		
		LocalizarPrimeiro = False
		
		' The >= 0 filters plus ascending order with TOP 1 give the lowest key pair.
		Dim w_Condicao As String = " WHERE [Codigo do Convenio] >= 0"
		w_Condicao = w_Condicao & " AND [Codigo do Conveniado] >= 0"
		
		gSQL = PreparaSQL(w_Condicao, "ORDER BY [Codigo do Convenio] ASC, [Codigo do Conveniado] ASC")
		
		If Localizar(1, True) = True Then
			
			LocalizarPrimeiro = True
			
			Call AtribuiValor()
			
		End If
		
		If drTabela IsNot Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	Public Function LocalizarProximo() As Boolean
		
		LocalizarProximo = False
		
		Dim w_Condicao As String = ""
		Dim w_Salta As Boolean = False
		
		' This mirrors LocalizarAnterior in ascending order, so the row read after the current key
		' is the next record.
		w_Condicao = " WHERE [Codigo do Convenio] >= " & mCodigoConvenio
		
		gSQL = PreparaSQL(w_Condicao, "ORDER BY [Codigo do Convenio] ASC, [Codigo do Conveniado] ASC")
		
		If Localizar(0, False) = True Then
			
			Do While drTabela.Read
				
				If w_Salta = False Then
					
					If (drTabela.Item("Codigo do Convenio") = mCodigoConvenio) And (drTabela.Item("Codigo do Conveniado") = mCodigoConveniado) Then
						
						w_Salta = True
						
					End If
					
				Else
					
					LocalizarProximo = True
					Exit Do
					
				End If
				
			Loop 
			
		End If
		
		If LocalizarProximo = True Then
			
			Call AtribuiValor()
			
		End If
		
		If drTabela IsNot Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	Public Function LocalizarProximoCodigo(ByVal nCodigoConvenio As Short) As Integer
		
		' The default of 1 is returned when the convenio has no conveniado rows.
		LocalizarProximoCodigo = 1
		
		Dim w_Condicao As String = " WHERE [Codigo do Convenio] = " & nCodigoConvenio
		w_Condicao = w_Condicao & " AND [Codigo do Conveniado] < " & 99999999
		
		gSQL = PreparaSQL(w_Condicao, "ORDER BY [Codigo do Conveniado] DESC")
		
		' The highest conveniado below 99999999 plus one is returned. If the top row is 41, the
		' result is 42.
		If Localizar(1, True) = True Then
			
			LocalizarProximoCodigo = drTabela.Item("Codigo do Conveniado") + 1
			
		End If
		
		If drTabela IsNot Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	Public Function LocalizarUltimo() As Boolean
		
		LocalizarUltimo = False
		
		' The rows below the two bounds are read in descending order with TOP 1, which gives the
		' highest key pair.
		Dim w_Condicao As String = " WHERE [Codigo do Convenio] < " & 9999
		w_Condicao = w_Condicao & " AND [Codigo do Conveniado] < " & 99999999
		
		gSQL = PreparaSQL(w_Condicao, "ORDER BY [Codigo do Convenio] DESC, [Codigo do Conveniado] DESC")
		
		If Localizar(1, True) = True Then
			
			LocalizarUltimo = True
			
			Call AtribuiValor()
			
		End If
		
		If drTabela IsNot Nothing Then drTabela.Close()
		cmd.Dispose()
		
	End Function
	
	Public Function Incluir() As Boolean
		
		Incluir = False
		
		Try 
			
			' Both key values are appended by sqlNumero before the Nome placeholder is closed with
			' "?".
			gSQL = "INSERT INTO Cliente_Conveniado ( [Codigo do Convenio], [Codigo do Conveniado], Nome ) VALUES ( "
			
			sqlNumero(1, mCodigoConvenio, ", ")
			sqlNumero(1, mCodigoConveniado, ", ")
			gSQL = gSQL & "? )"
			
			cmd = New OleDbCommand(gSQL, gConn)
			' OleDb binds "?" placeholders by position, so the parameter name is not used. A
			' Nothing name is stored as DBNull.
			cmd.Parameters.AddWithValue("@Nome", If(CObj(mNome), DBNull.Value))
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
	''' The arguments identify the row as stored, and the SET clause writes the field values. This
	''' lets the key itself change.
	''' </summary>
	Public Function Alterar(ByVal nCodigoConvenio As Short, ByVal nCodigoConveniado As Integer) As Boolean
		
		Alterar = False
		
		Try
			
			gSQL = "UPDATE Cliente_Conveniado SET "
			
			sqlNumero(2, "[Codigo do Convenio] = ", mCodigoConvenio)
			sqlNumero(2, ", [Codigo do Conveniado] = ", mCodigoConveniado)
			' The Nome placeholder comes before any other "?" in the statement, so the single
			' parameter added below binds to it.
			gSQL = gSQL & ", Nome = ?"
			
			gSQL = gSQL & " WHERE [Codigo do Convenio] = " & nCodigoConvenio
			gSQL = gSQL & " AND [Codigo do Conveniado] = " & nCodigoConveniado
			
			cmd = New OleDbCommand(gSQL, gConn)
			cmd.Parameters.AddWithValue("@Nome", If(CObj(mNome), DBNull.Value))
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
	''' The row is deleted by the key passed in, not by the fields. A missing row leaves the result
	''' False.
	''' </summary>
	Public Function Excluir(ByVal nCodigoConvenio As Short, ByVal nCodigoConveniado As Integer) As Boolean
		
		Excluir = False
		
		Try
			
			gSQL = "DELETE FROM Cliente_Conveniado"
			gSQL = gSQL & " WHERE [Codigo do Convenio] = " & nCodigoConvenio
			gSQL = gSQL & " AND [Codigo do Conveniado] = " & nCodigoConveniado
			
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
	''' The caller's SQL is run as given, and the rows are filled into a DataSet table named
	''' Cliente_Conveniado.
	''' </summary>
	Public Function MontaDS(ByVal pSQL As String) As DataSet
		
		Dim m_ds As New DataSet
		
		Try
			
			daTabela = New OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(m_ds, "Cliente_Conveniado")
			
			Return (m_ds)
			
		Catch
			MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			
		End Try
		
	End Function
	
	Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
		
		' Trim removes the trailing space left when the ordering text is empty.
		PreparaSQL = Trim("SELECT [Codigo do Convenio], [Codigo do Conveniado], " & _
		                  "Nome FROM Cliente_Conveniado " & xCondicao & " " & xTipoOrdem)
		
	End Function
	
	Private Function AtualizaRecordset(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
		
		AtualizaRecordset = AtualizaRecordset(pQtdRegistro, pLeRegistro, New OleDbParameter() {})
		
	End Function
	
	''' <summary>
	''' The caller's parameters are attached to the command in order, matching the "?" placeholders
	''' in gSQL.
	''' </summary>
	Private Function AtualizaRecordset(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal ParamArray pParametros() As OleDbParameter) As Boolean
		
		AtualizaRecordset = False
		
		Dim w_Tamanho As Short = Len(gSQL)
		
		' TOP n is spliced in after the first six characters, the word SELECT. With n = 1, "SELECT
		' [Codigo..." becomes "SELECT TOP 1 [Codigo...".
		If pQtdRegistro > 0 Then
			gSQL = Mid(gSQL, 1, 6) & " TOP " & pQtdRegistro & Mid(gSQL, 7, w_Tamanho - 6)
		End If
		
		Try
			
			cmd = New OleDbCommand(gSQL, gConn)
			cmd.Parameters.AddRange(pParametros)
			drTabela = cmd.ExecuteReader()
			
			' With pLeRegistro True, the first row is read and success means at least one row
			' exists. Otherwise success only means the reader opened.
			If pLeRegistro = True Then
				If drTabela.Read = True Then
					AtualizaRecordset = True
				End If
			Else
				AtualizaRecordset = True
			End If
			
		Catch
			MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
		
	End Function
	
	Private Sub AtribuiValor()
		
		CodigoConvenio = drTabela.Item("Codigo do Convenio")
		CodigoConveniado = drTabela.Item("Codigo do Conveniado")
		' A DBNull name becomes Nothing, so the string property never holds DBNull.
		Nome = If(IsDBNull(drTabela.Item("Nome")), Nothing, drTabela.Item("Nome"))
		
	End Sub
	
	''' <summary>
	''' The two overloads only forward to the matching AtualizaRecordset overload. Two-argument
	''' calls bind here rather than to the ParamArray form.
	''' </summary>
	Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
		
		Localizar = False
		
		If AtualizaRecordset(pQtdRegistro, pLeRegistro) = True Then
			
			Localizar = True
			
		End If
		
	End Function
	
	Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal ParamArray pParametros() As OleDbParameter) As Boolean
		
		Localizar = False
		
		If AtualizaRecordset(pQtdRegistro, pLeRegistro, pParametros) = True Then
			
			Localizar = True
			
		End If
		
	End Function
	
End Class
