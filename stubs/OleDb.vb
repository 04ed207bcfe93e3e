' Stand-in: the OLE DB provider and its database engines (Jet/Access and SQL Server through
' SQLOLEDB), which are not to be had here. The classes below carry the names of System.Data.OleDb
' and only the members the library calls; being in a global module they take precedence over
' Imports System.Data.OleDb. They hand on to SQLite through Mono.Data.Sqlite:
'   Provider=Microsoft.Jet.OLEDB.4.0;...;Data Source=<file>  opens <file> (drive letters mapped by Unidades);
'   PROVIDER=SQLOLEDB.1;...;INITIAL CATALOG=<db>             opens <db>.db in the folder named by the
'   environment variable CADASTRO_SQLSERVER (default: /var/tmp/CadastroDLL/sqlserver); nothing is dialled.
' Before SQLite sees a statement, only what the project's SQL uses and SQLite lacks is rewritten:
' #MM/dd/yyyy[ HH:mm:ss]# and #HH:mm:ss# literals (and, on SQLOLEDB, 'dd/MM/yyyy[ HH:mm:ss]' and
' 'HH:mm:ss') become 'yyyy-MM-dd HH:mm:ss' text; SELECT TOP n becomes LIMIT n; Jet's one-argument
' ISNULL(x) becomes (x IS NULL); Jet's True/False are -1/0; YEAR and MONTH are registered as functions.
' Values read back take the type of their declared column (DATETIME as Date, BIT as Boolean, MONEY
' as Decimal ...). Parameters are positional (?), bound in the order they were added.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports OleDbType = System.Data.OleDb.OleDbType

