Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Public Class cConvenio
	' =========================================================================
	' Variaveis de Trabalho
	' =========================================================================
	Private mCodigo As Short
	Private mNome As String

	' =========================================================================
	' OLEDB para manipulacao de tabelas
	' =========================================================================
	Private daTabela As OleDbDataAdapter
	Private drTabela As OleDbDataReader
	Private cmd As OleDbCommand
	' =========================================================================

	' -------------------------------------------------------------------------
	' Propriedade	: Codigo
	' Descrição		:
	' -------------------------------------------------------------------------
	Property Codigo() As Short
		Get
			Codigo = mCodigo
		End Get
		Set(ByVal Value As Short)
			mCodigo = Value
		End Set
	End Property

	' -------------------------------------------------------------------------
	' Propriedade	: Nome
	' Descrição		:
	' -------------------------------------------------------------------------
	Property Nome() As String
		Get
			Nome = mNome
		End Get
		Set(ByVal Value As String)
			mNome = Value
		End Set
	End Property

	' -------------------------------------------------------------------------
	' Função		: LocalizarCodigo
	' Descrição		: Localiza acao de acordo com a chave primaria
	'					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Function LocalizarCodigo(ByVal nCodigo As Short) As Boolean

		Dim Condicao As String

		LocalizarCodigo = False

		' Prepara SQL de acao
		Condicao = " WHERE Codigo = " & CStr(nCodigo)

		gSQL = PreparaSQL(Condicao, "")

		' Localiza acao 
		LocalizarCodigo = Localizar()

	End Function

	' -------------------------------------------------------------------------
	' Funcao		: LocalizarAnterior
	' Descrição		: Localiza acao anterior
	'					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Function LocalizarAnterior() As Boolean

		Dim Condicao As String

		LocalizarAnterior = False

		' Prepara SQL de acao
		Condicao = " WHERE Codigo < " & CStr(mCodigo)

		gSQL = PreparaSQL(Condicao, "ORDER BY Codigo DESC")

		' Localiza acao 
		LocalizarAnterior = Localizar()

	End Function

	' -------------------------------------------------------------------------
	' Função		: LocalizarNome
	' Descrição		: Localiza acao de acordo com a chave alternativa
	'					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Function LocalizarNome(ByVal nNome As String) As Boolean

		Dim Condicao As String

		LocalizarNome = False

		' Prepara SQL de acao
		Condicao = " WHERE Nome = " & PreparaTexto(nNome)

		gSQL = PreparaSQL(Condicao, "")

		' Localiza acao 
		LocalizarNome = Localizar()

	End Function

	' -------------------------------------------------------------------------
	' Funcao		: LocalizarPrimeiro
	' Descrição		: Localiza primeira acao
	'					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Function LocalizarPrimeiro() As Boolean

		Dim Condicao As String

		LocalizarPrimeiro = False

		' Prepara SQL de acao
		Condicao = " WHERE Codigo > 0"

		gSQL = PreparaSQL(Condicao, "ORDER BY Codigo ASC")

		' Localiza acao 
		LocalizarPrimeiro = Localizar()

	End Function

	' -------------------------------------------------------------------------
	' Funcao		: LocalizarProximo
	' Descrição		: Localiza proximo de acordo com a chave primaria
	'					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Function LocalizarProximo() As Boolean

		Dim Condicao As String

		LocalizarProximo = False

		' Prepara SQL de acao
		Condicao = " WHERE Codigo > " & CStr(mCodigo)

		gSQL = PreparaSQL(Condicao, "ORDER BY Codigo ASC")

		' Localiza acao 
		LocalizarProximo = Localizar()

	End Function


	' -------------------------------------------------------------------------
	' Funcao		: LocalizarUltimo
	' Descrição		: Localiza ultima acao
	'					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Function LocalizarUltimo() As Boolean

		Dim Condicao As String

		LocalizarUltimo = False

		' Prepara SQL de acao
		Condicao = " WHERE Codigo < " & CStr(9999)

		gSQL = PreparaSQL(Condicao, "ORDER BY Codigo DESC")

		' Localiza acao 
		LocalizarUltimo = Localizar()

	End Function


	' -------------------------------------------------------------------------
	' Função		: Incluir
	' Descrição		: Inclui acao
	'					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Function Incluir() As Boolean

		Incluir = False

		Try

			' Prepara SQL de acao
			gSQL = "INSERT INTO Convenio ( Codigo, Nome ) VALUES ( "
			sqlNumero(1, CStr(mCodigo), ", ")
			sqlTexto(1, mNome, " )")

			' Inclui acao 
			cmd = New OleDbCommand(gSQL, gConn)

			If cmd.ExecuteNonQuery() > 0 Then
				Incluir = True
			End If

		Catch e As Exception
			MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

		Finally
			cmd.Dispose()

		End Try

	End Function


	' -------------------------------------------------------------------------
	' Função		: Alterar
	' Descrição		: Altera registro
	' 					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Function Alterar(ByVal nCodigo As Short) As Boolean

		Alterar = False

		Try

			' Prepara SQL de alteracao
			gSQL = "UPDATE Convenio SET "
			sqlNumero(2, "Codigo = ", CStr(mCodigo))
			sqlTexto(2, ", Nome = ", mNome)

			gSQL = gSQL & " WHERE Codigo = " & CStr(nCodigo)

			' Altera acao
			cmd = New OleDbCommand(gSQL, gConn)

			If cmd.ExecuteNonQuery() > 0 Then
				Alterar = True
			End If

		Catch e As Exception
			MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)

		Finally
			cmd.Dispose()

		End Try

	End Function

	' -------------------------------------------------------------------------
	' Função		: Excluir
	' Descrição		: Exclui registro
	' 					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Function Excluir(ByVal nCodigo As Short) As Boolean

		Excluir = False

		Try

			' Prepara SQL de exclusao
			gSQL = "DELETE FROM Convenio"

			gSQL = gSQL & " WHERE Codigo = " & CStr(nCodigo)

			' Exclui acao
			cmd = New OleDbCommand(gSQL, gConn)

			If cmd.ExecuteNonQuery() > 0 Then
				Excluir = True
			End If

		Catch e As Exception
			MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

		Finally
			cmd.Dispose()

		End Try

	End Function
	' -------------------------------------------------------------------------
	' Função		: MontaDS
	' Descrição		: Retorna Dataset com resultado da SQL
	' 					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Function MontaDS(ByVal pSQL As String) As DataSet

		Dim ds As New DataSet

		Try

			daTabela = New OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(ds, "Convenio")

			' Atribuicao da Funcao para o DataSet
			MontaDS = ds

		Catch e As Exception
			MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

		Finally

		End Try

	End Function

	' =========================================================================
	' FUNCOES PRIVADAS 
	' ------------------ 

	' -------------------------------------------------------------------------
	' Função		: PreparaSQL
	' Descrição		: Adiciona Condicao e Ordenacao na SQL de acao
	'					
	' Entradas		: Condicao e Ordenacao
	' Saidas		: 
	' -------------------------------------------------------------------------
	Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String

		PreparaSQL = Trim("SELECT Codigo,  Nome FROM Convenio " & xCondicao & " " & xTipoOrdem)

	End Function

	' -------------------------------------------------------------------------
	' Função		: AtualizaRecordset
	' Descrição		: Atualiza o ADODB.Recordset
	'					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean

		Dim nTamanho As Short

		AtualizaRecordset = False

		nTamanho = Len(gSQL)

		' Verifica Quantidade de Registros
		If xQtdRegistro > 0 Then
			gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, nTamanho - 6)
		End If

		Try

			' Abre ADO.Recordset 
			cmd = New OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader

			If drTabela.Read() Then
				AtualizaRecordset = True
			End If

		Catch e As Exception
			MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

		End Try

	End Function

	' -------------------------------------------------------------------------
	' Função		: AtribuiValor
	' Descrição		: Atribui os campos do DataReader para as Propriedades do Objeto
	'					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Private Sub AtribuiValor()

		Codigo = drTabela("Codigo")
		Nome = drTabela("Nome")

	End Sub

	' -------------------------------------------------------------------------
	' Função		: Localizar
	' Descrição		: Executa a localizacao
	'					
	' Entradas		:
	' Saidas		: 
	' -------------------------------------------------------------------------
	Private Function Localizar() As Boolean

		Localizar = False

		If AtualizaRecordset(1) Then

			Localizar = True
			AtribuiValor()

		End If

		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Cancel()

		' Finaliza Comando
		cmd.Dispose()

	End Function

End Class
