' Maps one row of the TaxaAdmCartaoCredito table, keyed by Empresa and Codigo, to three fields,
' and reads and writes it through OleDb on the shared connection gConn. Every statement is built
' as text in the shared global gSQL, which failing calls pass to CriaLogRN. The Localizar methods
' build a SELECT, let Localizar cut it to one row and copy that row into the fields. The writing
' methods return True only when at least one row was affected, and False otherwise, including
' after a caught error.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms

Public Class cTaxaAdmCartaoCredito
	'Propriedades Locais
	Private mEmpresa As Short
	''' <summary>
	''' Together with mEmpresa this is the row key; it is also the position that LocalizarAnterior
	''' and LocalizarProximo step from, so a record must be loaded before navigating.
	''' </summary>
	Private mCodigo As Short
	Private mTaxaCusto As Decimal
	
	Private daTabela As OleDbDataAdapter
	Private drTabela As OleDbDataReader
	''' <summary>
	''' Replaced by every statement and disposed in the Finally block of the method that created it.
	''' </summary>
	Private cmd As OleDbCommand
	
	'Propriedades Públicas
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
	
	Public Property TaxaCusto() As Decimal
		Get
			TaxaCusto = mTaxaCusto
		End Get
		Set(ByVal Value As Decimal)
			mTaxaCusto = Value
		End Set
	End Property
	
	''' <summary>
	''' The SET part takes the current field values while the WHERE part uses the parameters, so the
	''' key itself can change: after loading Codigo 5 and setting Codigo to 7, Alterar(empresa, 5)
	''' rewrites that row as code 7.
	''' </summary>
	Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
		Try
			gSQL = "UPDATE TaxaAdmCartaoCredito SET "
			sqlNumero(2, "Empresa = ", CStr(mEmpresa))
			sqlNumero(2, ", Codigo = ", CStr(mCodigo))
			sqlValor(2, ", [Taxa de Custo] = ", CStr(mTaxaCusto))
			
			gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
			gSQL = gSQL & "   AND Codigo = " & CStr(pCodigo)
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Alterar = True
			Else
				CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar.", Err.Description, gSQL)
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
		Finally
			cmd.Dispose()
			
		End Try
		
	End Function
	
	''' <summary>
	''' Deletes by the parameters, not by the loaded fields.
	''' </summary>
	Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
		Try
			gSQL = "DELETE FROM TaxaAdmCartaoCredito"
			gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
			gSQL = gSQL & "   AND Codigo = " & CStr(pCodigo)
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Excluir = True
			Else
				CriaLogRN(Me.GetType.Name & ":Excluir - Não foi possível excluir.", Err.Description, gSQL)
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
		Finally
			cmd.Dispose()
			
		End Try
		
	End Function
	
	Public Function Incluir() As Boolean
		Try
			gSQL = "INSERT INTO TaxaAdmCartaoCredito ( Empresa, Codigo, [Taxa de Custo] ) VALUES ( "
			sqlNumero(1, CStr(mEmpresa), ", ")
			sqlNumero(1, CStr(mCodigo), ", ")
			sqlValor(1, CStr(mTaxaCusto), " )")

			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Incluir = True
			Else
				CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir.", Err.Description, gSQL)
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
		Finally
			cmd.Dispose()
			
		End Try
		
	End Function
	
	Public Function LocalizarAnterior(ByVal pEmpresa As Short) As Boolean
		Dim Condicao As String
		
		Condicao = " WHERE Empresa = " & CStr(pEmpresa)
		' With codes 3, 5 and 9 and mCodigo at 5, the descending order and TOP 1 pick 3; at the
		' first code no row matches, False is returned and the fields keep their values.
		Condicao = Condicao & "  AND Codigo < " & CStr(mCodigo)
		gSQL = PreparaSQL(Condicao, "ORDER BY Codigo DESC")
		LocalizarAnterior = Localizar(1)
		
	End Function
	
	Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
		Dim Condicao As String
		
		Condicao = " WHERE Empresa = " & CStr(pEmpresa)
		Condicao = Condicao & "  AND Codigo = " & CStr(pCodigo)
		gSQL = PreparaSQL(Condicao, "")
		LocalizarCodigo = Localizar(1)
		
	End Function
	
	Public Function LocalizarNome(ByVal pEmpresa As Short, ByVal pNome As String) As Boolean
		Dim Condicao As String
		
		Condicao = " WHERE Empresa = " & CStr(pEmpresa)
		Condicao = Condicao & "  AND Nome = " & PreparaTexto(pNome)
		gSQL = PreparaSQL(Condicao, "")
		LocalizarNome = Localizar(1)
		
	End Function
	
	Public Function LocalizarPrimeiro(ByVal pEmpresa As Short) As Boolean
		Dim Condicao As String
		
		Condicao = " WHERE Empresa = " & CStr(pEmpresa)
		gSQL = PreparaSQL(Condicao, "ORDER BY Codigo ASC")
		LocalizarPrimeiro = Localizar(1)
		
	End Function
	
	Public Function LocalizarProximo(ByVal pEmpresa As Short) As Boolean
		Dim Condicao As String
		
		Condicao = " WHERE Empresa = " & CStr(pEmpresa)
		' Mirror of LocalizarAnterior: from code 5 the ascending order picks 9, and at the last
		' code it returns False.
		Condicao = Condicao & "  AND Codigo > " & CStr(mCodigo)
		gSQL = PreparaSQL(Condicao, "ORDER BY Codigo ASC")
		LocalizarProximo = Localizar(1)
		
	End Function
	
	Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
		Dim Condicao As String
		
		Condicao = " WHERE Empresa = " & CStr(pEmpresa)
		gSQL = PreparaSQL(Condicao, "ORDER BY Codigo DESC")
		LocalizarUltimo = Localizar(1)
		
	End Function
	
	''' <summary>
	''' Fills a table named TaxaAdmCartaoCredito from whatever SQL is given; on error the error is
	''' logged and the result is Nothing.
	''' </summary>
	Public Function MontaDS(ByVal pSQL As String) As DataSet
		Dim ds As New DataSet
		
		Try
			daTabela = New OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(ds, "TaxaAdmCartaoCredito")
			
			MontaDS = ds
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":MontaDS - Erro inesperado", Err.Description, pSQL)
		Finally
			
		End Try
		
	End Function
	
	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
		' Trim drops the trailing space left when no ordering is given.
		PreparaSQL = Trim("SELECT Empresa, Codigo, [Taxa de Custo] FROM TaxaAdmCartaoCredito " & pCondicao & " " & pTipoOrdem)
	End Function
	
	Private Sub AtribuiValor()
		' All three columns are converted before any property is set, so a value that fails to
		' convert leaves the fields untouched and the error goes to Localizar's handler.
		Dim vEmpresa As Short = drTabela("Empresa")
		Dim vCodigo As Short = drTabela("Codigo")
		Dim vTaxaCusto As Decimal = drTabela("Taxa de Custo")
		Empresa = vEmpresa
		Codigo = vCodigo
		TaxaCusto = vTaxaCusto
	End Sub
	
	Private Function Localizar(ByVal pQtdRegistro As Short, Optional ByVal pLeRegistro As Boolean = True, Optional ByVal pAtribuiValor As Boolean = True, Optional ByVal pFecha As Boolean = True) As Boolean
		Dim TamSQL As Short
		
		'Padrão
		Localizar = False
		
		TamSQL = Len(gSQL)
		' Inserts the row limit right after the six letters of SELECT, so SELECT Empresa, ...
		' becomes SELECT TOP 1 Empresa, ...; the rewritten text stays in gSQL.
		If pQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(pQtdRegistro) & Mid(gSQL, 7, TamSQL - 6)
		
		Try
			cmd = New OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader
			
			If pLeRegistro = True Then
				If drTabela.Read = True Then
					If pAtribuiValor = True Then AtribuiValor()
					Localizar = True
				End If
			Else
				' Without a read, success only means the query ran.
				Localizar = True
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":Localizar - Erro inesperado", Err.Description, gSQL)
		Finally
			' With pFecha False the reader and command stay open for the caller; every caller here
			' uses the default True.
			If pFecha = True Then
				If drTabela IsNot Nothing Then drTabela.Close()
				cmd.Dispose()
			End If
			
		End Try
		
	End Function
	
End Class