Public Module OleDb

    Private ReadOnly Invariante As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly FormatosData() As String = {"MM/dd/yyyy", "M/d/yyyy", "MM/dd/yyyy HH:mm:ss", "M/d/yyyy H:mm:ss", "HH:mm:ss", "H:mm:ss", "dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss"}
    Private mFuncoesRegistradas As Boolean

    ' Jet's YEAR(date).
    <SqliteFunction(Name:="YEAR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FuncaoYear
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
            Return ParaData(args(0)).Year
        End Function
    End Class

    ' Jet's MONTH(date).
    <SqliteFunction(Name:="MONTH", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class FuncaoMonth
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
            Return ParaData(args(0)).Month
        End Function
    End Class

    Private Function ParaData(ByVal pValor As Object) As Date
        If TypeOf pValor Is Date Then Return CDate(pValor)
        If TypeOf pValor Is String Then
            Return Date.ParseExact(CStr(pValor), {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss.FFFFFFF"}, Invariante, DateTimeStyles.None)
        End If
        Return Date.FromOADate(Convert.ToDouble(pValor, Invariante))
    End Function

    Private Function TextoData(ByVal pData As Date) As String
        Return pData.ToString("yyyy-MM-dd HH:mm:ss", Invariante)
    End Function

#Region "Connection"

    Public Class OleDbConnection
        Implements IDisposable

        Private mConnectionString As String = ""
        Friend Sqlite As SqliteConnection
        Friend Jet As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal pConnectionString As String)
            mConnectionString = pConnectionString
        End Sub

        Public Property ConnectionString() As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                mConnectionString = value
            End Set
        End Property

        ' The wait allowed for opening, in seconds (OLE DB's default).
        Public ReadOnly Property ConnectionTimeout() As Integer
            Get
                ' Always 15 here, even if the connection string sets Connect Timeout; the real
                ' OleDbConnection would report that value instead.
                Return 15
            End Get
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return Sqlite.State
            End Get
        End Property

        Public Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection is already open.")
            Dim partes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each parte As String In If(mConnectionString, "").Split(";"c)
                Dim p As Integer = parte.IndexOf("="c)
                If p > 0 Then partes(parte.Substring(0, p).Trim()) = parte.Substring(p + 1).Trim()
            Next
            Dim provedor As String = ""
            partes.TryGetValue("Provider", provedor)
            Dim arquivo As String
            If provedor IsNot Nothing AndAlso provedor.StartsWith("Microsoft.Jet.OLEDB", StringComparison.OrdinalIgnoreCase) Then
                Jet = True
                arquivo = CaminhoLocal(partes("Data Source"))
            ElseIf provedor IsNot Nothing AndAlso provedor.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase) Then
                Jet = False
                Dim pasta As String = Environment.GetEnvironmentVariable("CADASTRO_SQLSERVER")
                If String.IsNullOrEmpty(pasta) Then pasta = "/var/tmp/CadastroDLL/sqlserver"
                arquivo = Path.Combine(pasta, partes("Initial Catalog") & ".db")
            Else
                Throw New InvalidOperationException("The provider is not registered on the local machine: " & provedor)
            End If
            If Not File.Exists(arquivo) Then Throw New FileNotFoundException("Could not find file '" & arquivo & "'.", arquivo)
            SyncLock FormatosData
                If Not mFuncoesRegistradas Then
                    SqliteFunction.RegisterFunction(GetType(FuncaoYear))
                    SqliteFunction.RegisterFunction(GetType(FuncaoMonth))
                    mFuncoesRegistradas = True
                End If
            End SyncLock
            Sqlite = New SqliteConnection("Data Source=" & arquivo & ";Version=3;FailIfMissing=True")
            Sqlite.Open()
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then
                Sqlite.Close()
                Sqlite.Dispose()
                Sqlite = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            ' On a closed connection Sqlite is Nothing, so this throws NullReferenceException,
            ' where the real OleDbConnection throws InvalidOperationException.
            Return New OleDbTransaction(Me, Sqlite.BeginTransaction())
        End Function

        Friend Function Prepara(ByVal pSQL As String) As String
            Return TraduzSQL(pSQL, Jet)
        End Function

    End Class

    Public Class OleDbTransaction
        Implements IDisposable

        Private ReadOnly mConexao As OleDbConnection
        Friend ReadOnly Sqlite As SqliteTransaction
        Private ReadOnly mPontoDeSalvamento As String   ' a nested transaction (Begin) is a savepoint

        Friend Sub New(ByVal pConexao As OleDbConnection, ByVal pTransacao As SqliteTransaction, Optional ByVal pPonto As String = Nothing)
            mConexao = pConexao
            Sqlite = pTransacao
            mPontoDeSalvamento = pPonto
        End Sub

        Public ReadOnly Property Connection() As OleDbConnection
            Get
                Return mConexao
            End Get
        End Property

        ' Starts a transaction nested in this one.
        Public Function Begin() As OleDbTransaction
            Dim ponto As String = "p" & Guid.NewGuid().ToString("N")
            Executa("SAVEPOINT " & ponto)
            Return New OleDbTransaction(mConexao, Sqlite, ponto)
        End Function

        Public Sub Commit()
            If mPontoDeSalvamento Is Nothing Then Sqlite.Commit() Else Executa("RELEASE " & mPontoDeSalvamento)
        End Sub

        Public Sub Rollback()
            If mPontoDeSalvamento Is Nothing Then
                Sqlite.Rollback()
            Else
                Executa("ROLLBACK TO " & mPontoDeSalvamento)
                Executa("RELEASE " & mPontoDeSalvamento)
            End If
        End Sub

        Private Sub Executa(ByVal pSQL As String)
            Using comando As New SqliteCommand(pSQL, mConexao.Sqlite)
                comando.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If mPontoDeSalvamento Is Nothing Then Sqlite.Dispose()
        End Sub

    End Class

#End Region

#Region "Command and parameters"

    Public Class OleDbParameter
        Public Property ParameterName As String = ""
        Public Property OleDbType As OleDbType = OleDbType.VarWChar
        Public Property Value As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal pNome As String, ByVal pValor As Object)
            ParameterName = pNome
            Value = pValor
        End Sub

        Public Sub New(ByVal pNome As String, ByVal pTipo As OleDbType)
            ParameterName = pNome
            OleDbType = pTipo
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Private ReadOnly mLista As New List(Of OleDbParameter)

        Public ReadOnly Property Count() As Integer
            Get
                Return mLista.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal pIndice As Integer) As OleDbParameter
            Get
                Return mLista(pIndice)
            End Get
        End Property

        Public Function Add(ByVal pParametro As OleDbParameter) As OleDbParameter
            mLista.Add(pParametro)
            Return pParametro
        End Function

        Public Function Add(ByVal pNome As String, ByVal pTipo As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(pNome, pTipo))
        End Function

        Public Function Add(ByVal pNome As String, ByVal pTipo As OleDbType, ByVal pTamanho As Integer) As OleDbParameter
            ' pTamanho is dropped, so the parameter's size stays unset, unlike System.Data.OleDb,
            ' whose Add(name, type, size) sets Size.
            Return Add(New OleDbParameter(pNome, pTipo))
        End Function

        Public Function AddWithValue(ByVal pNome As String, ByVal pValor As Object) As OleDbParameter
            Return Add(New OleDbParameter(pNome, pValor))
        End Function

        Public Sub AddRange(ByVal pParametros() As OleDbParameter)
            mLista.AddRange(pParametros)
        End Sub

        Public Sub Clear()
            mLista.Clear()
        End Sub

        Friend ReadOnly Property Lista() As List(Of OleDbParameter)
            Get
                Return mLista
            End Get
        End Property
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String = ""
        Public Property Connection As OleDbConnection
        Public Property Transaction As OleDbTransaction
        Public Property CommandTimeout As Integer = 30
        Public ReadOnly Property Parameters As New OleDbParameterCollection
        Private mComando As SqliteCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal pSQL As String)
            CommandText = pSQL
        End Sub

        Public Sub New(ByVal pSQL As String, ByVal pConexao As OleDbConnection)
            CommandText = pSQL
            Connection = pConexao
        End Sub

        Public Sub New(ByVal pSQL As String, ByVal pConexao As OleDbConnection, ByVal pTransacao As OleDbTransaction)
            Me.New(pSQL, pConexao)
            Transaction = pTransacao
        End Sub

        Private Function Prepara() As SqliteCommand
            If Connection Is Nothing Then Throw New InvalidOperationException("ExecuteReader: Connection property has not been initialized.")
            If Connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is closed.")
            mComando = New SqliteCommand(Connection.Prepara(CommandText), Connection.Sqlite)
            If Transaction IsNot Nothing AndAlso Transaction.Sqlite.Connection IsNot Nothing Then mComando.Transaction = Transaction.Sqlite   ' a finished one is ignored, as by OLE DB
            mComando.CommandTimeout = CommandTimeout
            For Each p As OleDbParameter In Parameters.Lista
                ' Only the value is passed on, so ParameterName and OleDbType are ignored, whereas
                ' the real provider converts the value to the parameter's OleDbType. Binding by
                ' order matches OLE DB's positional ? markers.
                mComando.Parameters.Add(New SqliteParameter() With {.Value = ValorParametro(p.Value, Connection.Jet)})
            Next
            Return mComando
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Prepara().ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Prepara().ExecuteReader())
        End Function

        Public Function ExecuteScalar() As Object
            Using leitor As OleDbDataReader = ExecuteReader()
                If leitor.Read() Then Return leitor.Item(0)
                Return Nothing
            End Using
        End Function

        Public Sub Cancel()
            If mComando IsNot Nothing Then mComando.Cancel()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If mComando IsNot Nothing Then mComando.Dispose()
            mComando = Nothing
        End Sub

    End Class

    ' A parameter's value as SQLite stores it: dates as text, Jet's True as -1, decimals as doubles.
    Private Function ValorParametro(ByVal pValor As Object, ByVal pJet As Boolean) As Object
        If pValor Is Nothing Then Return DBNull.Value
        If TypeOf pValor Is Date Then Return TextoData(CDate(pValor))
        If TypeOf pValor Is Boolean Then Return If(CBool(pValor), If(pJet, -1, 1), 0)
        If TypeOf pValor Is Decimal Then Return CDbl(pValor)
        Return pValor
    End Function

