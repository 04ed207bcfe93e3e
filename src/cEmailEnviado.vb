' Maps one row of the EmailEnviado table, keyed by Empresa plus Numero, onto private fields
' exposed as properties, and offers insert, update, delete and record-by-record navigation over
' the shared connection gConn. Every lookup builds a SELECT with PreparaSQL into the shared gSQL
' string, then Localizar inserts TOP n, runs it through the class-level cmd and drTabela, and
' copies the first row into the fields with AtribuiValor. Writes bind the fields through
' AdicionaValoresParametros as positional parameters. Errors are shown in a message box and become
' a False or Nothing result instead of propagating.
Imports System.Windows.Forms

Public Class cEmailEnviado
	' ----------------------------------------------------------------------------------------------------
	' *** Declaração de Variáveis
	' ----------------------------------------------------------------------------------------------------
	Private mEmpresa As Short
	Private mNumero As Integer
	Private mRemetente As String
	Private mDestinatario As String
	Private mEmailRemetente As String
	Private mEmailDestinatario As String
	Private mAssunto As String
	Private mMensagem As String
	''' <summary>
	''' Both dates are kept as text and are bound as VarWChar parameters on writes, so their format
	''' is whatever the caller stores.
	''' </summary>
	Private mCriadoEm As String
	Private mEnviadoEm As String
	Private mIPRemetente As String
	''' <summary>
	''' A False value marks the row as pending, which is what ExisteEmailEnviar searches for.
	''' </summary>
	Private mEmailEnviado As Boolean
	Private mEmailConcluido As Boolean

	''' <summary>
	''' These three objects are shared by every method; each method replaces cmd, and drTabela stays
	''' open after Localizar whenever it is called with pFecha False.
	''' </summary>
	Private daTabela As OleDb.OleDbDataAdapter
	Private drTabela As OleDb.OleDbDataReader
	Private cmd As OleDb.OleDbCommand
	
	' ----------------------------------------------------------------------------------------------------
	' *** Declaração de Propriedades
	' ----------------------------------------------------------------------------------------------------
    Public Property Empresa() As Short
        Get
            Return mEmpresa
        End Get

        Set(value As Short)
            mEmpresa = value
        End Set
    End Property

    Public Property Numero() As Integer
        Get
            Return mNumero
        End Get

        Set(value As Integer)
            mNumero = value
        End Set
    End Property

    Public Property Remetente() As String
        Get
            Return mRemetente
        End Get

        Set(value As String)
            mRemetente = value
        End Set
    End Property

    Public Property Destinatario() As String
        Get
            Return mDestinatario
        End Get

        Set(value As String)
            mDestinatario = value
        End Set
    End Property

    Public Property EmailRemetente() As String
        Get
            Return mEmailRemetente
        End Get

        Set(value As String)
            mEmailRemetente = value
        End Set
    End Property

    Public Property EmailDestinatario() As String
        Get
            Return mEmailDestinatario
        End Get

        Set(value As String)
            mEmailDestinatario = value
        End Set
    End Property

    Public Property Assunto() As String
        Get
            Return mAssunto
        End Get

        Set(value As String)
            mAssunto = value
        End Set
    End Property

    Public Property Mensagem() As String
        Get
            Return mMensagem
        End Get

        Set(value As String)
            mMensagem = value
        End Set
    End Property

    Public Property CriadoEm() As String
        Get
            Return mCriadoEm
        End Get

        Set(value As String)
            mCriadoEm = value
        End Set
    End Property

    Public Property EnviadoEm() As String
        Get
            Return mEnviadoEm
        End Get

        Set(value As String)
            mEnviadoEm = value
        End Set
    End Property

    Public Property IPRemetente() As String
        Get
            Return mIPRemetente
        End Get

        Set(value As String)
            mIPRemetente = value
        End Set
    End Property

    Public Property EmailEnviado() As Boolean
        Get
            Return mEmailEnviado
        End Get

        Set(value As Boolean)
            mEmailEnviado = value
        End Set
    End Property

    Public Property EmailConcluido() As Boolean
        Get
            Return mEmailConcluido
        End Get

        Set(value As Boolean)
            mEmailConcluido = value
        End Set
    End Property

#Region "M E T O D O S   P Ú B L I C O S"
	' ----------------------------------------------------------------------------------------------------
	' *** Método: Alterar
	' *** Finalidade: Alterar um registro na tabela EmailEnviado
	' ----------------------------------------------------------------------------------------------------
	Public Function Alterar(ByVal pEmpresa As Short, ByVal pNumero As Integer) As Boolean
		' The result turns True only when the UPDATE reports at least one affected row, so a key
		' that matches nothing returns False without any message.
		Alterar = False

		Try
			gSQL = "UPDATE EmailEnviado SET "
			' The placeholder order must match the order in AdicionaValoresParametros, because OLE
			' DB binds ? parameters by position and ignores their names.
			gSQL = gSQL & "Empresa = ?, Numero = ?, Remetente = ?, Destinatario = ?, [Email Remetente] = ?, "
			gSQL = gSQL & "[Email Destinatario] = ?, Assunto = ?, Mensagem = ?, [Criado Em] = ?, [Enviado Em] = ?, "
			gSQL = gSQL & "[IP Remetente] = ?, [Email Enviado] = ?, [Email Concluido] = ?"

			' The WHERE clause uses the arguments, while SET uses the fields, so the key itself
			' can change: Alterar(1, 5) with Numero set to 6 moves record 5 to number 6.
			gSQL = gSQL & " WHERE Empresa = " & pEmpresa
			gSQL = gSQL & " AND Numero = " & pNumero

			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			Call AdicionaValoresParametros()

			If cmd.ExecuteNonQuery() > 0 Then
				Alterar = True
			End If

		Catch
            ' Any exception is swallowed here, and the method returns False.
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

		Finally
			cmd.Dispose()

		End Try

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: Excluir
	' *** Finalidade: Excluir um registro na tabela EmailEnviado
	' ----------------------------------------------------------------------------------------------------
	Public Function Excluir(ByVal pEmpresa As Short, ByVal pNumero As Integer) As Boolean
		' Returns True only if the DELETE removed at least one row; an unmatched key gives False.
		Excluir = False

		Try
			gSQL = "DELETE FROM EmailEnviado"
			gSQL = gSQL & " WHERE Empresa = " & pEmpresa
			gSQL = gSQL & " AND Numero = " & pNumero

			cmd = New OleDb.OleDbCommand(gSQL, gConn)

			If cmd.ExecuteNonQuery() > 0 Then
				Excluir = True
			End If

		Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

		Finally
			cmd.Dispose()

		End Try

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: ExisteEmailEnviar
	' *** Finalidade: Verificar se existe e-mail para ser enviado
	' ----------------------------------------------------------------------------------------------------
	Public Function ExisteEmailEnviar() As Boolean
		ExisteEmailEnviar = False

		Dim sCondicao As String
		' The condition selects rows whose Email Enviado flag is false, with the literal formatted
		' by PreparaBooleano.
		sCondicao = " WHERE [Email Enviado] = " & PreparaBooleano(False)

		gSQL = Me.PreparaSQL(sCondicao, "ORDER BY Empresa, Numero")

		' With TOP 1 and ordering by Empresa, then Numero, a True result means the first pending
		' email across all companies is now loaded into the fields, replacing whatever record was
		' held before.
		ExisteEmailEnviar = Localizar(1, True, True, True)

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: Incluir
	' *** Finalidade: Incluir um registro na tabela EmailEnviado
	' ----------------------------------------------------------------------------------------------------
	Public Function Incluir() As Boolean
		Incluir = False

		Try
			' Numero is always recomputed as one above the highest number for mEmpresa,
			' overwriting any value the caller set. ProximoRegistro also overwrites gSQL and cmd,
			' which is why the INSERT text is built only after this call.
			mNumero = ProximoRegistro(mEmpresa)

			gSQL = "INSERT INTO EmailEnviado ( Empresa, Numero, Remetente, Destinatario, [Email Remetente], "
			gSQL = gSQL & "[Email Destinatario], Assunto, Mensagem, [Criado Em], [Enviado Em], "
			gSQL = gSQL & "[IP Remetente], [Email Enviado], [Email Concluido]  ) VALUES ( "
			' Thirteen placeholders, one for each parameter added by AdicionaValoresParametros, in
			' the same column order.
			gSQL = gSQL & "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ? )"

			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			Call AdicionaValoresParametros()

			If cmd.ExecuteNonQuery() > 0 Then
				Incluir = True
			End If

		Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

		Finally
			cmd.Dispose()

		End Try

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: LocalizarAnterior
	' *** Finalidade: Localizar um registro na tabela EmailEnviado
	' ----------------------------------------------------------------------------------------------------
	Public Function LocalizarAnterior() As Boolean
		' Navigation uses the currently loaded mEmpresa and mNumero as the cursor position.
		LocalizarAnterior = False

		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & mEmpresa
		' With descending order and TOP 1, this returns the nearest lower number: with records 2,
		' 5 and 9 and the current record at 5, it loads 2. When no row is found, the fields keep
		' their old values.
		sCondicao += " AND Numero < " & mNumero

		gSQL = Me.PreparaSQL(sCondicao, "ORDER BY Numero DESC")

		If Localizar(1, True, True, True) Then
			LocalizarAnterior = True
		End If

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: LocalizarCodigo
	' *** Finalidade: Localizar um registro na tabela EmailEnviado
	' ----------------------------------------------------------------------------------------------------
	Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pNumero As Integer) As Boolean
		LocalizarCodigo = False

		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & pEmpresa
		sCondicao += " AND Numero = " & pNumero

		' The full key is given, so at most one row is expected.
		gSQL = Me.PreparaSQL(sCondicao, "") ' sem ordenação, pois é o código

		If Localizar(1, True, True, True) Then
			LocalizarCodigo = True
		End If

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: LocalizarPrimeiro
	' *** Finalidade: Localizar um registro na tabela EmailEnviado
	' ----------------------------------------------------------------------------------------------------
	Public Function LocalizarPrimeiro() As Boolean
		LocalizarPrimeiro = False

		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & mEmpresa

		' Ascending order with TOP 1 loads the lowest Numero of the current company.
		gSQL = Me.PreparaSQL(sCondicao, "ORDER BY Numero ASC")

		If Localizar(1, True, True, True) Then
			LocalizarPrimeiro = True
		End If

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: LocalizarProximo
	' *** Finalidade: Localizar um registro na tabela EmailEnviado
	' ----------------------------------------------------------------------------------------------------
	Public Function LocalizarProximo() As Boolean
		LocalizarProximo = False

		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & mEmpresa
		' With records 2, 5 and 9 and the current record at 5, this loads 9; at 9 it returns False
		' and leaves the fields unchanged.
		sCondicao += " AND Numero > " & mNumero

		gSQL = Me.PreparaSQL(sCondicao, "ORDER BY Numero ASC")

		If Localizar(1, True, True, True) Then
			LocalizarProximo = True
		End If

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: LocalizarUltimo
	' *** Finalidade: Localizar um registro na tabela EmailEnviado
	' ----------------------------------------------------------------------------------------------------
	Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
		' Unlike LocalizarPrimeiro, this takes the company as an argument instead of using
		' mEmpresa, then loads that company's highest Numero.
		LocalizarUltimo = False

		Dim sCondicao As String
		sCondicao = " WHERE Empresa = " & pEmpresa

		gSQL = Me.PreparaSQL(sCondicao, "ORDER BY Numero DESC")

		If Localizar(1, True, True, True) Then
			LocalizarUltimo = True
		End If

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: MontaDS
	' *** Finalidade: Monta e atribui o conteúdo de Recordset em um DataSet
	' *** Parâmetros: pSQL = comando SQL que seleciona os registros
	' ----------------------------------------------------------------------------------------------------
	Public Function MontaDS(ByVal pSQL As String) As System.Data.DataSet
		Dim tmpDataSet As System.Data.DataSet
		Dim dsTabela As New System.Data.DataSet
		Try
			' pSQL runs as given, with no TOP insertion, and every returned row goes into a table
			' named EmailEnviado inside a new DataSet.
			daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(dsTabela, "EmailEnviado")
			tmpDataSet = dsTabela

		Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

		Finally

		End Try

		' If Fill throws, tmpDataSet was never assigned, so Nothing is returned after the message.
		Return tmpDataSet

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: ProximoRegistro
	' *** Finalidade: Buscar o próximo registro possível
	' ----------------------------------------------------------------------------------------------------
	Public Function ProximoRegistro(ByVal pEmpresa As Short) As Integer
		' A company with no rows gets number 1.
		ProximoRegistro = 1

		gSQL = ""
		gSQL = gSQL & "SELECT Numero"
		gSQL = gSQL & "  FROM EmailEnviado"
		gSQL = gSQL & " WHERE Empresa = " & pEmpresa
		gSQL = gSQL & " ORDER BY Numero DESC"

		' The reader is read, but the row is neither copied into the fields nor closed, so Numero
		' can be read here: if the highest is 41, the result is 42.
		If Me.Localizar(1, True, False, False) Then
			ProximoRegistro = CInt(drTabela.Item("Numero") + 1)
		End If
		' Localizar left the reader and the command open because pFecha was False, so they are
		' released here.
		If drTabela IsNot Nothing Then drTabela.Close()
		cmd.Dispose()

	End Function

#End Region

#Region "M E T O D O S   P R I V A D O S"
	' ----------------------------------------------------------------------------------------------------
	' *** Método: AdicionaValoresParametros
	' *** Finalidade: Atribuir os valores das propriedades aos parâmetros do comando
	' ----------------------------------------------------------------------------------------------------
	Private Sub AdicionaValoresParametros()
		' Thirteen parameters are added in exactly the column order of the INSERT and UPDATE
		' texts, and both statements depend on that order. Each call adds to a freshly created
		' cmd.
		cmd.Parameters.Add("@Empresa", System.Data.OleDb.OleDbType.SmallInt).Value = mEmpresa
		cmd.Parameters.Add("@Numero", System.Data.OleDb.OleDbType.Integer).Value = mNumero
		Call AdicionaTexto("@Remetente", mRemetente)
		Call AdicionaTexto("@Destinatario", mDestinatario)
		Call AdicionaTexto("@EmailRemetente", mEmailRemetente)
		Call AdicionaTexto("@EmailDestinatario", mEmailDestinatario)
		Call AdicionaTexto("@Assunto", mAssunto)
		Call AdicionaTexto("@Mensagem", mMensagem)
		Call AdicionaTexto("@CriadoEm", mCriadoEm)
		Call AdicionaTexto("@EnviadoEm", mEnviadoEm)
		Call AdicionaTexto("@IPRemetente", mIPRemetente)
		cmd.Parameters.Add("@EmailEnviado", System.Data.OleDb.OleDbType.Boolean).Value = mEmailEnviado
		cmd.Parameters.Add("@EmailConcluido", System.Data.OleDb.OleDbType.Boolean).Value = mEmailConcluido

	End Sub

	' ----------------------------------------------------------------------------------------------------
	' *** Método: AdicionaTexto
	' *** Finalidade: Adicionar um parâmetro de texto ao comando
	' ----------------------------------------------------------------------------------------------------
	Private Sub AdicionaTexto(ByVal pNome As String, ByVal pValor As String)
		' Nothing becomes an empty string, so an unset text property is stored as empty text and
		' the parameter still has a value.
		If pValor Is Nothing Then
			pValor = ""
		End If
		cmd.Parameters.Add(pNome, System.Data.OleDb.OleDbType.VarWChar).Value = pValor

	End Sub
	' ----------------------------------------------------------------------------------------------------
	' *** Método: AtribuiValor
	' *** Finalidade: Atribuir um valor das colunas para as propriedades
	' ----------------------------------------------------------------------------------------------------
	Private Sub AtribuiValor()
		' Columns are read by name from the row where Read has positioned drTabela and converted
		' implicitly to each field's type. This runs inside Localizar's Try, so a failed
		' conversion is reported there.
		mEmpresa = drTabela.Item("Empresa")
		mNumero = drTabela.Item("Numero")
		mRemetente = drTabela.Item("Remetente")
		mDestinatario = drTabela.Item("Destinatario")
		mEmailRemetente = drTabela.Item("Email Remetente")
		mEmailDestinatario = drTabela.Item("Email Destinatario")
		mAssunto = drTabela.Item("Assunto")
		mMensagem = drTabela.Item("Mensagem")
		mCriadoEm = drTabela.Item("Criado Em")
		mEnviadoEm = drTabela.Item("Enviado Em")
		mIPRemetente = drTabela.Item("IP Remetente")
		mEmailEnviado = drTabela.Item("Email Enviado")
		mEmailConcluido = drTabela.Item("Email Concluido")

	End Sub

	' ----------------------------------------------------------------------------------------------------
	' *** Método: Localizar
	' *** Finalidade: Localizar o registro do comando SQL montando
	' ----------------------------------------------------------------------------------------------------
	Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
		Localizar = False

		' The length is taken before the TOP splice, because the splice changes gSQL.
		Dim tamSQL As Short
		tamSQL = Len(gSQL)

		If pQtdRegistro > 0 Then
			' TOP is spliced in after the first six characters, so gSQL must begin with SELECT:
			' "SELECT Numero FROM ..." with 1 becomes "SELECT Top 1 Numero FROM ...".
			gSQL = Mid$(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid$(gSQL, 7, tamSQL - 6)
		End If

		Try
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader()
			' With pLeRegistro False, the result is True without any read, and the reader is left
			' before its first row for the caller.
			If pLeRegistro Then
				If drTabela.Read() Then
					Localizar = True
					' With pAtribuiValor False, a row is read but the fields stay untouched, which
					' lets ProximoRegistro read a single column itself.
					If pAtribuiValor = True Then
						Call AtribuiValor()
					End If
				End If
			Else
				Localizar = True
			End If

		Catch
            ' The error is shown, and the function returns False.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

		Finally
			' When pFecha is False, the caller becomes responsible for closing drTabela and
			' disposing cmd, as ProximoRegistro does.
			If pFecha = True Then
				If drTabela IsNot Nothing Then drTabela.Close()
				cmd.Dispose()
			End If

		End Try

	End Function

	' ----------------------------------------------------------------------------------------------------
	' *** Método: PreparaSQL
	' *** Finalidade: Preparar o comando SQL
	' ----------------------------------------------------------------------------------------------------
	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
		Dim sSQL As String
		' Trim drops the trailing space left when pTipoOrdem is empty. pCondicao must start with
		' its own WHERE, and the text always starts with SELECT, which the TOP splice in Localizar
		' relies on.
		sSQL = Trim("SELECT Empresa, Numero, Remetente, Destinatario, [Email Remetente], [Email Destinatario], " & _
					"Assunto, Mensagem, [Criado Em], [Enviado Em], [IP Remetente], [Email Enviado], " & _
					"[Email Concluido] FROM EmailEnviado " & pCondicao & " " & pTipoOrdem)

		Return sSQL

	End Function

#End Region

End Class
