Imports System.Data.OleDb
''' <summary>
''' Loads, inserts, updates, deletes and steps through rows of the Cliente table on the central
''' database, keeping one row's columns in private fields exposed as properties. Each public method
''' builds its SQL text in the shared gSQL, opens a fresh OleDbConnection through
''' AbreConexaoCentral, runs the command, and closes the connection in its Finally block. All
''' lookups go through PreparaSQL and then Localizar, which adds a Top clause, runs the reader and
''' copies the first row into the fields with AtribuiValor. The navigation methods depend on the
''' current Codigo, so a row must be loaded first. Construction runs DefineConexaoCentral, which
''' sets the global connection string the later calls use.
''' </summary>
Public Class cClienteNFe


#Region " Coleção de propriedades "

	''' <summary>
	''' Each field holds one column of Cliente under its bracketed column name; AtribuiValor fills
	''' them from a reader, and Alterar and Incluir write them back in the same column order.
	''' </summary>
	Private mCodigo As Integer
	Private mRazaoSocial As String
	Private mEndereco As String
	Private mBairro As String
	Private mCidade As String
	Private mUF As String
	Private mCEP As String
	Private mTelefone As String
	Private mCPF As String
	Private mCGC As String
	Private mIdentidade As String
	Private mOrgaoEmissor As String
	Private mInscricaoEstadual As String
	Private mCodigoVencimento As Short
	Private mCodigoConvenio As Short
	Private mEmpresa As Short
	Private mInativo As Boolean
	Private mImprimeDuplicata As Boolean
	Private mEmail As String
	Private mFormaPagamento As String
	Private mGeraNotaAbastecimento As Boolean
	Private mImprimeDadosECF As Boolean
	Private mCodigoGrupoCliente As Short
	Private mNomeConjuge As String
	Private mCPFConjuge As String
	Private mNomeMae As String
	Private mTelefone2 As String
	Private mFAX As String
	Private mCelular As String
	Private mDataAlteracao As DateTime
	Private mDescontoEspecial As Boolean

	''' <summary>
	''' Codigo is the row key: LocalizarAnterior and LocalizarProximo search relative to it, and
	''' Incluir overwrites it with ProximoCodigo before inserting.
	''' </summary>
	Public Property Codigo() As Integer
		Get
			Return mCodigo
		End Get
		Set(ByVal Value As Integer)
			mCodigo = Value
		End Set
	End Property

	Public Property RazaoSocial() As String
		Get
			Return mRazaoSocial
		End Get
		Set(ByVal Value As String)
			mRazaoSocial = Value
		End Set
	End Property

	Public Property Endereco() As String
		Get
			Return mEndereco
		End Get
		Set(ByVal Value As String)
			mEndereco = Value
		End Set
	End Property

	Public Property Bairro() As String
		Get
			Return mBairro
		End Get
		Set(ByVal Value As String)
			mBairro = Value
		End Set
	End Property

	Public Property Cidade() As String
		Get
			Return mCidade
		End Get
		Set(ByVal Value As String)
			mCidade = Value
		End Set
	End Property

	Public Property UF() As String
		Get
			Return mUF
		End Get
		Set(ByVal Value As String)
			mUF = Value
		End Set
	End Property

	Public Property CEP() As String
		Get
			Return mCEP
		End Get
		Set(ByVal Value As String)
			mCEP = Value
		End Set
	End Property

	Public Property Telefone() As String
		Get
			Return mTelefone
		End Get
		Set(ByVal Value As String)
			mTelefone = Value
		End Set
	End Property

	Public Property CPF() As String
		Get
			Return mCPF
		End Get
		Set(ByVal Value As String)
			mCPF = Value
		End Set
	End Property

	Public Property CGC() As String
		Get
			Return mCGC
		End Get
		Set(ByVal Value As String)
			mCGC = Value
		End Set
	End Property

	Public Property Identidade() As String
		Get
			Return mIdentidade
		End Get
		Set(ByVal Value As String)
			mIdentidade = Value
		End Set
	End Property

	Public Property OrgaoEmissor() As String
		Get
			Return mOrgaoEmissor
		End Get
		Set(ByVal Value As String)
			mOrgaoEmissor = Value
		End Set
	End Property

	Public Property InscricaoEstadual() As String
		Get
			Return mInscricaoEstadual
		End Get
		Set(ByVal Value As String)
			mInscricaoEstadual = Value
		End Set
	End Property

	Public Property CodigoVencimento() As Short
		Get
			Return mCodigoVencimento
		End Get
		Set(ByVal Value As Short)
			mCodigoVencimento = Value
		End Set
	End Property

	Public Property CodigoConvenio() As Short
		Get
			Return mCodigoConvenio
		End Get
		Set(ByVal Value As Short)
			mCodigoConvenio = Value
		End Set
	End Property

	Public Property Empresa() As Short
		Get
			Return mEmpresa
		End Get
		Set(ByVal Value As Short)
			mEmpresa = Value
		End Set
	End Property

	Public Property Inativo() As Boolean
		Get
			Return mInativo
		End Get
		Set(ByVal Value As Boolean)
			mInativo = Value
		End Set
	End Property

	Public Property ImprimeDuplicata() As Boolean
		Get
			Return mImprimeDuplicata
		End Get
		Set(ByVal Value As Boolean)
			mImprimeDuplicata = Value
		End Set
	End Property

	Public Property Email() As String
		Get
			Return mEmail
		End Get
		Set(ByVal Value As String)
			mEmail = Value
		End Set
	End Property

	Public Property FormaPagamento() As String
		Get
			Return mFormaPagamento
		End Get
		Set(ByVal Value As String)
			mFormaPagamento = Value
		End Set
	End Property

	Public Property GeraNotaAbastecimento() As Boolean
		Get
			Return mGeraNotaAbastecimento
		End Get
		Set(ByVal Value As Boolean)
			mGeraNotaAbastecimento = Value
		End Set
	End Property

	Public Property ImprimeDadosECF() As Boolean
		Get
			Return mImprimeDadosECF
		End Get
		Set(ByVal Value As Boolean)
			mImprimeDadosECF = Value
		End Set
	End Property

	Public Property CodigoGrupoCliente() As Short
		Get
			Return mCodigoGrupoCliente
		End Get
		Set(ByVal Value As Short)
			mCodigoGrupoCliente = Value
		End Set
	End Property

	Public Property NomeConjuge() As String
		Get
			Return mNomeConjuge
		End Get
		Set(ByVal Value As String)
			mNomeConjuge = Value
		End Set
	End Property

	Public Property CPFConjuge() As String
		Get
			Return mCPFConjuge
		End Get
		Set(ByVal Value As String)
			mCPFConjuge = Value
		End Set
	End Property

	Public Property NomeMae() As String
		Get
			Return mNomeMae
		End Get
		Set(ByVal Value As String)
			mNomeMae = Value
		End Set
	End Property

	Public Property Telefone2() As String
		Get
			Return mTelefone2
		End Get
		Set(ByVal Value As String)
			mTelefone2 = Value
		End Set
	End Property

	Public Property FAX() As String
		Get
			Return mFAX
		End Get
		Set(ByVal Value As String)
			mFAX = Value
		End Set
	End Property

	Public Property Celular() As String
		Get
			Return mCelular
		End Get
		Set(ByVal Value As String)
			mCelular = Value
		End Set
	End Property

	''' <summary>
	''' A row whose Data da Alteracao is null loads as the time-only value "00:00:00", which has no
	''' date part.
	''' </summary>
	Public Property DataAlteracao() As DateTime
		Get
			Return mDataAlteracao
		End Get
		Set(ByVal Value As DateTime)
			mDataAlteracao = Value
		End Set
	End Property

	Public Property DescontoEspecial() As Boolean
		Get
			Return mDescontoEspecial
		End Get
		Set(ByVal Value As Boolean)
			mDescontoEspecial = Value
		End Set
	End Property

