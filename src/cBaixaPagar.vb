Imports CadastroDLL.FuncoesDiversas
Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Holds one row of Baixa_Pagar in its fields. The Localizar methods fill those fields from the
''' database, and Incluir and Alterar write them back. Every statement except the one MontaDS
''' receives is built as text in the shared gSQL and run on gConn. Errors are shown in a message box
''' instead of being thrown, so callers only see a False or Nothing result.
''' </summary>
Public Class cBaixaPagar

#Region " Declara Variaveis "
	''' <summary>
	''' Empresa and Registro together identify a row: Alterar, Excluir, LocalizarCodigo and
	''' LocalizarUltimoFornecedor all filter on Empresa plus a second column.
	''' </summary>
	Private mEmpresa						As Short
	Private mRegistro						As Integer
	Private mCodigoFornecedor				As Short
	Private mNomeFornecedor					As String
	Private mDataEmissao					As Date
	Private mDataVencimento					As Date
	Private mValor							As Decimal
	Private mNumeroDocumento				As String
	Private mLocalCobranca					As Short
	Private mCodigoConta					As Short
	Private mComplemento					As String
	Private mDataDigitacao					As Date
	Private mDataPagamento					As Date
	Private mValorPagamento					As Decimal
	Private mNumeroMovimentoCaixa			As Integer
	Private mNumeroMovimentoCaixaBaixa		As Integer
	Private mTipoBaixa						As Short

	''' <summary>
	''' Shared by the methods below: cmd holds the command of the latest call, and drTabela holds
	''' the reader that Localizar opens and AtribuiValor reads from.
	''' </summary>
	Private daTabela						As OleDbDataAdapter
	Private drTabela						As OleDbDataReader
	Private cmd								As OleDbCommand
#End Region

#Region " Propriedades "
	Property Empresa() As Short
		Get
			Return mEmpresa
		End Get
		Set(ByVal Value As Short)
			mEmpresa = Value
		End Set
	End Property
	Property Registro() As Integer
		Get
			Return mRegistro
		End Get
		Set(ByVal Value As Integer)
			mRegistro = Value
		End Set
	End Property
	Property CodigoFornecedor() As Short
		Get
			Return mCodigoFornecedor
		End Get
		Set(ByVal Value As Short)
			mCodigoFornecedor = Value
		End Set
	End Property
	Property NomeFornecedor() As String
		Get
			Return mNomeFornecedor
		End Get
		Set(ByVal Value As String)
			mNomeFornecedor = Value
		End Set
	End Property
	Property DataEmissao() As Date
		Get
			Return mDataEmissao
		End Get
		Set(ByVal Value As Date)
			mDataEmissao = Value
		End Set
	End Property
	Property DataVencimento() As Date
		Get
			Return mDataVencimento
		End Get
		Set(ByVal Value As Date)
			mDataVencimento = Value
		End Set
	End Property
	Property Valor() As Decimal
		Get
			Return mValor
		End Get
		Set(ByVal Value As Decimal)
			mValor = Value
		End Set
	End Property
	Property NumeroDocumento() As String
		Get
			Return mNumeroDocumento
		End Get
		Set(ByVal Value As String)
			mNumeroDocumento = Value
		End Set
	End Property
	Property LocalCobranca() As Short
		Get
			Return mLocalCobranca
		End Get
		Set(ByVal Value As Short)
			mLocalCobranca = Value
		End Set
	End Property
	Property CodigoConta() As Short
		Get
			Return mCodigoConta
		End Get
		Set(ByVal Value As Short)
			mCodigoConta = Value
		End Set
	End Property
	Property Complemento() As String
		Get
			Return mComplemento
		End Get
		Set(ByVal Value As String)
			mComplemento = Value
		End Set
	End Property
	Property DataDigitacao() As Date
		Get
			Return mDataDigitacao
		End Get
		Set(ByVal Value As Date)
			mDataDigitacao = Value
		End Set
	End Property
	Property DataPagamento() As Date
		Get
			Return mDataPagamento
		End Get
		Set(ByVal Value As Date)
			mDataPagamento = Value
		End Set
	End Property
	Property ValorPagamento() As Decimal
		Get
			Return mValorPagamento
		End Get
		Set(ByVal Value As Decimal)
			mValorPagamento = Value
		End Set
	End Property
	Property NumeroMovimentoCaixa() As Integer
		Get
			Return mNumeroMovimentoCaixa
		End Get
		Set(ByVal Value As Integer)
			mNumeroMovimentoCaixa = Value
		End Set
	End Property
	Property NumeroMovimentoCaixaBaixa() As Integer
		Get
			Return mNumeroMovimentoCaixaBaixa
		End Get
		Set(ByVal Value As Integer)
			mNumeroMovimentoCaixaBaixa = Value
		End Set
	End Property
	Property TipoBaixa() As Short
		Get
			Return mTipoBaixa
		End Get
		Set(ByVal Value As Short)
			mTipoBaixa = Value
		End Set
	End Property
