Option Explicit On 

Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Maps each Codigo AC to a Codigo TCS. Codigo AC is the only key used for lookups, changes and
''' deletes.
''' </summary>
Public Class cTicketCarDePara

#Region "Variáveis e Objetos Locais"

	Private mCodigoAC As Integer
	Private mCodigoTCS As Integer

	Private daTabela As OleDbDataAdapter
	Private drTabela As OleDbDataReader
	Private cmd As OleDbCommand
#End Region

#Region "Propriedades Públicas"

	''' <summary>
	''' Obtém ou define o Codigo AC.
	''' </summary>
	Public Property CodigoAC() As Integer
		Get
			CodigoAC = mCodigoAC
		End Get
		Set(ByVal Value As Integer)
			mCodigoAC = Value
		End Set
	End Property

	''' <summary>
	''' Obtém ou define o Codigo TCS.
	''' </summary>
	Public Property CodigoTCS() As Integer
		Get
			CodigoTCS = mCodigoTCS
		End Get
		Set(ByVal Value As Integer)
			mCodigoTCS = Value
		End Set
	End Property

#End Region

#Region "Métodos Públicos"

	''' <summary>
	''' Localizar pelo Codigo.
	''' </summary>
	Public Function LocalizarCodigo(ByVal pCodigoAC As Integer) As Boolean
		Dim Condicao As String

		Condicao = " WHERE [Codigo AC] = " & pCodigoAC
		gSQL = PreparaSQL(Condicao, "")
		If Localizar(1) = True Then
			LocalizarCodigo = True
			' AtribuiValor reads the current reader row, so it must run before the reader is
			' closed below.
			AtribuiValor()
		End If
		' AtualizaRecordset leaves the reader and command open, so every public finder closes them
		' itself.
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
	End Function

	''' <summary>
	''' Localizar o registro anterior pelo Codigo.
	''' </summary>
	Public Function LocalizarAnterior() As Boolean
		Dim Condicao As String

		' Starts from the loaded CodigoAC. DESC with TOP 1 yields the nearest lower code.
		Condicao = " WHERE [Codigo AC] < " & mCodigoAC
		gSQL = PreparaSQL(Condicao, "ORDER BY [Codigo AC] DESC")
		If Localizar(1) = True Then
			LocalizarAnterior = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
	End Function
	''' <summary>
	''' Localizar pelo Nome.
	''' </summary>
	Public Function LocalizarNome(ByVal pNome As String) As Boolean
		gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(pNome), "")
		If Localizar(1) = True Then
			LocalizarNome = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
	End Function

	''' <summary>
	''' Localizar o primeiro registro em ordem de código.
	''' </summary>
	Public Function LocalizarPrimeiro() As Boolean
		Dim Condicao As String

		Condicao = ""
		gSQL = PreparaSQL(Condicao, "ORDER BY [Codigo AC] ASC")
		If Localizar(1) = True Then
			LocalizarPrimeiro = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
	End Function

	''' <summary>
	''' Localizar o próximo registro em ordem de código.
	''' </summary>
	Public Function LocalizarProximo() As Boolean
		Dim Condicao As String

		Condicao = " WHERE [Codigo AC] > " & mCodigoAC
		gSQL = PreparaSQL(Condicao, "ORDER BY [Codigo AC] ASC")
		If Localizar(1) = True Then
			LocalizarProximo = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
	End Function

	''' <summary>
	''' Localizar o registro com o Codigo AC informado.
	''' </summary>
	Public Function LocalizarUltimo(ByVal pCodigoAC As Integer) As Boolean
		Dim Condicao As String

		' Equality selects the given code. Ordering by the same column does not change which code
		' is returned.
		Condicao = " WHERE [Codigo AC] = " & pCodigoAC
		gSQL = PreparaSQL(Condicao, "ORDER BY [Codigo AC] DESC")
		If Localizar(1) = True Then
			LocalizarUltimo = True
			AtribuiValor()
		End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
	End Function

	''' <summary>
	''' Inclui um novo registro no banco de dados com os dados relativos à instancia da classe.
	''' </summary>
	Public Function Incluir() As Boolean

		Try
			gSQL = "INSERT INTO TicketCarDePara ( [Codigo AC], [Codigo TCS] ) VALUES ( "

			' Values follow the column list order: Codigo AC, then Codigo TCS.
			sqlNumero(1, CStr(mCodigoAC), ", ")
			sqlNumero(1, CStr(mCodigoTCS), " )")

			cmd = New OleDbCommand(gSQL, gConn)
			' Zero affected rows returns False with no message. Only exceptions show a message
			' box, which also returns False.
			If cmd.ExecuteNonQuery() > 0 Then
				Incluir = True
			End If
		Catch ex As Exception
			MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()

		End Try
	End Function
	''' <summary>
	''' Grava as alterações no registro correspondente no banco de dados com os dados relativos à instancia da classe. 
	''' </summary>
	Public Function Alterar(ByVal pCodigoAC As Integer) As Boolean

		Try
			gSQL = "UPDATE TicketCarDePara SET "
			' The row found by pCodigoAC receives the property values, so the key itself can be
			' changed here.
			sqlNumero(2, "[Codigo AC] = ", CStr(mCodigoAC))
			sqlNumero(2, ", [Codigo TCS] = ", CStr(mCodigoTCS))
			gSQL = gSQL & " WHERE [Codigo AC] = " & CStr(pCodigoAC)
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery() > 0 Then
				Alterar = True
			End If
		Catch ex As Exception
			MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()

		End Try
	End Function
	''' <summary>
	''' Exclui o registro correspondente no banco de dados com os dados relativos à instancia da classe.
	''' </summary>
	Public Function Excluir(ByVal pCodigoAC As Integer) As Boolean

		Try
			gSQL = "DELETE FROM TicketCarDePara"
			gSQL = gSQL & " WHERE [Codigo AC] = " & CStr(pCodigoAC)
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery() > 0 Then
				Excluir = True
			End If
		Catch ex As Exception
			MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()

		End Try
	End Function
	''' <summary>
	''' Monta o DataSet relativo à tabela TicketCarDePara
	''' </summary>
	Public Function MontaDS(ByVal pSQL As String) As DataSet
		Dim ds As New DataSet
		Try
			daTabela = New OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(ds, "TicketCarDePara")
			MontaDS = ds
		Catch ex As Exception
			' On failure a message box is shown and Nothing is returned, because MontaDS is never
			' assigned.
			MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
		End Try
	End Function