#End Region

#Region " Coleção de métodos públicos "


	''' <summary>
	''' pCodigo picks the row to change, while the SET list also writes mCodigo to Codigo. Setting
	''' Codigo to a different value before calling renumbers the row. Returns True only when at
	''' least one row was updated.
	''' </summary>
	Public Function Alterar(ByVal pCodigo As Integer) As Boolean

		Alterar = False
		Try
			' With mode 2 each helper call takes the column prefix first and the value second.
			' Only the first prefix has no leading comma, so the order of these calls has to stay
			' as it is.
			gSQL = "UPDATE Cliente SET "
			sqlNumero(2, "Codigo = ", mCodigo)
			sqlTexto(2, ", [Razao Social] = ", mRazaoSocial)
			sqlTexto(2, ", Endereco = ", mEndereco)
			sqlTexto(2, ", Bairro = ", mBairro)
			sqlTexto(2, ", Cidade = ", mCidade)
			sqlTexto(2, ", UF = ", mUF)
			sqlTexto(2, ", CEP = ", mCEP)
			sqlTexto(2, ", Telefone = ", mTelefone)
			sqlTexto(2, ", CPF = ", mCPF)
			sqlTexto(2, ", CGC = ", mCGC)
			sqlTexto(2, ", Identidade = ", mIdentidade)
			sqlTexto(2, ", [Orgao Emissor] = ", mOrgaoEmissor)
			sqlTexto(2, ", [Inscricao Estadual] = ", mInscricaoEstadual)
			sqlNumero(2, ", [Codigo do Vencimento] = ", mCodigoVencimento)
			sqlNumero(2, ", [Codigo do Convenio] = ", mCodigoConvenio)
			sqlNumero(2, ", Empresa = ", mEmpresa)
			sqlBoolean(2, ", Inativo = ", mInativo)
			sqlBoolean(2, ", [Imprime Duplicata] = ", mImprimeDuplicata)
			sqlTexto(2, ", Email = ", mEmail)
			sqlTexto(2, ", [Forma de Pagamento] = ", mFormaPagamento)
			sqlBoolean(2, ", [Gera Nota de Abastecimento] = ", mGeraNotaAbastecimento)
			sqlBoolean(2, ", [Imprime Dados no ECF] = ", mImprimeDadosECF)
			sqlNumero(2, ", [Codigo do Grupo de Cliente] = ", mCodigoGrupoCliente)
			sqlTexto(2, ", [Nome Conjuge] = ", mNomeConjuge)
			sqlTexto(2, ", [CPF Conjuge] = ", mCPFConjuge)
			sqlTexto(2, ", [Nome da Mae] = ", mNomeMae)
			sqlTexto(2, ", [Telefone 2] = ", mTelefone2)
			sqlTexto(2, ", FAX = ", mFAX)
			sqlTexto(2, ", Celular = ", mCelular)
			sqlDataHora(2, ", [Data da Alteracao] = ", mDataAlteracao.ToString)
			sqlBoolean(2, ", [Desconto Especial] = ", mDescontoEspecial.ToString)

			' pCodigo is appended as an integer, so the WHERE clause matches exactly one key
			' value.
			gSQL = gSQL & " WHERE Codigo = " & pCodigo
			If AbreConexaoCentral() Then
				cmd = New OleDbCommand(gSQL, oleConnCentral)
				' Zero affected rows means no row has that code. It is logged and returns False
				' instead of raising an error.
				If cmd.ExecuteNonQuery > 0 Then
					Alterar = True
				Else
					CriaLogRN(Me.GetType.Name + ":Alterar - Não foi possível alterar", Err.Description, gSQL)
				End If
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name + ":Alterar - Erro inesperado", Err.Description, gSQL)
		Finally
			' Runs on success, failure and exception alike, so each call leaves the central
			' connection closed.
			If cmd IsNot Nothing Then cmd.Dispose()
			FechaConexaoCentral()
		End Try

	End Function

	''' <summary>
	''' Deletes the row whose Codigo equals pCodigo. Returns False when no row matched, when the
	''' connection could not be opened, or on an exception.
	''' </summary>
	Public Function Excluir(ByVal pCodigo As Integer) As Boolean

		Excluir = False
		Try
			gSQL = "DELETE FROM Cliente"
			gSQL = gSQL + " WHERE Codigo = " & pCodigo
			If AbreConexaoCentral() Then
				cmd = New OleDbCommand(gSQL, oleConnCentral)
				If cmd.ExecuteNonQuery > 0 Then
					Excluir = True
				Else
					CriaLogRN(Me.GetType.Name + ":Excluir - Não foi possível excluir", Err.Description, gSQL)
				End If
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name + ":Excluir - Erro inesperado", Err.Description, gSQL)
		Finally
			If cmd IsNot Nothing Then cmd.Dispose()
			FechaConexaoCentral()
		End Try

	End Function

	''' <summary>
	''' Gives the row a new code and inserts every field as a new Cliente row. Returns True when the
	''' insert affected a row.
	''' </summary>
	Public Function Incluir() As Boolean

		Incluir = False
		Try
			' ProximoCodigo overwrites gSQL and opens and closes its own connection, so it has to
			' run before the INSERT text is built here.
			mCodigo = ProximoCodigo()
			gSQL = "INSERT INTO Cliente ( Codigo, [Razao Social], Endereco, Bairro, Cidade, "
			gSQL = gSQL + "UF, CEP, Telefone, CPF, CGC, "
			gSQL = gSQL + "Identidade, [Orgao Emissor], [Inscricao Estadual], [Codigo do Vencimento], [Codigo do Convenio], "
			gSQL = gSQL + "Empresa, Inativo, [Imprime Duplicata], Email, [Forma de Pagamento], [Gera Nota de Abastecimento], "
			gSQL = gSQL + "[Imprime Dados no ECF], [Codigo do Grupo de Cliente], [Nome Conjuge], [CPF Conjuge], "
			gSQL = gSQL + "[Nome da Mae], [Telefone 2], FAX, Celular, [Data da Alteracao], "
			gSQL = gSQL + "[Desconto Especial] ) VALUES ( "
			' With mode 1 the helpers take the value first and the trailing separator second, the
			' reverse of Alterar. The last call closes the VALUES list with " )" instead of a
			' comma.
			sqlNumero(1, mCodigo, ", ")
			sqlTexto(1, mRazaoSocial, ", ")
			sqlTexto(1, mEndereco, ", ")
			sqlTexto(1, mBairro, ", ")
			sqlTexto(1, mCidade, ", ")
			sqlTexto(1, mUF, ", ")
			sqlTexto(1, mCEP, ", ")
			sqlTexto(1, mTelefone, ", ")
			sqlTexto(1, mCPF, ", ")
			sqlTexto(1, mCGC, ", ")
			sqlTexto(1, mIdentidade, ", ")
			sqlTexto(1, mOrgaoEmissor, ", ")
			sqlTexto(1, mInscricaoEstadual, ", ")
			sqlNumero(1, mCodigoVencimento, ", ")
			sqlNumero(1, mCodigoConvenio, ", ")
			sqlNumero(1, mEmpresa, ", ")
			sqlBoolean(1, mInativo, ", ")
			sqlBoolean(1, mImprimeDuplicata, ", ")
			sqlTexto(1, mEmail, ", ")
			sqlTexto(1, mFormaPagamento, ", ")
			sqlBoolean(1, mGeraNotaAbastecimento, ", ")
			sqlBoolean(1, mImprimeDadosECF, ", ")
			sqlNumero(1, mCodigoGrupoCliente, ", ")
			sqlTexto(1, mNomeConjuge, ", ")
			sqlTexto(1, mCPFConjuge, ", ")
			sqlTexto(1, mNomeMae, ", ")
			sqlTexto(1, mTelefone2, ", ")
			sqlTexto(1, mFAX, ", ")
			sqlTexto(1, mCelular, ", ")
			sqlDataHora(1, mDataAlteracao.ToString, ", ")
			sqlBoolean(1, DescontoEspecial.ToString, " )")
			If AbreConexaoCentral() Then
				cmd = New OleDbCommand(gSQL, oleConnCentral)
				If cmd.ExecuteNonQuery > 0 Then
					Incluir = True
				Else
					CriaLogRN(Me.GetType.Name + ":Incluir - Não foi possível incluir", Err.Description, gSQL)
				End If
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name + ":Incluir - Erro inesperado", Err.Description, gSQL)
		Finally
			If cmd IsNot Nothing Then cmd.Dispose()
			FechaConexaoCentral()
		End Try

	End Function

	''' <summary>
	''' Loads the nearest row with a lower Codigo. Example: current Codigo 12 with stored codes 7,
	''' 10 and 15 selects 10. When none is lower it returns False and the fields keep their old
	''' values, because AtribuiValor only runs after a successful Read.
	''' </summary>
	Public Function LocalizarAnterior() As Boolean

		Dim sCondicao As String

		sCondicao = " WHERE Codigo < " & mCodigo
		LocalizarAnterior = False
		gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo DESC")
		LocalizarAnterior = Localizar(1)

	End Function

	''' <summary>
	''' Loads the row with exactly this code. On no match the previously loaded values stay in the
	''' fields.
	''' </summary>
	Public Function LocalizarCodigo(ByVal pCodigo As Integer) As Boolean

		Dim sCondicao As String

		sCondicao = " WHERE Codigo = " & pCodigo
		LocalizarCodigo = False
		gSQL = PreparaSQL(sCondicao, "")
		LocalizarCodigo = Localizar(1)

	End Function

	''' <summary>
	''' Exact-equality search on Razao Social. Because Localizar adds Top 1 with no ORDER BY, only
	''' one row is loaded when several rows share the name.
	''' </summary>
	Public Function LocalizarNome(ByVal pNome As String) As Boolean

		Dim sCondicao As String

		sCondicao = " WHERE [Razao Social] = " & PreparaTexto(pNome)
		LocalizarNome = False
		gSQL = PreparaSQL(sCondicao, "")
		LocalizarNome = Localizar(1)

	End Function

	''' <summary>
	''' An empty condition plus ascending order and Top 1 loads the lowest Codigo. LocalizarUltimo
	''' does the same with descending order to reach the highest.
	''' </summary>
	Public Function LocalizarPrimeiro() As Boolean

		LocalizarPrimeiro = False
		gSQL = PreparaSQL("", "ORDER BY Codigo ASC")
		LocalizarPrimeiro = Localizar(1)

	End Function

	''' <summary>
	''' Mirror of LocalizarAnterior: the nearest higher code. Example: current 10 with codes 7, 12
	''' and 15 selects 12.
	''' </summary>
	Public Function LocalizarProximo() As Boolean

		Dim sCondicao As String

		sCondicao = " WHERE Codigo > " & mCodigo
		LocalizarProximo = False
		gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo ASC")
		LocalizarProximo = Localizar(1)

	End Function

	Public Function LocalizarUltimo() As Boolean

		LocalizarUltimo = False
		gSQL = PreparaSQL("", "ORDER BY Codigo DESC")
		LocalizarUltimo = Localizar(1)

	End Function

	''' <summary>
	''' Returns one more than the highest Codigo below 50000, or 1 when no such row exists. Example:
	''' codes 7, 12 and 50010 give 13. Localizar is called with pAtribuiValor False so the loaded
	''' fields stay untouched, and with pFecha False so the reader stays open for reading Codigo
	''' here. That is why this method's own Finally closes the reader, command and connection.
	''' </summary>
	Public Function ProximoCodigo() As Integer

		Dim sCondicao As String

		sCondicao = " WHERE Codigo < " & 50000
		Try
			ProximoCodigo = 1
			gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo DESC")
			If Localizar(1, True, False, False) Then
				ProximoCodigo = drTabela("Codigo") + 1
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name + ":ProximoCodigo - Erro inesperado", Err.Description, gSQL)
		Finally
			If drTabela IsNot Nothing Then drTabela.Close()
			If cmd IsNot Nothing Then cmd.Dispose()
			FechaConexaoCentral()
		End Try

	End Function