#End Region

#Region " Alterar, Excluir, Incluir, Localizar "
	' ** Alterar **
	Public Function Alterar(ByVal pEmpresa As Short, ByVal pRegistro As Integer) As Boolean
		Dim retorno As Boolean = False

		Try
			' SET lists every column from the current field values, including Empresa and
			' Registro, while WHERE uses the parameters. The row found by the old key can
			' therefore be given a new key; for example, Alterar(1, 10) with mRegistro = 11 moves
			' row 10 to Registro 11.
			gSQL = "UPDATE Baixa_Pagar SET "
			' With 2 as the first argument, each helper takes the column prefix first and the
			' value second. Incluir passes 1, where the value comes first and the separator after
			' it.
			sqlNumero(2, "Empresa = ", CStr(mEmpresa))
			sqlNumero(2, ", Registro = ", CStr(mRegistro))
			sqlNumero(2, ", Codigo_Fornecedor = ", CStr(mCodigoFornecedor))
			sqlTexto(2, ", Nome_Fornecedor = ", mNomeFornecedor)
			sqlData(2, ", Data_Emissao = ", CStr(mDataEmissao))
			sqlData(2, ", Data_Vencimento = ", CStr(mDataVencimento))
			sqlValor(2, ", Valor = ", CStr(mValor))
			sqlTexto(2, ", Numero_Documento = ", mNumeroDocumento)
			sqlNumero(2, ", Local_Cobranca = ", CStr(mLocalCobranca))
			sqlNumero(2, ", Codigo_Conta = ", CStr(mCodigoConta))
			sqlTexto(2, ", Complemento = ", mComplemento)
			sqlData(2, ", [Data da Digitacao] = ", CStr(mDataDigitacao))
			sqlData(2, ", Data_Pagamento = ", CStr(mDataPagamento))
			sqlValor(2, ", Valor_Pagamento = ", CStr(mValorPagamento))
			sqlNumero(2, ", [Numero do Movimento do Caixa] = ", CStr(mNumeroMovimentoCaixa))
			sqlNumero(2, ", [Numero do Movimento do Caixa Baixa] = ", CStr(mNumeroMovimentoCaixaBaixa))
			sqlNumero(2, ", [Tipo de Baixa] = ", CStr(mTipoBaixa))

			gSQL += " WHERE Empresa = " & CStr(pEmpresa)

			gSQL += " AND Registro = " & CStr(pRegistro)

			cmd = New OleDbCommand(gSQL, gConn)
			' True only when at least one row matched the key; a key with no row gives False
			' without any message.
			If (cmd.ExecuteNonQuery > 0) Then
				retorno = True
			End If
		Catch
			MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try
		Return retorno
	End Function

	' ** Excluir **
	Public Function Excluir(ByVal pEmpresa As Short, ByVal pRegistro As Integer) As Boolean
		Dim retorno As Boolean = False

		Try
			' Removes only the rows matching the Empresa and Registro pair, and returns True if
			' any were removed.
			gSQL = "DELETE FROM Baixa_Pagar"
			gSQL += " WHERE Empresa = " & CStr(pEmpresa)
			gSQL += " AND Registro = " & CStr(pRegistro)

			cmd = New OleDbCommand(gSQL, gConn)
			If (cmd.ExecuteNonQuery > 0) Then
				retorno = True
			End If
		Catch
			MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try
		Return retorno
	End Function

	' ** Incluir **
	Public Function Incluir() As Boolean
		Dim retorno As Boolean = False

		Try
			' This column order must match the order of the value calls below, one value per
			' column and 17 in all; the last call closes the list with " )".
			gSQL = "INSERT INTO Baixa_Pagar ( Empresa, Registro, Codigo_Fornecedor, Nome_Fornecedor, Data_Emissao, "
			gSQL += "Data_Vencimento, Valor, Numero_Documento, Local_Cobranca, Codigo_Conta, "
			gSQL += "Complemento, [Data da Digitacao], Data_Pagamento, Valor_Pagamento, [Numero do Movimento do Caixa], "
			gSQL += "[Numero do Movimento do Caixa Baixa], [Tipo de Baixa] ) VALUES ( "
            ' Registro is not generated here; it comes from the field the caller set before
            ' calling Incluir.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mRegistro), ", ")
			sqlNumero(1, CStr(mCodigoFornecedor), ", ")
			sqlTexto(1, mNomeFornecedor, ", ")
			sqlData(1, CStr(mDataEmissao), ", ")
			sqlData(1, CStr(mDataVencimento), ", ")
			sqlValor(1, CStr(mValor), ", ")
			sqlTexto(1, mNumeroDocumento, ", ")
			sqlNumero(1, CStr(mLocalCobranca), ", ")
			sqlNumero(1, CStr(mCodigoConta), ", ")
			sqlTexto(1, mComplemento, ", ")
			sqlData(1, CStr(mDataDigitacao), ", ")
			sqlData(1, CStr(mDataPagamento), ", ")
			sqlValor(1, CStr(mValorPagamento), ", ")
			sqlNumero(1, CStr(mNumeroMovimentoCaixa), ", ")
			sqlNumero(1, CStr(mNumeroMovimentoCaixaBaixa), ", ")
			sqlNumero(1, CStr(mTipoBaixa), " )")

			cmd = New OleDbCommand(gSQL, gConn)
			If (cmd.ExecuteNonQuery > 0) Then
				retorno = True
			End If
		Catch
			MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try
		Return retorno
	End Function

	' Localiza pela Empresa e pelo Registro
	Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pRegistro As Integer) As Boolean
		Dim retorno As Boolean = False

		' Builds the key condition and lets Localizar fetch the single first row, copy it into the
		' fields and close the reader.
		Dim mCondicao As String = " WHERE Empresa = " & CStr(pEmpresa)

		mCondicao += " AND Registro = " & CStr(pRegistro)

		gSQL = PreparaSQL(mCondicao)

		retorno = Localizar(1, True, True, True)

		Return retorno
	End Function

	Public Function LocalizarUltimoFornecedor(ByVal pEmpresa As Short, ByVal pCodigoFornecedor As Short) As Boolean
		Dim retorno As Boolean = False
		Dim mTipoOrdem As String

		Dim mCondicao As String = " WHERE Empresa = " & CStr(pEmpresa)
		mCondicao += " AND Codigo_Fornecedor = " & CStr(pCodigoFornecedor)
		' Descending Registro plus the Top 1 added by Localizar loads the supplier's row with the
		' highest Registro; for example, rows 3, 8 and 5 for the supplier load row 8.
		mTipoOrdem = "ORDER BY Registro DESC"

		gSQL = PreparaSQL(mCondicao, mTipoOrdem)

		retorno = Localizar(1, True, True, True)

		Return retorno
	End Function
