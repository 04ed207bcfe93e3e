Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Instances hold one Liberacao_Digitacao row, identified by Empresa and Tipo do Movimento.
''' LocalizarCodigo loads the fields, Incluir and Alterar write them back, and write failures are
''' recorded through CriaLogRN instead of being shown.
''' </summary>
Public Class cLiberacaoDigitacao

    '*******************************************************
    '*        Propriedades (Colunas da Tabela)
    '*******************************************************

    'Campo Empresa
    Private mEmpresa As Short
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    'Campo Data Inicial
    Private mDataInicial As Date
    Public Property DataInicial() As Date
        Get
            DataInicial = mDataInicial
        End Get
        Set(ByVal Value As Date)
            mDataInicial = Value
        End Set
    End Property

    'Campo Data Final
    Private mDataFinal As Date
    Public Property DataFinal() As Date
        Get
            DataFinal = mDataFinal
        End Get
        Set(ByVal Value As Date)
            mDataFinal = Value
        End Set
    End Property

    'Campo Periodo Inicial
    Private mPeriodoInicial As String
    Public Property PeriodoInicial() As String
        Get
            PeriodoInicial = mPeriodoInicial
        End Get
        Set(ByVal Value As String)
            mPeriodoInicial = Value
        End Set
    End Property

    'Campo Periodo Final
    Private mPeriodoFinal As String
    Public Property PeriodoFinal() As String
        Get
            PeriodoFinal = mPeriodoFinal
        End Get
        Set(ByVal Value As String)
            mPeriodoFinal = Value
        End Set
    End Property

    'Campo Tipo do Movimento
    Private mTipoMovimento As Short
    Public Property TipoMovimento() As Short
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As Short)
            mTipoMovimento = Value
        End Set
    End Property


    '*******************************************************
    '*        Declaracao do Objeto
    '*******************************************************

    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Left open by AtualizaRecordset so Localizar can copy the row; Localizar then closes it.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand


    '*******************************************************
    '*        Métodos de Alteração
    '*******************************************************

    Public Function Alterar(ByVal pEmpresa As Short, ByVal pTipoMovimento As Short) As Boolean
        Alterar = False

        Try

            ' Empresa and Tipo do Movimento in the SET list come from the current fields, while
            ' the WHERE clause uses the parameters, so a row's key values can be changed.
            gSQL = "UPDATE Liberacao_Digitacao SET "
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            ' Dates are passed as text through CStr, so their format follows the current culture.
            sqlData(2, ", [Data Inicial] = ", CStr(mDataInicial))
            sqlData(2, ", [Data Final] = ", CStr(mDataFinal))
            sqlTexto(2, ", [Periodo Inicial] = ", mPeriodoInicial)
            sqlTexto(2, ", [Periodo Final] = ", mPeriodoFinal)
            sqlNumero(2, ", [Tipo do Movimento] = ", CStr(mTipoMovimento))

            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND [Tipo do Movimento] = " & CStr(pTipoMovimento)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ' A successful change is also logged together with the full statement.
                CriaLogRN(Me.GetType.Name & "** Investigação Especial - Registro alterado p/:", "Investigação Especial", gSQL)
                Return True
            Else
                ' When no row matched, a log entry is written and the result stays False.
                CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar", Err.Description, gSQL)
            End If

        Catch
            ' Errors are logged rather than shown and return False.
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function


    '*******************************************************
    '*        Métodos de Exclusão
    '*******************************************************

    Public Function Excluir(ByVal pEmpresa As Short, ByVal pTipoMovimento As Short) As Boolean

        Excluir = False
        Try

            ' Deletes by the parameters; the object's fields are left unchanged.
            gSQL = "DELETE FROM Liberacao_Digitacao"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND [Tipo do Movimento] = " & CStr(pTipoMovimento)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Não foi possível excluir", Err.Description, gSQL)
            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function


    '*******************************************************
    '*        Métodos de Inclusão
    '*******************************************************

    Public Function Incluir() As Boolean

        Incluir = False

        Try

            gSQL = "INSERT INTO Liberacao_Digitacao ( Empresa, [Data Inicial], [Data Final], [Periodo Inicial], "
            gSQL = gSQL & "[Periodo Final], [Tipo do Movimento] ) VALUES ( "
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mDataInicial), ", ")
            sqlData(1, CStr(mDataFinal), ", ")
            sqlTexto(1, mPeriodoInicial, ", ")
            sqlTexto(1, mPeriodoFinal, ", ")
            ' The last value is followed by " )" to close the VALUES list.
            sqlNumero(1, CStr(mTipoMovimento), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir", Err.Description, gSQL)
            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    '*******************************************************
    '*         Métodos de buscas
    '*******************************************************

    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pTipoMovimento As Short) As Boolean

        Dim mCondicao As String

        LocalizarCodigo = False
        mCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        mCondicao = mCondicao & "  AND [Tipo do Movimento] = " & CStr(pTipoMovimento)
        gSQL = PreparaSQL(mCondicao, "")
        ' The result comes from Localizar, which also copies the found row into the fields.
        LocalizarCodigo = Localizar()

    End Function

    Private Sub AtribuiValor()

        Empresa = drTabela("Empresa")
        ' A null date becomes "00:00:00", which converts to the default Date value, midnight of 1
        ' January of year 1, so callers get that value instead of an error.
        If IsDBNull(drTabela("Data Inicial")) Then
            DataInicial = "00:00:00"
        Else
            DataInicial = drTabela("Data Inicial")
        End If
        If IsDBNull(drTabela("Data Final")) Then
            DataFinal = "00:00:00"
        Else
            DataFinal = drTabela("Data Final")
        End If
        PeriodoInicial = drTabela("Periodo Inicial")
        PeriodoFinal = drTabela("Periodo Final")
        TipoMovimento = drTabela("Tipo do Movimento")

    End Sub

    ''' <summary>
    ''' On success the reader and command are left open for the caller to read; this function does
    ''' not close them.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal pQtdRegistro As Short) As Boolean

        AtualizaRecordset = False
        Dim mTam As Short

        mTam = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Same splice as in the other classes: "SELECT Empresa, ..." becomes "SELECT TOP 1
            ' Empresa, ...", which requires gSQL to start with SELECT.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(pQtdRegistro) & Mid(gSQL, 7, (mTam - 6))
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If drTabela.Read Then
                Return True
            End If

        Catch
            ' A query error shows a message box and returns False.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    Private Function Localizar() As Boolean

        Localizar = False
        If AtualizaRecordset(1) Then
            Localizar = True
            AtribuiValor()
        End If
        ' The reader and command are closed whether or not a row was found, so no reader stays
        ' open on the shared connection.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()

    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim mSQL As String

        ' Trim removes the trailing space left when no ordering is given.
        mSQL = Trim("SELECT Empresa, [Data Inicial], [Data Final], [Periodo Inicial], [Periodo Final], [Tipo do Movimento] FROM Liberacao_Digitacao " & pCondicao & " " & pTipoOrdem)
        PreparaSQL = mSQL

    End Function


End Class
