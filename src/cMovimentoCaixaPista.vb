Option Strict Off
Option Explicit On

Imports System.Data.OleDb

''' <summary>
''' Maps one row of the MovimentoCaixaPista table, keyed by company, date and movement number, onto
''' private fields and moves it to and from the database through OleDb. Search methods build a WHERE
''' clause and pass it to PreparaSQL, which wraps it in a full SELECT. The result is left in the
''' shared gSQL text for Localizar, which limits it to the first row and copies that row into the
''' fields through AtribuiValor. Incluir, Alterar and the delete methods build their own statements
''' from the fields or parameters and report success from the affected row count. The command and
''' reader fields are shared between these methods, so calls on one instance must come one at a
''' time.
''' </summary>
Public Class cMovimentoCaixaPista
	' OBJETIVO ARMAZENAR AS CARACTERISTICAS MOVVIMENTO DE CAIXA DO PISTA
	Private mEmpresa As Short ' COLUMN "EMPRESA" SMALLINT
	''' <summary>
	''' Only the date part is meaningful here, since the column is year to day; together with
	''' mEmpresa and mNumeroMovimento it forms the key.
	''' </summary>
	Private mData As Date ' COLUMN "DATA" DATETIME YEAR TO DAY
	''' <summary>
	''' Sequence within one company and date; Incluir overwrites it with ProximoRegistro, so a value
	''' set before inserting is ignored.
	''' </summary>
	Private mNumeroMovimento As Short ' COLUMN "NUMERO DO MOVIMENTO" SMALLINT
	Private mValor As Decimal ' COLUMN "VALOR" MONEY(16,2)
	Private mNumeroDocumento As String ' COLUMN "NUMERO DO DOCUMENTO" CHAR(8)
	Private mCodigoHistorico As Short ' COLUMN "CODIGO DO HISTORICO" SMALLINT
	Private mComplemento As String ' COLUMN "COMPLEMENTO" CHAR(50)
	Private mNumeroContaDebito As String ' COLUMN "NUMERO DA CONTA DEBITO" CHAR(21)
	Private mNumeroContaCredito As String ' COLUMN "NUMERO DA CONTA CREDITO" CHAR(21)
	Private mTipoMovimento As Short ' COLUMN "TIPO DO MOVIMENTO" SMALLINT
	Private mCodigoUsuario As Short ' COLUMN "CODIGO DO USUARIO" SMALLINT
	Private mPeriodo As Short ' COLUMN "PERIODO" SMALLINT
	Private mNumeroIlha As Short ' COLUMN "NUMERO DA ILHA" SMALLINT
	Private mDadosInterno As String ' COLUMN "DADOS INTERNO" CHAR(200)
	Private mCodigoLancamentoPadrao As Short ' COLUMN "CODIGO DO LANCAMENTO PADRAO" SMALLINT
	Private mDataDigitacao As Date ' COLUMN "DATA DA DIGITACAO" DATETIME YEAR TO DAY
	''' <summary>
	''' The hour columns keep only the time of day, while the separate date columns keep the day, so
	''' one moment is split across two Date fields.
	''' </summary>
	Private mHoraDigitacao As Date ' COLUMN "HORA DA DIGITACAO" DATETIME HOUR TO SECOND
	Private mDataAlteracao As Date ' COLUMN "DATA DA ALTERACAO" DATETIME YEAR TO DAY
	Private mHoraAlteracao As Date ' COLUMN "HORA DA ALTERACAO" DATETIME HOUR TO SECOND


	''' <summary>
	''' drTabela and cmd are reused by every query method; Localizar assigns them and, when asked
	''' not to close, leaves the reader open for the caller to read and close.
	''' </summary>
	Private daTabela As OleDbDataAdapter
	Private drTabela As OleDbDataReader
	Private cmd As OleDbCommand

    Public Property Empresa() As Short
		Get
            Empresa = mEmpresa
		End Get
		Set(ByVal Value As Short)
			mEmpresa = Value
		End Set
	End Property
    Public Property Data() As Date
		Get
            Data = mData
		End Get
		Set(ByVal Value As Date)
			mData = Value
		End Set
	End Property
    Public Property NumeroMovimento() As Short
		Get
            NumeroMovimento = mNumeroMovimento
		End Get
		Set(ByVal Value As Short)
			mNumeroMovimento = Value
		End Set
	End Property
    Public Property Valor() As Decimal
		Get
            Valor = mValor
		End Get
		Set(ByVal Value As Decimal)
			mValor = Value
		End Set
	End Property
    Public Property NumeroDocumento() As String
		Get
            NumeroDocumento = mNumeroDocumento
		End Get
		Set(ByVal Value As String)
			mNumeroDocumento = Value
		End Set
	End Property
    Public Property CodigoHistorico() As Short
		Get
            CodigoHistorico = mCodigoHistorico
		End Get
		Set(ByVal Value As Short)
			mCodigoHistorico = Value
		End Set
	End Property
    Public Property Complemento() As String
		Get
            Complemento = mComplemento
		End Get
		Set(ByVal Value As String)
			mComplemento = Value
		End Set
	End Property
    Public Property NumeroContaDebito() As String
		Get
            NumeroContaDebito = mNumeroContaDebito
		End Get
		Set(ByVal Value As String)
			mNumeroContaDebito = Value
		End Set
	End Property
    Public Property NumeroContaCredito() As String
		Get
            NumeroContaCredito = mNumeroContaCredito
		End Get
		Set(ByVal Value As String)
			mNumeroContaCredito = Value
		End Set
	End Property
    Public Property TipoMovimento() As Short
		Get
            TipoMovimento = mTipoMovimento
		End Get
		Set(ByVal Value As Short)
			mTipoMovimento = Value
		End Set
	End Property
    Public Property CodigoUsuario() As Short
		Get
            CodigoUsuario = mCodigoUsuario
		End Get
		Set(ByVal Value As Short)
			mCodigoUsuario = Value
		End Set
	End Property
    Public Property Periodo() As Short
		Get
            Periodo = mPeriodo
		End Get
		Set(ByVal Value As Short)
			mPeriodo = Value
		End Set
	End Property
    Public Property NumeroIlha() As Short
		Get
            NumeroIlha = mNumeroIlha
		End Get
		Set(ByVal Value As Short)
			mNumeroIlha = Value
		End Set
	End Property
    Public Property DadosInterno() As String
		Get
            DadosInterno = mDadosInterno
		End Get
		Set(ByVal Value As String)
			mDadosInterno = Value
		End Set
	End Property
    Public Property CodigoLancamentoPadrao() As Short
		Get
            CodigoLancamentoPadrao = mCodigoLancamentoPadrao
		End Get
		Set(ByVal Value As Short)
			mCodigoLancamentoPadrao = Value
		End Set
	End Property
    Public Property DataDigitacao() As Date
		Get
            DataDigitacao = mDataDigitacao
		End Get
		Set(ByVal Value As Date)
			mDataDigitacao = Value
		End Set
	End Property
    Public Property HoraDigitacao() As Date
		Get
            HoraDigitacao = mHoraDigitacao
		End Get
		Set(ByVal Value As Date)
			mHoraDigitacao = Value
		End Set
	End Property
    Public Property DataAlteracao() As Date
		Get
            DataAlteracao = mDataAlteracao
		End Get
		Set(ByVal Value As Date)
			mDataAlteracao = Value
		End Set
	End Property
    Public Property HoraAlteracao() As Date
		Get
            HoraAlteracao = mHoraAlteracao
		End Get
		Set(ByVal Value As Date)
			mHoraAlteracao = Value
		End Set
	End Property
    ''' <summary>
    ''' The parameters identify the row to change, while the SET list takes every column, keys
    ''' included, from the current fields. Loading a row, editing Empresa, Data or NumeroMovimento
    ''' and passing the old key therefore moves the row to a new key. Returns True only when at
    ''' least one row was updated; zero rows and exceptions are both logged and yield False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroMovimento As Short) As Boolean
		Dim Resultado As Boolean = False
		Try
			gSQL = "UPDATE MovimentoCaixaPista SET "
			' Each helper is called with mode 2 and a "column = " prefix before the value, the
			' form used for SET items, while Incluir uses mode 1 with the value first and the
			' separator after it.
			sqlNumero(2, "Empresa = ", mEmpresa)
			sqlData(2, ", Data = ", mData)
			sqlNumero(2, ", [Numero do Movimento] = ", mNumeroMovimento)
			sqlValor(2, ", Valor = ", mValor)
			sqlTexto(2, ", [Numero do Documento] = ", mNumeroDocumento)
			sqlNumero(2, ", [Codigo do Historico] = ", mCodigoHistorico)
			sqlTexto(2, ", Complemento = ", mComplemento)
			sqlTexto(2, ", [Numero da Conta Debito] = ", mNumeroContaDebito)
			sqlTexto(2, ", [Numero da Conta Credito] = ", mNumeroContaCredito)
			sqlNumero(2, ", [Tipo do Movimento] = ", mTipoMovimento)
			sqlNumero(2, ", [Codigo do Usuario] = ", mCodigoUsuario)
			sqlNumero(2, ", Periodo = ", mPeriodo)
			sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha)
			sqlTexto(2, ", [Dados Interno] = ", mDadosInterno)
			sqlNumero(2, ", [Codigo do Lancamento Padrao] = ", mCodigoLancamentoPadrao)
			sqlData(2, ", [Data da Digitacao] = ", mDataDigitacao)
			sqlHora(2, ", [Hora da Digitacao] = ", mHoraDigitacao)
			sqlData(2, ", [Data da Alteracao] = ", mDataAlteracao)
			sqlHora(2, ", [Hora da Alteracao] = ", mHoraAlteracao)
            ' The WHERE uses the parameters, not the fields, so the original key still finds the
            ' row after the fields were edited.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Numero do Movimento] = " & pNumeroMovimento
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Resultado = True
			Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar.", Err.Description, gSQL)
			End If
		Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
		Finally
			cmd.Dispose()
		End Try
		Alterar = Resultado
	End Function
    ''' <summary>
    ''' Deletes the single row with this key; True only when a row was removed, so a missing key is
    ''' logged and returns False just like an error.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroMovimento As Short) As Boolean
		Dim Resultado As Boolean = False
		Try
			gSQL = "DELETE FROM MovimentoCaixaPista"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Numero do Movimento] = " & pNumeroMovimento
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Resultado = True
			Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Não foi possível excluir.", Err.Description, gSQL)
			End If
		Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
		Finally
			cmd.Dispose()
		End Try
		Excluir = Resultado
	End Function
	' OBJETIVO EXCLUIR UM OU MAIS REGISTRO CONFORME PARAMETRO
    Public Function ExcluirRegistros(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pIlha As Short, ByVal pTipoMovimento As Short, ByVal pCodigoLancamentoPadrao As Short) As Short
        ' Stays 0 when the statement throws, so the returned count is 0 both for an error and for
        ' a filter that matched no rows; both cases are logged.
        Dim Resultado As Short = 0
		Try
			gSQL = "DELETE FROM MovimentoCaixaPista"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha]= " & pIlha
            gSQL = gSQL & " AND [Tipo do Movimento]= " & pTipoMovimento
            ' All six filters must match, so one call removes every row of that company, day,
            ' period, island, movement type and standard posting code at once.
            gSQL = gSQL & " AND [Codigo do Lancamento Padrao] = " & pCodigoLancamentoPadrao
			cmd = New OleDbCommand(gSQL, gConn)
			' The count of deleted rows is returned as is, so three matching rows yield 3.
			Resultado = cmd.ExecuteNonQuery
			If Resultado = 0 Then
                CriaLogRN(Me.GetType.Name & ":ExcluirRegistros - Não foi possível excluir.", Err.Description, gSQL)
            End If
		Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":ExcluirRegistros - Erro inesperado", Err.Description, gSQL)
		Finally
			cmd.Dispose()
		End Try
		ExcluirRegistros = Resultado
	End Function
    Public Function Incluir() As Boolean
		Dim Resultado As Boolean = False
		' The number is taken before the Try, from the highest existing number for this company
		' and date plus one, so the new row follows the last one of its day; e.g. rows 1, 2 and 5
		' give 6.
		mNumeroMovimento = ProximoRegistro(mEmpresa, mData)
		Try
			gSQL = "INSERT INTO MovimentoCaixaPista ( Empresa, Data, [Numero do Movimento], Valor, [Numero do Documento], "
			gSQL = gSQL & "[Codigo do Historico], Complemento, [Numero da Conta Debito], [Numero da Conta Credito], "
			gSQL = gSQL & "[Tipo do Movimento], [Codigo do Usuario], Periodo, [Numero da Ilha], [Dados Interno], "
			gSQL = gSQL & "[Codigo do Lancamento Padrao], [Data da Digitacao], [Hora da Digitacao], "
			gSQL = gSQL & "[Data da Alteracao], [Hora da Alteracao] ) VALUES ( "
			' The value helpers run in the same order as the column list above and each ends with
			' ", " except the last, which closes the list with " )"; a new column must be added in
			' both places at the same position.
			sqlNumero(1, mEmpresa, ", ")
			sqlData(1, mData, ", ")
			sqlNumero(1, mNumeroMovimento, ", ")
			sqlValor(1, mValor, ", ")
			sqlTexto(1, mNumeroDocumento, ", ")
			sqlNumero(1, mCodigoHistorico, ", ")
			sqlTexto(1, mComplemento, ", ")
			sqlTexto(1, mNumeroContaDebito, ", ")
			sqlTexto(1, mNumeroContaCredito, ", ")
			sqlNumero(1, mTipoMovimento, ", ")
			sqlNumero(1, mCodigoUsuario, ", ")
			sqlNumero(1, mPeriodo, ", ")
			sqlNumero(1, mNumeroIlha, ", ")
			sqlTexto(1, mDadosInterno, ", ")
			sqlNumero(1, mCodigoLancamentoPadrao, ", ")
			sqlData(1, mDataDigitacao, ", ")
			sqlHora(1, mHoraDigitacao, ", ")
			sqlData(1, mDataAlteracao, ", ")
			sqlHora(1, mHoraAlteracao, " )")
			cmd = New OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then
				Resultado = True
			Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir", Err.Description, gSQL)
			End If
		Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
		Finally
			cmd.Dispose()
		End Try
		Incluir = Resultado
	End Function

	
    ''' <summary>
    ''' Steps back within the current record's company, date, island and period: the filter keeps
    ''' lower movement numbers and the descending order with Top 1 picks the nearest one, e.g. from
    ''' 5 with rows 2, 4 and 7 it loads 4. On success the fields are overwritten, so repeated calls
    ''' walk backwards; when nothing is found the fields stay as they were.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
		Dim Resultado As Boolean = False
        Dim pCondicao As String = " WHERE Empresa = " & mEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(mData)
        pCondicao = pCondicao & " AND [Numero da Ilha] = " & mNumeroIlha
        pCondicao = pCondicao & " AND Periodo = " & mPeriodo
        pCondicao = pCondicao & " AND [Numero do Movimento] < " & mNumeroMovimento
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] DESC")
		Resultado = Localizar(1)
		LocalizarAnterior = Resultado
    End Function
    ''' <summary>
    ''' Loads the row with exactly this key; no order is needed since the key matches at most one
    ''' row.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroMovimento As Short) As Boolean
		Dim Resultado As Boolean = False
        Dim pCondicao As String = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)
        pCondicao = pCondicao & " AND [Numero do Movimento] = " & pNumeroMovimento
        gSQL = PreparaSQL(pCondicao, "")
		Resultado = Localizar(1)
		LocalizarCodigo = Resultado
	End Function
    ''' <summary>
    ''' Unlike the stepping methods, this filters only by company and date, so the first row of the
    ''' day may belong to any island or period.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal pEmpresa As Short, ByVal pData As Date) As Boolean
		Dim Resultado As Boolean = False
        Dim pCondicao As String = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] ASC")
		Resultado = Localizar(1)
		LocalizarPrimeiro = Resultado
    End Function
    ''' <summary>
    ''' Mirror of LocalizarAnterior: numbers greater than the current one in ascending order, so
    ''' from 5 with rows 2, 4 and 7 it loads 7.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
		Dim Resultado As Boolean = False
        Dim pCondicao As String = " WHERE Empresa = " & mEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(mData)
        pCondicao = pCondicao & " AND [Numero da Ilha] = " & mNumeroIlha
        pCondicao = pCondicao & " AND Periodo = " & mPeriodo
        pCondicao = pCondicao & " AND [Numero do Movimento] > " & mNumeroMovimento
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] ASC")
		Resultado = Localizar(1)
		LocalizarProximo = Resultado
	End Function
    ''' <summary>
    ''' pDebitoCredito "D" matches the account on the debit column; any other value, including "d"
    ''' or an empty string, matches the credit column. Text values go through PreparaTexto, while
    ''' numbers are concatenated directly. When several rows match, the lowest movement number is
    ''' loaded.
    ''' </summary>
    Public Function LocalizarRegistroEspecial(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pIlha As Short, ByVal pComplemento As String, ByVal pNumeroConta As String, ByVal pDebitoCredito As String, ByVal pDocumento As String) As Boolean
		Dim Resultado As Boolean = False
        Dim pCondicao As String = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)
        If pDebitoCredito = "D" Then
            pCondicao = pCondicao & " AND [Numero da Conta Debito] = " & PreparaTexto(pNumeroConta)
        Else
            pCondicao = pCondicao & " AND [Numero da Conta Credito] = " & PreparaTexto(pNumeroConta)
        End If
        pCondicao = pCondicao & " AND Periodo = " & pPeriodo
        pCondicao = pCondicao & " AND [Numero da Ilha] = " & pIlha
        pCondicao = pCondicao & " AND Complemento = " & PreparaTexto(pComplemento)
        pCondicao = pCondicao & " AND [Numero do Documento] = " & PreparaTexto(pDocumento)
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] ASC")
		Resultado = Localizar(1)
		LocalizarRegistroEspecial = Resultado
	End Function
    ''' <summary>
    ''' Same search as LocalizarRegistroEspecial without the document number, so it can match more
    ''' rows; the lowest movement number wins.
    ''' </summary>
    Public Function LocalizarRegistroEspecial2(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pIlha As Short, ByVal pComplemento As String, ByVal pNumeroConta As String, ByVal pDebitoCredito As String) As Boolean
		Dim Resultado As Boolean = False
        Dim pCondicao As String = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)
        If pDebitoCredito = "D" Then
            pCondicao = pCondicao & " AND [Numero da Conta Debito] = " & PreparaTexto(pNumeroConta)
        Else
            pCondicao = pCondicao & " AND [Numero da Conta Credito] = " & PreparaTexto(pNumeroConta)
        End If
        pCondicao = pCondicao & " AND Periodo = " & pPeriodo
        pCondicao = pCondicao & " AND [Numero da Ilha] = " & pIlha
        pCondicao = pCondicao & " AND Complemento = " & PreparaTexto(pComplemento)
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] ASC")
		Resultado = Localizar(1)
		LocalizarRegistroEspecial2 = Resultado
	End Function
    ''' <summary>
    ''' Looks up by complement and standard posting code instead of an account, within one company,
    ''' day, period and island.
    ''' </summary>
    Public Function LocalizarRegistroEspecial3(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pIlha As Short, ByVal pComplemento As String, ByVal pCodigoLancamentoPadrao As Short) As Boolean
		Dim Resultado As Boolean = False
        Dim pCondicao As String = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)
        pCondicao = pCondicao & " AND Periodo = " & pPeriodo
        pCondicao = pCondicao & " AND [Numero da Ilha] = " & pIlha
        pCondicao = pCondicao & " AND Complemento = " & PreparaTexto(pComplemento)
        pCondicao = pCondicao & " AND [Codigo do Lancamento Padrao] = " & pCodigoLancamentoPadrao
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] ASC")
		Resultado = Localizar(1)
		LocalizarRegistroEspecial3 = Resultado
	End Function
    ''' <summary>
    ''' Takes the highest movement number of the day across all islands and periods, since only
    ''' company and date filter it.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short, ByVal pData As Date) As Boolean
		Dim Resultado As Boolean = False
        Dim pCondicao As String = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND Data = " & PreparaData(pData)
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Numero do Movimento] DESC")
		Resultado = Localizar(1)
		LocalizarUltimo = Resultado
	End Function
    ''' <summary>
    ''' Runs the SELECT text given by the caller, not gSQL, and fills a table named
    ''' MovimentoCaixaPista in a new DataSet. On an exception the function result is never assigned,
    ''' so it returns Nothing and the caller must check for that.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
		Dim pDS As New DataSet
		Try
			daTabela = New OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(pDS, "MovimentoCaixaPista")
            MontaDS = pDS
		Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro inesperado", Err.Description, pSQL)
		Finally
		End Try
	End Function
    ''' <summary>
    ''' Returns 1 when the day has no rows or the query fails, otherwise the top number plus one.
    ''' Localizar is told to read the row without copying it into the fields and without closing, so
    ''' the reader is still open here.
    ''' </summary>
    Public Function ProximoRegistro(ByVal pEmpresa As Short, ByVal pData As Date) As Integer
		Dim Resultado As Integer = 1
        gSQL = ""
		gSQL = gSQL & "SELECT [Numero do Movimento]"
		gSQL = gSQL & "  FROM MovimentoCaixaPista"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND Data = " & PreparaData(pData)
		gSQL = gSQL & " ORDER BY [Numero do Movimento] DESC"
		If Localizar(1, True, False, False) Then
			Resultado = drTabela("Numero do Movimento") + 1
		End If
		' Localizar left the reader and command open, so they are released here once the value has
		' been read.
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		ProximoRegistro = Resultado
	End Function
    ''' <summary>
    ''' Sums Valor for one company, day, period, island and movement type over an inclusive range of
    ''' standard posting codes, e.g. 10 and 20 include both 10 and 20. SUM yields NULL when no row
    ''' matches, so the result then stays 0.
    ''' </summary>
    Public Function TotalLancamentoPadrao(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pIlha As Short, ByVal pTipoMovimento As Short, ByVal pCodigoLancamentoPadraoI As Short, ByVal pCodigoLancamentoPadraoF As Short) As Decimal
		Dim Resultado As Decimal = 0.0
		gSQL = "SELECT SUM(Valor) AS Total"
		gSQL = gSQL & " FROM MovimentoCaixaPista"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & " AND Data = " & PreparaData(pData)
        gSQL = gSQL & " AND Periodo = " & pPeriodo
        gSQL = gSQL & " AND [Numero da Ilha]= " & pIlha
        gSQL = gSQL & " AND [Tipo do Movimento]= " & pTipoMovimento
        gSQL = gSQL & " AND [Codigo do Lancamento Padrao] >= " & pCodigoLancamentoPadraoI
        gSQL = gSQL & " AND [Codigo do Lancamento Padrao] <= " & pCodigoLancamentoPadraoF
		cmd = New OleDbCommand(gSQL, gConn)
        ' A count of 0 leaves the statement without Top. Reading without assigning values avoids
        ' AtribuiValor, whose columns this aggregate does not return, and pFecha False keeps the
        ' reader open for the Total read below.
        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela("Total")) Then
                Resultado = drTabela("Total")
            End If
        End If
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
		TotalLancamentoPadrao = Resultado
	End Function
    ''' <summary>
    ''' Copies the current reader row into the properties by column name, so the reader must come
    ''' from a query returning PreparaSQL's columns. Only the four digitation and change date/time
    ''' columns are checked for NULL.
    ''' </summary>
    Private Sub AtribuiValor()
		Empresa = drTabela("Empresa")
		Data = drTabela("Data")
		NumeroMovimento = drTabela("Numero do Movimento")
		Valor = drTabela("Valor")
		NumeroDocumento = drTabela("Numero do Documento")
		CodigoHistorico = drTabela("Codigo do Historico")
		Complemento = drTabela("Complemento")
		NumeroContaDebito = drTabela("Numero da Conta Debito")
		NumeroContaCredito = drTabela("Numero da Conta Credito")
		TipoMovimento = drTabela("Tipo do Movimento")
		CodigoUsuario = drTabela("Codigo do Usuario")
		Periodo = drTabela("Periodo")
		NumeroIlha = drTabela("Numero da Ilha")
		DadosInterno = drTabela("Dados Interno")
		CodigoLancamentoPadrao = drTabela("Codigo do Lancamento Padrao")
		' A NULL date or time becomes "00:00:00", which converts to a Date holding midnight of the
		' default date rather than an empty value.
		If IsDBNull(drTabela.Item("Data da Digitacao")) Then
			DataDigitacao = "00:00:00"
		Else
			DataDigitacao = drTabela("Data da Digitacao")
		End If
		If IsDBNull(drTabela.Item("Hora da Digitacao")) Then
			HoraDigitacao = "00:00:00"
		Else
			HoraDigitacao = drTabela("Hora da Digitacao")
		End If
		If IsDBNull(drTabela.Item("Data da Alteracao")) Then
			DataAlteracao = "00:00:00"
		Else
			DataAlteracao = drTabela("Data da Alteracao")
		End If
		If IsDBNull(drTabela.Item("Hora da Alteracao")) Then
			HoraAlteracao = "00:00:00"
		Else
			HoraAlteracao = drTabela("Hora da Alteracao")
		End If
	End Sub
	''' <summary>
	''' pQtdRegistro above zero adds Top n. pLeRegistro False returns True as soon as the reader
	''' opens, without reading, and pAtribuiValor False reads the row without copying it. pFecha
	''' False leaves drTabela and cmd open for the caller, who must then close them.
	''' </summary>
	Private Function Localizar(ByVal pQtdRegistro As Short, Optional ByVal pLeRegistro As Boolean = True, Optional ByVal pAtribuiValor As Boolean = True, Optional ByVal pFecha As Boolean = True) As Boolean
		Dim Resultado As Boolean = False
		Dim pTamanho As Short
		pTamanho = Len(gSQL)
		If pQtdRegistro > 0 Then
            ' The statement must start with a six-letter keyword; "SELECT Empresa, ..." becomes
            ' "SELECT Top 1 Empresa, ...", with the text after the sixth character copied
            ' unchanged.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, pTamanho - 6)
		End If
		Try
			cmd = New OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader()
			If pLeRegistro = True Then
				' Read returns False on an empty result, which leaves Resultado False and the
				' fields untouched.
				If drTabela.Read Then
					Resultado = True
					If pAtribuiValor Then
						AtribuiValor()
					End If
				End If
			Else
				Resultado = True
			End If
		Catch ex As Exception
            ' Errors while creating or executing the command are logged here, and Resultado then
            ' stays False.
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro inesperado", Err.Description, gSQL)
		Finally
			If pFecha Then
				If Not drTabela Is Nothing Then drTabela.Close()
				cmd.Dispose()
			End If
		End Try
		Localizar = Resultado
	End Function
	''' <summary>
	''' Wraps a WHERE clause and an ORDER BY in a SELECT of all nineteen columns that AtribuiValor
	''' reads. The text starts with "SELECT" so that Localizar can insert Top after the first six
	''' characters. Trim drops the trailing space left when the order is empty, as LocalizarCodigo
	''' passes.
	''' </summary>
	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
		Dim pSQL As String = Trim("SELECT Empresa, " & _
		  "Data, " & _
		  "[Numero do Movimento], " & _
		  "Valor, " & _
		  "[Numero do Documento], " & _
		  "[Codigo do Historico], " & _
		  "Complemento, " & _
		  "[Numero da Conta Debito], " & _
		  "[Numero da Conta Credito], " & _
		  "[Tipo do Movimento], " & _
		  "[Codigo do Usuario], " & _
		  "Periodo, " & _
		  "[Numero da Ilha], " & _
		  "[Dados Interno], " & _
		  "[Codigo do Lancamento Padrao], " & _
		  "[Data da Digitacao], " & _
		  "[Hora da Digitacao], " & _
		  "[Data da Alteracao], " & _
		  "[Hora da Alteracao] " & _
		  "FROM MovimentoCaixaPista " & pCondicao & " " & pTipoOrdem)
		PreparaSQL = pSQL
	End Function

End Class