#End Region

#Region " MontaDS "
    ''' <summary>
    ''' Runs any caller-supplied SELECT and fills a table named Baixa_Pagar in a new DataSet. On
    ''' error the message is shown, and because the Catch has no Return, the function returns
    ''' Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet()

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Baixa_Pagar")

            Return ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region " Atribui Valor "
	' Atribui as Propriedades da Classe os valores dos campos da tabela
	Private Sub AtribuiValor()
		' Must only be called while drTabela is positioned on a row. Only the four date columns
		' are checked for null; the others are assigned directly, so a null in any of them raises
		' a conversion error.
		Empresa = drTabela("Empresa")
		Registro = drTabela("Registro")
		CodigoFornecedor = drTabela("Codigo_Fornecedor")
		NomeFornecedor = drTabela("Nome_Fornecedor")
		If IsDBNull(drTabela("Data_Emissao")) Then
			' The string converts to a Date holding only midnight, whose date part is 1 January of
			' year 1, the same as an unassigned Date.
			DataEmissao = "00:00:00"
		Else
			DataEmissao = drTabela("Data_Emissao")
		End If
		If IsDBNull(drTabela("Data_Vencimento")) Then
			DataVencimento = "00:00:00"
		Else
			DataVencimento = drTabela("Data_Vencimento")
		End If
		Valor = drTabela("Valor")
		NumeroDocumento = drTabela("Numero_Documento")
		LocalCobranca = drTabela("Local_Cobranca")
		CodigoConta = drTabela("Codigo_Conta")
		Complemento = drTabela("Complemento")
		If IsDBNull(drTabela("Data da Digitacao")) Then
			DataDigitacao = "00:00:00"
		Else
			DataDigitacao = drTabela("Data da Digitacao")
		End If
		If IsDBNull(drTabela("Data_Pagamento")) Then
			DataPagamento = "00:00:00"
		Else
			DataPagamento = drTabela("Data_Pagamento")
		End If
		ValorPagamento = drTabela("Valor_Pagamento")
		NumeroMovimentoCaixa = drTabela("Numero do Movimento do Caixa")
		NumeroMovimentoCaixaBaixa = drTabela("Numero do Movimento do Caixa Baixa")
		TipoBaixa = drTabela("Tipo de Baixa")
	End Sub