#End Region

#Region "Métodos Privados"

	''' <summary>
	''' Prepara o Select para o SQL.
	''' </summary>
	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
		PreparaSQL = Trim("SELECT [Codigo AC], [Codigo TCS] FROM TicketCarDePara " & pCondicao & " " & pTipoOrdem)
	End Function

	''' <summary>
	''' Atualiza Gerenciador de Dados para uma operação de consulta.
	''' </summary>
	Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

		AtualizaRecordset = False

		Dim i As Short
		i = Len(gSQL)

		' TOP n goes after the six letters of SELECT, as in PreparaSQL's output. The Short i
		' limits the statement to 32767 characters.
		If xQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(xQtdRegistro) & Mid(gSQL, 7, i - 6)

		Try
			cmd = New OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader
			If xLeRegistro = True Then
				If drTabela.Read = True Then
					AtualizaRecordset = True
				End If
			Else
				AtualizaRecordset = True
			End If
		Catch ex As Exception
			' On error a message box is shown and the result stays False.
			MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Function

	''' <summary>
	''' Atribui os valores vindos do banco para as propriedades da classe.
	''' </summary>
	Private Sub AtribuiValor()
		CodigoAC = drTabela("Codigo AC")
		CodigoTCS = drTabela("Codigo TCS")
	End Sub

	''' <summary>
	''' With xLeRegistro False the result is True as soon as the query runs, without reading a row.
	''' </summary>
	Private Function Localizar(ByVal xQtdRegistro As Short, Optional ByVal xLeRegistro As Boolean = True) As Boolean

		Localizar = False
		If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
			Localizar = True
		End If
	End Function

#End Region

End Class