#End Region

#Region " Coleção de métodos privados"

	''' <summary>
	''' Shared per-instance state. Every call replaces the connection and command, and drTabela
	''' stays open after Localizar when pFecha is False, until the caller closes it.
	''' </summary>
	Private oleConnCentral As OleDbConnection
	Private daTabela As OleDbDataAdapter
	Private drTabela As OleDbDataReader
	Private cmd As OleDbCommand

	Private ConfiguracaoDiversa As cConfiguracaoDiversa

	''' <summary>
	''' Creates a new connection from gStringConexaoCentral on every call. Returns False after
	''' logging when Open fails, and callers then skip running their command.
	''' </summary>
	Private Function AbreConexaoCentral() As Boolean

		AbreConexaoCentral = False
		Try
			oleConnCentral = New OleDbConnection(gStringConexaoCentral)
			oleConnCentral.Open()
			AbreConexaoCentral = True
		Catch ex As Exception
			' Only the connection string text before "PASSWORD=" is logged, matched
			' case-insensitively, so the password value and anything after it stay out of the log.
			CriaLogRN(Me.GetType.Name + ":AbreConexaoCentral - Erro inesperado", Err.Description, Split(gStringConexaoCentral, "PASSWORD=", -1, CompareMethod.Text)(0))
		End Try

	End Function

	''' <summary>
	''' Copies the current reader row into the properties in column order. secao tracks which column
	''' is being read, so the log shows "xLocal=n" for the column that failed.
	''' </summary>
	Private Sub AtribuiValor()

		Dim secao As Int16
		Try
			secao = 1
			Me.Codigo = drTabela("Codigo")
			secao = 2
			Me.RazaoSocial = drTabela("Razao Social")
			secao = 3
			Me.Endereco = drTabela("Endereco")
			secao = 4
			Me.Bairro = drTabela("Bairro")
			secao = 5
			Me.Cidade = drTabela("Cidade")
			secao = 6
			Me.UF = drTabela("UF")
			secao = 7
			Me.CEP = drTabela("CEP")
			secao = 8
			Me.Telefone = drTabela("Telefone")
			secao = 9
			Me.CPF = drTabela("CPF")
			secao = 10
			Me.CGC = drTabela("CGC")
			secao = 11
			Me.Identidade = drTabela("Identidade")
			secao = 12
			Me.OrgaoEmissor = drTabela("Orgao Emissor")
			secao = 13
			Me.InscricaoEstadual = drTabela("Inscricao Estadual")
			secao = 14
			Me.CodigoVencimento = drTabela("Codigo do Vencimento")
			secao = 15
			Me.CodigoConvenio = drTabela("Codigo do Convenio")
			secao = 16
			Me.Empresa = drTabela("Empresa")
			secao = 17
			Me.Inativo = drTabela("Inativo")
			secao = 18
			Me.ImprimeDuplicata = drTabela("Imprime Duplicata")
			secao = 19
			Me.Email = drTabela("Email")
			secao = 20
			Me.FormaPagamento = drTabela("Forma de Pagamento")
			secao = 21
			Me.GeraNotaAbastecimento = drTabela("Gera Nota de Abastecimento")
			secao = 22
			Me.ImprimeDadosECF = drTabela("Imprime Dados no ECF")
			secao = 23
			Me.CodigoGrupoCliente = drTabela("Codigo do Grupo de Cliente")
			secao = 24
			Me.NomeConjuge = drTabela("Nome Conjuge")
			secao = 25
			Me.CPFConjuge = drTabela("CPF Conjuge")
			secao = 26
			Me.NomeMae = drTabela("Nome da Mae")
			secao = 27
			Me.Telefone2 = drTabela("Telefone 2")
			secao = 28
			Me.FAX = drTabela("FAX")
			secao = 29
			Me.Celular = drTabela("Celular")
			secao = 30
			' Data da Alteracao is the only column checked for DBNull before assignment. If any
			' other column fails, the fields read before it have already changed and the rest keep
			' their old values.
			If IsDBNull(drTabela("Data da Alteracao")) Then
				Me.DataAlteracao = "00:00:00"
			Else
				Me.DataAlteracao = drTabela("Data da Alteracao")
			End If
			secao = 31
			Me.DescontoEspecial = drTabela("Desconto Especial")
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name + ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & secao)
		End Try

	End Sub

	''' <summary>
	''' Closes only an open connection, so it can run after a failed open or a second time without
	''' raising.
	''' </summary>
	Private Sub FechaConexaoCentral()

		Try
			If oleConnCentral.State = ConnectionState.Open Then
				oleConnCentral.Close()
			End If
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name + ":FechaConexaoCentral - Erro inesperado", Err.Description, "")
		End Try

	End Sub

	''' <summary>
	''' pQtdRegistro adds a Top clause when positive. pLeRegistro decides whether to Read the first
	''' row, pAtribuiValor whether that row is copied into the fields, and pFecha whether the
	''' reader, command and connection are closed before returning. Returns True when a row was
	''' read, or when the query merely ran and pLeRegistro is False.
	''' </summary>
	Private Function Localizar(ByVal pQtdRegistro As Int16, Optional ByVal pLeRegistro As Boolean = True, Optional ByVal pAtribuiValor As Boolean = True, Optional ByVal pFecha As Boolean = True) As Boolean

		Dim tamTotalComando As Int16

		Localizar = False
		tamTotalComando = Len(gSQL)
		If pQtdRegistro > 0 Then
			' Splits gSQL after its first six characters, which assumes it starts with SELECT.
			' Example: "SELECT Codigo, ..." with pQtdRegistro 1 becomes "SELECT Top 1 Codigo,
			' ...".
			gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, tamTotalComando - 6)
		End If
		Try
			If AbreConexaoCentral() Then
				cmd = New OleDbCommand(gSQL, oleConnCentral)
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
			End If
			'Agora não fecha o data reader, para ser manipulado após o chamada  da função
		Catch ex As Exception
			CriaLogRN(Me.GetType.Name & ":Localizar - Erro inesperado", Err.Description, gSQL)
		Finally
			' When pFecha is False everything stays open on success or failure alike, and the
			' caller must close drTabela, cmd and the connection, as ProximoCodigo does.
			If pFecha Then
				If drTabela IsNot Nothing Then drTabela.Close()
				If cmd IsNot Nothing Then cmd.Dispose()
				FechaConexaoCentral()
			End If
		End Try

	End Function

	''' <summary>
	''' Returns the full-column SELECT with the condition and ordering appended. Trim drops the
	''' trailing space left when pTipoOrdem is empty, for example "... FROM Cliente  WHERE Codigo =
	''' 5". pCondicao must begin with its own WHERE.
	''' </summary>
	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

		PreparaSQL = Trim("SELECT Codigo, [Razao Social], Endereco, Bairro, Cidade, UF, CEP, Telefone, " &
							"CPF, CGC, Identidade, [Orgao Emissor], [Inscricao Estadual], [Codigo do Vencimento], " &
							"[Codigo do Convenio], Empresa, Inativo, [Imprime Duplicata], Email, " &
							"[Forma de Pagamento], [Gera Nota de Abastecimento], [Imprime Dados no ECF], " &
							"[Codigo do Grupo de Cliente], [Nome Conjuge], [CPF Conjuge], [Nome da Mae], " &
							"[Telefone 2], FAX, Celular, [Data da Alteracao], [Desconto Especial] " &
							"FROM Cliente " &
							pCondicao & " " & pTipoOrdem)

	End Function

#End Region

	''' <summary>
	''' Each new instance reloads the central connection settings, so the global connection string
	''' reflects the current configuration rows.
	''' </summary>
	Public Sub New()

		ConfiguracaoDiversa = New cConfiguracaoDiversa
		DefineConexaoCentral(ConfiguracaoDiversa)

	End Sub

	' Builds gStringConexaoCentral from the central server named in ConfiguracaoDiversa; cCreditoNFe
	' calls it too.
	Friend Shared Sub DefineConexaoCentral(ByVal ConfiguracaoDiversa As cConfiguracaoDiversa)

		' Default catalog name, used when configuration row 1 "Nome BD Servidor Central" is not
		' found.
		Dim bd = "sgp_data"
		If ConfiguracaoDiversa.LocalizarCodigo(1, "Nome BD Servidor Central") Then
			bd = ConfiguracaoDiversa.Texto
		End If

		' When the server row is missing, gStringConexaoCentral is left exactly as it was before
		' this call.
		If ConfiguracaoDiversa.LocalizarCodigo(1, "IP do Servidor Central") Then
			' Like is the VB wildcard match, so a server text containing this host pattern
			' anywhere replaces gSenhaServidorCentralBD before the string is built.
			If ConfiguracaoDiversa.Texto Like "*cloudapp.net*" Then
				gSenhaServidorCentralBD = "<central-db-password>"
			End If
			' Produces a SQL Server OLE DB connection string naming the server, the catalog and
			' the login. AbreConexaoCentral cuts it at "PASSWORD=" before logging.
			gStringConexaoCentral = "PROVIDER=SQLOLEDB.1;DATA SOURCE=" _
											& ConfiguracaoDiversa.Texto & ";INITIAL CATALOG=" & bd & ";" _
											& "USER ID=sa;PASSWORD=" & gSenhaServidorCentralBD & ";"
		End If

	End Sub

End Class