#End Region

#Region " Localizar "
	''' <summary>
	''' pQtdRegistro limits the rows, pLeRegistro reads the first row, pAtribuiValor copies it into
	''' the fields, and pFecha closes the reader and command afterwards. Returns True when a row was
	''' read, or when no read was requested and the query ran.
	''' </summary>
	Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
		Dim retorno As Boolean = False
		Dim tamSQL As Short = Len(gSQL)

		If pQtdRegistro > 0 Then
			' Inserts the limit after the leading keyword, since the first six characters are
			' SELECT: "SELECT Empresa, ..." becomes "SELECT Top 1 Empresa, ...". gSQL must
			' therefore start with SELECT, as PreparaSQL's output does.
			gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, tamSQL - 6)
		End If

		Try
			cmd = New OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader()

			If pLeRegistro = True Then
				If drTabela.Read = True Then
					If pAtribuiValor = True Then
						AtribuiValor()
					End If
					retorno = True
				End If
			Else
				retorno = True
			End If
		Catch
			MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			' Both callers in this class pass True, so the reader is closed before returning and
			' only the loaded field values remain.
			If pFecha Then
				If Not drTabela Is Nothing Then drTabela.Close()
				cmd.Dispose()
			End If
		End Try
		Return retorno
	End Function
#End Region

	''' <summary>
	''' Appends the condition and the optional ordering to the fixed column list; Trim drops the
	''' trailing space left when no ordering is given. The column names here must stay in step with
	''' AtribuiValor, which reads the columns by name.
	''' </summary>
	Private Function PreparaSQL(ByVal pCondicao As String, Optional ByVal pTipoOrdem As String = "") As String
		Dim retorno As String

		retorno = Trim("SELECT Empresa, Registro, Codigo_Fornecedor, Nome_Fornecedor, Data_Emissao, Data_Vencimento, Valor, Numero_Documento, Local_Cobranca, Codigo_Conta, Complemento, [Data da Digitacao], Data_Pagamento, Valor_Pagamento, [Numero do Movimento do Caixa], [Numero do Movimento do Caixa Baixa], [Tipo de Baixa] FROM Baixa_Pagar " & pCondicao & " " & pTipoOrdem)

		Return retorno
	End Function
End Class