#End Region

#Region "Reader and adapter"

    Public Class OleDbDataReader
        Implements IDisposable

        Private ReadOnly mLeitor As SqliteDataReader
        Private mAberto As Boolean = True

        Friend Sub New(ByVal pLeitor As SqliteDataReader)
            mLeitor = pLeitor
        End Sub

        Public Function Read() As Boolean
            Return mLeitor.Read()
        End Function

        Public ReadOnly Property HasRows() As Boolean
            Get
                Return mLeitor.HasRows
            End Get
        End Property

        Public ReadOnly Property FieldCount() As Integer
            Get
                Return mLeitor.FieldCount
            End Get
        End Property

        Public ReadOnly Property IsClosed() As Boolean
            Get
                Return Not mAberto
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal pNome As String) As Object
            Get
                Return Item(mLeitor.GetOrdinal(pNome))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal pIndice As Integer) As Object
            Get
                Return Converte(mLeitor.GetValue(pIndice), TipoDeclarado(mLeitor.GetDataTypeName(pIndice)))
            End Get
        End Property

        Public Function GetName(ByVal pIndice As Integer) As String
            Return mLeitor.GetName(pIndice)
        End Function

        Public Function IsDBNull(ByVal pIndice As Integer) As Boolean
            Return mLeitor.IsDBNull(pIndice)
        End Function

        Friend Function TipoColuna(ByVal pIndice As Integer) As Type
            Return TipoDeclarado(mLeitor.GetDataTypeName(pIndice))
        End Function

        Public Sub Close()
            If mAberto Then mLeitor.Close()
            mAberto = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand

        Public Sub New(ByVal pSQL As String, ByVal pConexao As OleDbConnection)
            SelectCommand = New OleDbCommand(pSQL, pConexao)
        End Sub

        Public Sub New(ByVal pComando As OleDbCommand)
            SelectCommand = pComando
        End Sub

        Public Function Fill(ByVal pDataSet As DataSet) As Integer
            Return Fill(pDataSet, "Table")
        End Function

        Public Function Fill(ByVal pDataSet As DataSet, ByVal pTabela As String) As Integer
            Dim tabela As DataTable = pDataSet.Tables(pTabela)
            If tabela Is Nothing Then tabela = pDataSet.Tables.Add(pTabela)
            Return Fill(tabela)
        End Function

        ' Columns take the declared type of the table's column, else the type of their first value.
        Public Function Fill(ByVal pTabela As DataTable) As Integer
            Dim linhas As New List(Of Object())
            Dim tipos() As Type
            Dim nomes() As String
            ' The connection must already be open, since ExecuteReader goes through Prepara, which
            ' throws otherwise. The real DbDataAdapter.Fill opens a closed connection itself and
            ' closes it again afterwards.
            Using leitor As OleDbDataReader = SelectCommand.ExecuteReader()
                ReDim tipos(leitor.FieldCount - 1)
                ReDim nomes(leitor.FieldCount - 1)
                For i As Integer = 0 To leitor.FieldCount - 1
                    nomes(i) = leitor.GetName(i)
                    tipos(i) = leitor.TipoColuna(i)
                Next
                While leitor.Read()
                    Dim valores(leitor.FieldCount - 1) As Object
                    For i As Integer = 0 To leitor.FieldCount - 1
                        valores(i) = leitor.Item(i)
                        If tipos(i) Is Nothing AndAlso Not IsDBNull(valores(i)) Then tipos(i) = valores(i).GetType()
                    Next
                    linhas.Add(valores)
                End While
            End Using
            For i As Integer = 0 To nomes.Length - 1
                If Not pTabela.Columns.Contains(nomes(i)) Then pTabela.Columns.Add(nomes(i), If(tipos(i), GetType(String)))
            Next
            For Each valores As Object() In linhas
                Dim linha As DataRow = pTabela.NewRow()
                For i As Integer = 0 To nomes.Length - 1
                    linha(nomes(i)) = valores(i)
                Next
                pTabela.Rows.Add(linha)
            Next
            Return linhas.Count
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If SelectCommand IsNot Nothing Then SelectCommand.Dispose()
        End Sub

    End Class

    ' The .NET type that Jet gives a column of the declared type, or Nothing for an expression.
    Private Function TipoDeclarado(ByVal pTipo As String) As Type
        Dim tipo As String = If(pTipo, "").ToUpperInvariant()
        Dim p As Integer = tipo.IndexOf("("c)
        If p >= 0 Then tipo = tipo.Substring(0, p).Trim()
        Select Case tipo
            Case "SMALLINT" : Return GetType(Short)
            Case "INTEGER", "INT", "LONG", "COUNTER" : Return GetType(Integer)
            Case "BIGINT" : Return GetType(Long)
            Case "DOUBLE", "FLOAT", "REAL" : Return GetType(Double)
            Case "MONEY", "CURRENCY", "DECIMAL", "NUMERIC" : Return GetType(Decimal)
            Case "DATETIME", "DATE", "TIME" : Return GetType(Date)
            Case "BIT", "BOOLEAN", "YESNO" : Return GetType(Boolean)
            Case "VARCHAR", "TEXT", "CHAR", "MEMO", "NVARCHAR" : Return GetType(String)
        End Select
        Return Nothing
    End Function

    Private Function Converte(ByVal pValor As Object, ByVal pTipo As Type) As Object
        If pValor Is Nothing OrElse IsDBNull(pValor) Then Return DBNull.Value
        If pTipo Is Nothing Then Return pValor
        If pTipo Is GetType(Date) Then Return ParaData(pValor)
        If pTipo Is GetType(Boolean) Then Return Convert.ToDouble(pValor, Invariante) <> 0
        If pTipo Is GetType(String) AndAlso TypeOf pValor Is Date Then Return TextoData(CDate(pValor))
        Return Convert.ChangeType(pValor, pTipo, Invariante)
    End Function

