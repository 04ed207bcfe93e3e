' Keeps one row of the Vencimento table in memory as a code plus three groups of start, end and
' due-day values, and moves it to and from the database through OleDb commands on the shared
' connection gConn. Each Localizar* method builds a WHERE and ORDER BY clause, stores the full
' SELECT in the shared gSQL through PreparaSQL, then calls Localizar, which limits the query to
' one row, reads it and copies its columns into the fields. Incluir, Alterar and Excluir also
' build their SQL in gSQL and return True only when at least one row was affected. Exceptions
' caught in each Try are shown in a message box rather than rethrown.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Public Class cVencimento
	
	'**** Atributos ****
	Private mCodigo As Short
	''' <summary>
	''' Three groups of start, end and due day, each mapped to the matching [Dia n ...] column in
	''' the SQL below.
	''' </summary>
	Private mDia1Inicial As Short
	Private mDia1Final As Short
	Private mDia1Vencimento As Short
	Private mDia2Inicial As Short
	Private mDia2Final As Short
	Private mDia2Vencimento As Short
	Private mDia3Inicial As Short
	Private mDia3Final As Short
	Private mDia3Vencimento As Short
	
	'**** Variáveis ****
	Dim daTabela As OleDb.OleDbDataAdapter
    Dim drTabela As OleDb.OleDbDataReader
    Dim cmd As OleDb.OleDbCommand

    '**** Propriedades ****
    Public Property Codigo() As Short
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property

    Public Property Dia1Inicial() As Short
        Get
            Dia1Inicial = mDia1Inicial
        End Get
        Set(ByVal Value As Short)
            mDia1Inicial = Value
        End Set
    End Property

    Public Property Dia1Final() As Short
        Get
            Dia1Final = mDia1Final
        End Get
        Set(ByVal Value As Short)
            mDia1Final = Value
        End Set
    End Property

    Public Property Dia1Vencimento() As Short
        Get
            Dia1Vencimento = mDia1Vencimento
        End Get
        Set(ByVal Value As Short)
            mDia1Vencimento = Value
        End Set
    End Property

    Public Property Dia2Inicial() As Short
        Get
            Dia2Inicial = mDia2Inicial
        End Get
        Set(ByVal Value As Short)
            mDia2Inicial = Value
        End Set
    End Property

    Public Property Dia2Final() As Short
        Get
            Dia2Final = mDia2Final
        End Get
        Set(ByVal Value As Short)
            mDia2Final = Value
        End Set
    End Property

    Public Property Dia2Vencimento() As Short
        Get
            Dia2Vencimento = mDia2Vencimento
        End Get
        Set(ByVal Value As Short)
            mDia2Vencimento = Value
        End Set
    End Property

    Public Property Dia3Inicial() As Short
        Get
            Dia3Inicial = mDia3Inicial
        End Get
        Set(ByVal Value As Short)
            mDia3Inicial = Value
        End Set
    End Property

    Public Property Dia3Final() As Short
        Get
            Dia3Final = mDia3Final
        End Get
        Set(ByVal Value As Short)
            mDia3Final = Value
        End Set
    End Property

    Public Property Dia3Vencimento() As Short
        Get
            Dia3Vencimento = mDia3Vencimento
        End Get
        Set(ByVal Value As Short)
            mDia3Vencimento = Value
        End Set
    End Property

    '**** Métodos ****
	Public Function LocalizarCodigo(ByVal nCodigo As Short) As Boolean 
		' Looks up an exact code. With no match Localizar returns False and the current fields
		' keep their old values.
		Dim sCondicao As String = " WHERE Codigo = " & CStr(nCodigo)
		gSQL = PreparaSQL(sCondicao)
		LocalizarCodigo = Localizar()
	End Function

	Public Function LocalizarAnterior() As Boolean 
		' Steps back from the record currently loaded: rows below mCodigo sorted descending, with
		' the TOP 1 added later picking the nearest, e.g. with codes 3, 5 and 8 and mCodigo = 8 it
		' loads 5.
		Dim sCondicao As String = " WHERE Codigo < " & CStr(mCodigo)
		gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo DESC")
		LocalizarAnterior = Localizar()
	End Function

	Public Function LocalizarPrimeiro() As Boolean 
		' Codigo > 0 in ascending order picks the lowest positive code, so rows with code 0 or
		' below are never reached here.
		Dim sCondicao As String = " WHERE Codigo > 0"
		gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo ASC")
		LocalizarPrimeiro = Localizar()
	End Function

	Public Function LocalizarProximo() As Boolean 
		' Mirror of LocalizarAnterior: the next higher code after the loaded one.
		Dim sCondicao As String = " WHERE Codigo > " & CStr(mCodigo)
		gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo ASC")
		LocalizarProximo = Localizar()
	End Function

	Public Function LocalizarUltimo() As Boolean 
		' Highest code below 9999, found through the descending order and TOP 1.
		Dim sCondicao As String = " WHERE Codigo < " & CStr(9999)
		gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo DESC")
		LocalizarUltimo = Localizar()
	End Function

	Public Function Incluir() As Boolean
		Incluir = False
		Try
			' The column order here must match the order of the sqlNumero calls below; the last of
			' those calls closes the VALUES list.
			gSQL = "INSERT INTO Vencimento ( Codigo, [Dia 1 Inicial], [Dia 1 Final], [Dia 1 Vencimento], [Dia 2 Inicial], "
			gSQL = gSQL & "[Dia 2 Final], [Dia 2 Vencimento], [Dia 3 Inicial], [Dia 3 Final], [Dia 3 Vencimento] ) VALUES ( "
			sqlNumero(1, CStr(mCodigo), ", ")
			sqlNumero(1, CStr(mDia1Inicial), ", ")
			sqlNumero(1, CStr(mDia1Final), ", ")
			sqlNumero(1, CStr(mDia1Vencimento), ", ")
			sqlNumero(1, CStr(mDia2Inicial), ", ")
			sqlNumero(1, CStr(mDia2Final), ", ")
			sqlNumero(1, CStr(mDia2Vencimento), ", ")
			sqlNumero(1, CStr(mDia3Inicial), ", ")
			sqlNumero(1, CStr(mDia3Final), ", ")
			sqlNumero(1, CStr(mDia3Vencimento), " )")
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			' A failed insert leaves the result False after the message box is shown.
			If cmd.ExecuteNonQuery > 0 Then Incluir = True
		Catch erro As Exception
			MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try
	End Function

	Public Function Alterar(ByVal nCodigo As Short) As Boolean 
		Alterar = False
		Try
			gSQL = "UPDATE Vencimento SET "
			' Codigo is set from mCodigo while the row is matched by nCodigo, so one call can also
			' renumber a record.
			sqlNumero(2, "Codigo = ", CStr(mCodigo))
			sqlNumero(2, ", [Dia 1 Inicial] = ", CStr(mDia1Inicial))
			sqlNumero(2, ", [Dia 1 Final] = ", CStr(mDia1Final))
			sqlNumero(2, ", [Dia 1 Vencimento] = ", CStr(mDia1Vencimento))
			sqlNumero(2, ", [Dia 2 Inicial] = ", CStr(mDia2Inicial))
			sqlNumero(2, ", [Dia 2 Final] = ", CStr(mDia2Final))
			sqlNumero(2, ", [Dia 2 Vencimento] = ", CStr(mDia2Vencimento))
			sqlNumero(2, ", [Dia 3 Inicial] = ", CStr(mDia3Inicial))
			sqlNumero(2, ", [Dia 3 Final] = ", CStr(mDia3Final))
			sqlNumero(2, ", [Dia 3 Vencimento] = ", CStr(mDia3Vencimento))
			gSQL = gSQL & " WHERE Codigo = " & CStr(nCodigo)
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then Alterar = True
		Catch erro As Exception
			MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try
	End Function

	Public Function Excluir(ByVal nCodigo As Short) As Boolean
		Excluir = False
		Try
			' Deletes by the code passed in, not by mCodigo, and returns False when no row
			' matched.
			gSQL = "DELETE FROM Vencimento"
			gSQL = gSQL & " WHERE Codigo = " & CStr(nCodigo)
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			If cmd.ExecuteNonQuery > 0 Then Excluir = True
		Catch erro As Exception
			MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			cmd.Dispose()
		End Try
	End Function

	Public Function MontaDS(ByVal pSQL As String) As DataSet
		Dim ds As New DataSet
		Try
			' On an exception MontaDS is never assigned, so the function returns Nothing.
			daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(ds, "Vencimento")
			MontaDS = ds
		Catch erro As Exception
			MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
		End Try
	End Function

	Private Function PreparaSQL(ByVal xCondicao As String, Optional ByVal xTipoOrdem As String = "") As String
		' Trim drops the trailing space when no ordering is given. The text must begin with SELECT
		' because AtualizaRecordset splices TOP in after its first six characters.
		PreparaSQL = Trim("SELECT Codigo, " & " [Dia 1 Inicial], " & " [Dia 1 Final], " & " [Dia 1 Vencimento], " & " [Dia 2 Inicial], " & " [Dia 2 Final], " & " [Dia 2 Vencimento], " & " [Dia 3 Inicial], " & " [Dia 3 Final], " & " [Dia 3 Vencimento] FROM Vencimento " & xCondicao & " " & xTipoOrdem)
	End Function

	Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
		AtualizaRecordset = False
		Dim xTamanhoSQL As Short = Len(gSQL)
		' Example: "SELECT Codigo, ..." splits into "SELECT" and " Codigo, ..." and becomes
		' "SELECT TOP 1 Codigo, ...". A count of 0 or less leaves gSQL unchanged.
		If xQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, xTamanhoSQL - 6)
		Try
			cmd = New OleDb.OleDbCommand(gSQL, gConn)
			drTabela = cmd.ExecuteReader()
			' The reader stays open on the first row so AtribuiValor can read it. Localizar closes
			' it afterwards.
			If drTabela.Read Then AtualizaRecordset = True
		Catch erro As Exception
			MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Function

	Private Sub AtribuiValor()
		' Assigns through the properties, and Option Strict Off lets each Object column value
		' convert implicitly to Short.
		Codigo = drTabela.Item("Codigo")
		Dia1Inicial = drTabela.Item("Dia 1 Inicial")
		Dia1Final = drTabela.Item("Dia 1 Final")
		Dia1Vencimento = drTabela.Item("Dia 1 Vencimento")
		Dia2Inicial = drTabela.Item("Dia 2 Inicial")
		Dia2Final = drTabela.Item("Dia 2 Final")
		Dia2Vencimento = drTabela.Item("Dia 2 Vencimento")
		Dia3Inicial = drTabela.Item("Dia 3 Inicial")
		Dia3Final = drTabela.Item("Dia 3 Final")
		Dia3Vencimento = drTabela.Item("Dia 3 Vencimento")
	End Sub

	Private Function Localizar() As Boolean
		Localizar = False
		' Requests a single row, and fields change only when that row exists.
		If AtualizaRecordset(1) Then
			Localizar = True
			AtribuiValor()
		End If
		' The reader is closed whether or not a row was found, and the command is disposed after
		' it.
		If Not drTabela Is Nothing Then drTabela.Close()
		cmd.Dispose()
	End Function

End Class
