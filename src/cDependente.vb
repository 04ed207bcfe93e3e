Imports System.Windows.Forms

Public Class cDependente

    Private mEmpresa As Short
    Private mCodigoFuncionario As Short
    Private mCodigoDependente As Short
    Private mNome As String
    Private mDataNascimento As Date
    Private mGrauDependencia As Short
    Private mInvalido As Boolean

    ''' <summary>
    ''' Reused only by MontaDS; each call replaces the adapter with a new one.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Reader for the current lookup: AtualizaRecordset leaves it on the first row so AtribuiValor
    ''' can copy it, and Localizar closes it afterwards.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    ''' <summary>
    ''' One command object shared by every method; each method creates a new command here and
    ''' disposes it when done, so calls on one instance must not overlap.
    ''' </summary>
    Private cmd As OleDb.OleDbCommand


    Public Property Empresa() As Short
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    Public Property CodigoFuncionario() As Short
        Get
            Return mCodigoFuncionario
        End Get
        Set(ByVal Value As Short)
            mCodigoFuncionario = Value
        End Set
    End Property
    Public Property CodigoDependente() As Short
        Get
            Return mCodigoDependente
        End Get
        Set(ByVal Value As Short)
            mCodigoDependente = Value
        End Set
    End Property
    Public Property Nome() As String
        Get
            Return mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property
    Public Property DataNascimento() As Date
        Get
            Return mDataNascimento
        End Get
        Set(ByVal Value As Date)
            mDataNascimento = Value
        End Set
    End Property
    Public Property GrauDependencia() As Short
        Get
            Return mGrauDependencia
        End Get
        Set(ByVal Value As Short)
            mGrauDependencia = Value
        End Set
    End Property
    Public Property Invalido() As Boolean
        Get
            Return mInvalido
        End Get
        Set(ByVal Value As Boolean)
            mInvalido = Value
        End Set
    End Property


    ''' <summary>
    ''' Exact lookup by the full three-part key. On success the fields hold that row; on failure
    ''' they keep their previous values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal nEmpresa As Short, ByVal nCodigoFuncionario As Short, ByVal nCodigoDependente As Short) As Boolean
        Dim xCondicao As String

        LocalizarCodigo = False

        xCondicao = " WHERE Empresa = " & CStr(nEmpresa)
        xCondicao = xCondicao & " AND [Codigo do Funcionario] = " & CStr(nCodigoFuncionario)
        xCondicao = xCondicao & " AND [Codigo do Dependente] = " & CStr(nCodigoDependente)

        gSQL = PreparaSQL(xCondicao, "")

        LocalizarCodigo = Localizar()

    End Function

    ''' <summary>
    ''' Steps back from the loaded dependent. It filters the same company and employee to codes
    ''' below mCodigoDependente and sorts descending, so the TOP 1 added by AtualizaRecordset
    ''' returns the nearest lower code. With codes 2, 3 and 7 and a current code of 5 it loads 3;
    ''' with a current code of 2 nothing matches and it returns False. It relies on the fields set
    ''' by an earlier successful lookup.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim xCondicao As String

        LocalizarAnterior = False

        xCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        xCondicao = xCondicao & " AND [Codigo do Funcionario] = " & CStr(mCodigoFuncionario)
        xCondicao = xCondicao & " AND [Codigo do Dependente] < " & CStr(mCodigoDependente)

        gSQL = PreparaSQL(xCondicao, "ORDER BY Empresa DESC, [Codigo do Funcionario] DESC, [Codigo do Dependente] DESC")

        LocalizarAnterior = Localizar()

    End Function

    ''' <summary>
    ''' Matches the name exactly within one employee. When several dependents share the name, the
    ''' database decides which one is loaded, because no ORDER BY is given.
    ''' </summary>
    Public Function LocalizarNome(ByVal nEmpresa As Short, ByVal nCodigoFuncionario As Short, ByVal nNome As String) As Boolean
        Dim xCondicao As String

        LocalizarNome = False

        xCondicao = " WHERE Empresa = " & CStr(nEmpresa)
        xCondicao = xCondicao & " AND [Codigo do Funcionario] = " & CStr(nCodigoFuncionario)
        xCondicao = xCondicao & " AND Nome = " & PreparaTexto(nNome)

        gSQL = PreparaSQL(xCondicao, "")

        LocalizarNome = Localizar()

    End Function

    ''' <summary>
    ''' Loads the lowest positive dependent code for the employee held in mEmpresa and
    ''' mCodigoFuncionario, so those two fields must be set first; a code of 0 is never returned.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim xCondicao As String

        LocalizarPrimeiro = False

        xCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        xCondicao = xCondicao & " AND [Codigo do Funcionario] = " & CStr(mCodigoFuncionario)
        xCondicao = xCondicao & " AND [Codigo do Dependente] > 0"

        gSQL = PreparaSQL(xCondicao, "ORDER BY Empresa ASC, [Codigo do Funcionario] ASC, [Codigo do Dependente] ASC")

        LocalizarPrimeiro = Localizar()

    End Function

    ''' <summary>
    ''' Descending order plus TOP 1 yields the highest dependent code below 9999 for the given
    ''' employee; for example, codes 1, 4 and 9999 give 4.
    ''' </summary>
    Public Function LocalizarUltimoDependente(ByVal nEmpresa As Short, ByVal nCodigoFuncionario As Short) As Boolean
        Dim xCondicao As String

        LocalizarUltimoDependente = False

        xCondicao = " WHERE Empresa = " & CStr(nEmpresa)
        xCondicao = xCondicao & " AND [Codigo do Funcionario] = " & CStr(nCodigoFuncionario)
        xCondicao = xCondicao & " AND [Codigo do Dependente] < " & CStr(9999)

        gSQL = PreparaSQL(xCondicao, "ORDER BY Empresa DESC, [Codigo do Funcionario] DESC, [Codigo do Dependente] DESC")

        LocalizarUltimoDependente = Localizar()

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: it takes codes above the current one in ascending order, so
    ''' with 2, 3 and 7 and a current code of 5 it loads 7. At the last code it returns False and
    ''' leaves the fields unchanged.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim xCondicao As String

        LocalizarProximo = False

        xCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        xCondicao = xCondicao & " AND [Codigo do Funcionario] = " & CStr(mCodigoFuncionario)
        xCondicao = xCondicao & " AND [Codigo do Dependente] > " & CStr(mCodigoDependente)

        gSQL = PreparaSQL(xCondicao, "ORDER BY Empresa ASC, [Codigo do Funcionario] ASC, [Codigo do Dependente] ASC")

        LocalizarProximo = Localizar()

    End Function

    ''' <summary>
    ''' Spans every employee of the company. Sorting descending by employee and then by dependent
    ''' picks the highest employee code below 9999 that has a dependent below 9999, and within that
    ''' employee the highest dependent code.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean
        Dim xCondicao As String

        LocalizarUltimo = False

        xCondicao = " WHERE Empresa = " & CStr(nEmpresa)
        xCondicao = xCondicao & " AND [Codigo do Funcionario] < " & CStr(9999)
        xCondicao = xCondicao & " AND [Codigo do Dependente] < " & CStr(9999)

        gSQL = PreparaSQL(xCondicao, "ORDER BY Empresa DESC, [Codigo do Funcionario] DESC, [Codigo do Dependente] DESC")

        LocalizarUltimo = Localizar()

    End Function

    ''' <summary>
    ''' Inserts the current field values as a new row. It returns True only when the command reports
    ''' at least one affected row; on any error it shows the message to the user and returns False.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try
            ' The column list order must match the order of the sqlNumero, sqlTexto, sqlData and
            ' sqlBoolean calls below.
            gSQL = "INSERT INTO Dependente ( Empresa, [Codigo do Funcionario], [Codigo do Dependente], Nome, [Data de Nascimento], "
            gSQL = gSQL & "[Grau de Dependencia], Invalido ) VALUES ( "
            ' In mode 1 each call gets the value followed by the separator that comes after it;
            ' the last call carries the closing parenthesis.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mCodigoFuncionario), ", ")
            sqlNumero(1, CStr(mCodigoDependente), ", ")
            sqlTexto(1, mNome, ", ")
            sqlData(1, CStr(mDataNascimento), ", ")
            sqlNumero(1, CStr(mGrauDependencia), ", ")
            sqlBoolean(1, CStr(mInvalido), " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True
            End If

        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The SET list writes every field, key columns included, while the WHERE uses the parameters.
    ''' Setting new key values in the fields and passing the old key therefore moves the row to the
    ''' new key, and passing the current key rewrites the row in place.
    ''' </summary>
    Public Function Alterar(ByVal nEmpresa As Short, ByVal nCodigoFuncionario As Short, ByVal nCodigoDependente As Short) As Boolean

        Alterar = False

        Try
            gSQL = "UPDATE Dependente SET "
            ' Mode 2 calls pass the column prefix first and the value second, the reverse of the
            ' mode 1 calls in Incluir.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", [Codigo do Funcionario] = ", CStr(mCodigoFuncionario))
            sqlNumero(2, ", [Codigo do Dependente] = ", CStr(mCodigoDependente))
            sqlTexto(2, ", Nome = ", mNome)
            sqlData(2, ", [Data de Nascimento] = ", CStr(mDataNascimento))
            sqlNumero(2, ", [Grau de Dependencia] = ", CStr(mGrauDependencia))
            sqlBoolean(2, ", Invalido = ", CStr(mInvalido))
            gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & CStr(nCodigoFuncionario)
            gSQL = gSQL & " AND [Codigo do Dependente] = " & CStr(nCodigoDependente)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            End If

        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Removes the single row with the given key; it returns False both when the delete fails and
    ''' when no row matched.
    ''' </summary>
    Public Function Excluir(ByVal nEmpresa As Short, ByVal nCodigoFuncionario As Short, ByVal nCodigoDependente As Short) As Boolean
        Excluir = False

        Try
            gSQL = "DELETE FROM Dependente"
            gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
            gSQL = gSQL & " AND [Codigo do Funcionario] = " & CStr(nCodigoFuncionario)
            gSQL = gSQL & " AND [Codigo do Dependente] = " & CStr(nCodigoDependente)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Excluir = True
            End If

        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Fills a table named "Dependente" in a new DataSet from whatever query the caller passes. On
    ''' error it shows the message and falls through, returning Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim dsDados As New DataSet

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsDados, "Dependente")

            Return dsDados

        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Builds the SELECT over a fixed column list and appends the condition and order with single
    ''' spaces; Trim drops the trailing space when the order is empty. For example, " WHERE Empresa
    ''' = 1" with an empty order gives "SELECT Empresa, ... FROM Dependente  WHERE Empresa = 1".
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        Dim xStr As String

        xStr = Trim("SELECT " _
                    & "Empresa, " _
                    & "[Codigo do Funcionario], " _
                    & "[Codigo do Dependente], " _
                    & "Nome, " _
                    & "[Data de Nascimento], " _
                    & "[Grau de Dependencia], " _
                    & "Invalido " _
                    & "FROM Dependente" & " " & xCondicao & " " & xTipoOrdem)

        Return xStr

    End Function

    ''' <summary>
    ''' Runs gSQL and positions the reader on the first row. With xQtdRegistro above zero it splices
    ''' TOP in after "SELECT", so "SELECT Empresa, ..." becomes "SELECT TOP 1 Empresa, ...", which
    ''' means gSQL must begin with SELECT as PreparaSQL produces it. The reader is left open for the
    ''' caller to close.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        Dim xLen As Short

        AtualizaRecordset = False
        xLen = Len(gSQL)

        If xQtdRegistro > 0 Then
            ' Mid is 1-based: characters 1 to 6 are "SELECT", and the rest, from character 7,
            ' keeps its leading space.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, xLen - 6)
        End If

        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If drTabela.Read() Then
                AtualizaRecordset = True
            End If

        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Copies the current reader row into the properties. Only the birth date is tested for DBNull,
    ''' and it must run only after Read returned True.
    ''' </summary>
    Private Sub AtribuiValor()
        Me.Empresa = drTabela.Item("Empresa")
        Me.CodigoFuncionario = drTabela.Item("Codigo do Funcionario")
        Me.CodigoDependente = drTabela.Item("Codigo do Dependente")
        Me.Nome = drTabela.Item("Nome")
        If IsDBNull(drTabela.Item("Data de Nascimento")) Then
            ' A null birth date is stored as a time-only value, which is midnight of the default
            ' date.
            Me.DataNascimento = CDate("00:00:00")
        Else
            Me.DataNascimento = drTabela.Item("Data de Nascimento")
        End If
        Me.GrauDependencia = drTabela.Item("Grau de Dependencia")
        Me.Invalido = drTabela.Item("Invalido")

    End Sub
    ''' <summary>
    ''' Shared tail of every Localizar* method: it reads at most one row from gSQL and copies it
    ''' into the fields when found. Whether or not a row was found, it closes the reader and
    ''' disposes the command so the next lookup starts fresh.
    ''' </summary>
    Private Function Localizar() As Boolean
        Localizar = False

        If AtualizaRecordset(1) Then
            Localizar = True
            Call AtribuiValor()
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()

    End Function

End Class