#End Region

#Region "SQL rewriting"

    ' Rewrites what SQLite lacks; string literals and [names] are copied as they are, but for the
    ' date forms named at the top of this file.
    Friend Function TraduzSQL(ByVal pSQL As String, ByVal pJet As Boolean) As String
        Dim saida As New StringBuilder()
        Dim i As Integer = 0
        Dim s As String = If(pSQL, "")
        While i < s.Length
            Dim c As Char = s(i)
            If c = "'"c Then
                Dim fim As Integer = FimDoTexto(s, i)
                Dim literal As String = s.Substring(i, fim - i + 1)
                Dim data As String = If(pJet, Nothing, DataSqlServer(literal))
                saida.Append(If(data, literal))
                i = fim + 1
            ElseIf c = "["c Then
                Dim fim As Integer = s.IndexOf("]"c, i)
                If fim < 0 Then fim = s.Length - 1
                saida.Append(s, i, fim - i + 1)
                i = fim + 1
            ElseIf c = "#"c AndAlso s.IndexOf("#"c, i + 1) > i Then
                Dim fim As Integer = s.IndexOf("#"c, i + 1)
                saida.Append("'").Append(DataJet(s.Substring(i + 1, fim - i - 1))).Append("'")
                i = fim + 1
            ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                Dim j As Integer = i
                While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                    j += 1
                End While
                Dim palavra As String = s.Substring(i, j - i)
                If pJet AndAlso String.Equals(palavra, "True", StringComparison.OrdinalIgnoreCase) Then
                    saida.Append("-1")
                ElseIf pJet AndAlso String.Equals(palavra, "False", StringComparison.OrdinalIgnoreCase) Then
                    saida.Append("0")
                Else
                    saida.Append(palavra)
                End If
                i = j
            Else
                saida.Append(c)
                i += 1
            End If
        End While
        Return TraduzTop(TraduzIsNull(saida.ToString()))
    End Function

    Private Function FimDoTexto(ByVal s As String, ByVal pInicio As Integer) As Integer
        Dim i As Integer = pInicio + 1
        While i < s.Length
            If s(i) = "'"c Then
                If i + 1 < s.Length AndAlso s(i + 1) = "'"c Then
                    i += 2
                    Continue While
                End If
                Return i
            End If
            i += 1
        End While
        Return s.Length - 1
    End Function

    ' #MM/dd/yyyy#, #MM/dd/yyyy HH:mm:ss#, #HH:mm:ss# (a time alone falls on Jet's day zero, 30/12/1899).
    Private Function DataJet(ByVal pTexto As String) As String
        Dim data As Date = Date.ParseExact(pTexto.Trim(), FormatosData, Invariante, DateTimeStyles.NoCurrentDateDefault)
        If data.Date = Date.MinValue Then data = New Date(1899, 12, 30).Add(data.TimeOfDay)
        Return TextoData(data)
    End Function

    ' SQL Server's 'dd/MM/yyyy[ HH:mm:ss]' and 'HH:mm:ss' (a time alone falls on 01/01/1900), else Nothing.
    Private Function DataSqlServer(ByVal pLiteral As String) As String
        Dim texto As String = pLiteral.Substring(1, pLiteral.Length - 2)
        Dim data As Date
        If Regex.IsMatch(texto, "^\d{2}/\d{2}/\d{4}( \d{2}:\d{2}:\d{2})?$") AndAlso Date.TryParseExact(texto, {"dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss"}, Invariante, DateTimeStyles.None, data) Then
            Return "'" & TextoData(data) & "'"
        End If
        If Regex.IsMatch(texto, "^\d{2}:\d{2}:\d{2}$") AndAlso Date.TryParseExact("01/01/1900 " & texto, "dd/MM/yyyy HH:mm:ss", Invariante, DateTimeStyles.None, data) Then
            Return "'" & TextoData(data) & "'"
        End If
        Return Nothing
    End Function

    ' ISNULL(x) with one argument becomes (x IS NULL); two arguments (SQL Server's) stay.
    Private Function TraduzIsNull(ByVal s As String) As String
        Dim m As Match = Regex.Match(s, "\bISNULL\s*\(", RegexOptions.IgnoreCase)
        While m.Success
            Dim inicio As Integer = m.Index + m.Length
            Dim nivel As Integer = 1
            Dim virgula As Boolean = False
            Dim i As Integer = inicio
            While i < s.Length AndAlso nivel > 0
                Select Case s(i)
                    Case "("c : nivel += 1
                    Case ")"c : nivel -= 1
                    Case ","c : If nivel = 1 Then virgula = True
                    Case "'"c : i = FimDoTexto(s, i)
                    Case "["c : i = Math.Max(s.IndexOf("]"c, i), i)
                End Select
                i += 1
            End While
            If virgula OrElse nivel > 0 Then
                m = New Regex("\bISNULL\s*\(", RegexOptions.IgnoreCase).Match(s, i)
            Else
                Dim troca As String = "(" & s.Substring(inicio, i - 1 - inicio) & " IS NULL)"
                s = s.Substring(0, m.Index) & troca & s.Substring(i)
                m = New Regex("\bISNULL\s*\(", RegexOptions.IgnoreCase).Match(s, m.Index + troca.Length)
            End If
        End While
        Return s
    End Function

    ' SELECT [DISTINCT] TOP n ... becomes SELECT [DISTINCT] ... LIMIT n.
    Private Function TraduzTop(ByVal s As String) As String
        Dim m As Match = Regex.Match(s, "^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
        If Not m.Success Then Return s
        Dim resto As String = s.Substring(m.Length).TrimEnd()
        Dim pontoVirgula As Boolean = resto.EndsWith(";")
        If pontoVirgula Then resto = resto.Substring(0, resto.Length - 1)
        Return m.Groups(1).Value & resto & " LIMIT " & m.Groups(2).Value & If(pontoVirgula, ";", "")
    End Function

#End Region

End Module
