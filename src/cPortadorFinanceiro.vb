Imports System.Windows.Forms

Public Class cPortadorFinanceiro

    ''' <summary>
    ''' Codigo alone identifies a PortadorFinanceiro row: lookups, updates, deletes and navigation
    ''' never filter by Empresa, which is an ordinary column here.
    ''' </summary>
    Private mCodigo As Short
    Private mNome As String
    Private mEmpresa As Short
    Private mNumeroContaContabil As String
    Private mInstituicaoFinanceira As Boolean
    Private mCodigoBanco As Int16
    Private mNumeroContaBancaria As String
    Private mCodigoAgencia As String
    Private mNomeAgencia As String
    Private mCodigoCedente As String


    ''' <summary>
    ''' drTabela and cmd are shared between Localizar and NovoCodigo, which can leave the reader
    ''' open across that call; daTabela is used only by MontaDS.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand

    Public Property Codigo() As Short
        Get
            Return mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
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

    Public Property Empresa() As Short
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property NumeroContaContabil() As String
        Get
            Return mNumeroContaContabil
        End Get
        Set(ByVal Value As String)
            mNumeroContaContabil = Value
        End Set
    End Property

    Public Property InstituicaoFinanceira() As Boolean
        Get
            Return mInstituicaoFinanceira
        End Get
        Set(ByVal Value As Boolean)
            mInstituicaoFinanceira = Value
        End Set
    End Property

    Public Property CodigoBanco() As Short
        Get
            Return mCodigoBanco
        End Get
        Set(ByVal Value As Short)
            mCodigoBanco = Value
        End Set
    End Property

    Public Property NumeroContaBancaria() As String
        Get
            Return mNumeroContaBancaria
        End Get
        Set(ByVal Value As String)
            mNumeroContaBancaria = Value
        End Set
    End Property

    Public Property CodigoAgencia() As String
        Get
            Return mCodigoAgencia
        End Get
        Set(ByVal Value As String)
            mCodigoAgencia = Value
        End Set
    End Property

    Public Property NomeAgencia() As String
        Get
            Return mNomeAgencia
        End Get
        Set(ByVal Value As String)
            mNomeAgencia = Value
        End Set
    End Property

    Public Property CodigoCedente() As String
        Get
            Return mCodigoCedente
        End Get
        Set(ByVal Value As String)
            mCodigoCedente = Value
        End Set
    End Property


#Region " Métodos Públicos "

    ''' <summary>
    ''' Rewrites every column, Codigo and Empresa included, on the row whose code is pCodigo, so
    ''' passing the old code with a new mCodigo renumbers the record. Returns True when a row was
    ''' affected; errors show a generic message and return False.
    ''' </summary>
    Public Function Alterar(ByVal pCodigo As Short) As Boolean

        Dim bRetorno As Boolean = False

        Try

            gSQL = "UPDATE PortadorFinanceiro SET "
            ' Numeric and boolean values are passed as text via ToString. The helper calls must
            ' keep this order and finish before the WHERE clause is appended to the shared gSQL.
            sqlNumero(2, "Codigo = ", Me.mCodigo.ToString)
            sqlTexto(2, ", Nome = ", Me.mNome)
            sqlNumero(2, ", Empresa = ", Me.mEmpresa.ToString)
            sqlTexto(2, ", [Numero da Conta Contabil] = ", Me.mNumeroContaContabil)
            sqlBoolean(2, ", [Instituicao Financeira] = ", Me.mInstituicaoFinanceira.ToString)
            sqlNumero(2, ", [Codigo do Banco] = ", Me.mCodigoBanco.ToString)
            sqlTexto(2, ", [Numero da Conta Bancaria] = ", Me.mNumeroContaBancaria)
            sqlTexto(2, ", [Codigo da Agencia] = ", Me.mCodigoAgencia)
            sqlTexto(2, ", [Nome da Agencia] = ", Me.mNomeAgencia)
            sqlTexto(2, ", [Codigo do Cedente] = ", Me.mCodigoCedente)
            gSQL = gSQL & " WHERE Codigo = " & pCodigo

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                bRetorno = True
            End If

        Catch

            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            cmd.Dispose()

        End Try

        Return bRetorno

    End Function

    ''' <summary>
    ''' Removes the row by code alone. False means no row matched or the command failed.
    ''' </summary>
    Public Function Excluir(ByVal pCodigo As Short) As Boolean

        Dim bRetorno As Boolean = False

        Try

            gSQL = "DELETE FROM PortadorFinanceiro"
            gSQL = gSQL & " WHERE Codigo = " & pCodigo

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                bRetorno = True
            End If

        Catch

            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            cmd.Dispose()

        End Try

        Return bRetorno

    End Function

    ''' <summary>
    ''' Inserts the current fields as a new row. The column list and the order of the helper calls
    ''' must match one to one, and Codigo must already be set, for instance from NovoCodigo.
    ''' </summary>
    Public Function Incluir() As Boolean

        Dim bRetorno As Boolean = False

        Try

            gSQL = "INSERT INTO PortadorFinanceiro ( Codigo, Nome, Empresa, [Numero da Conta Contabil], [Instituicao Financeira], "
            gSQL = gSQL & "[Codigo do Banco], [Numero da Conta Bancaria], [Codigo da Agencia], [Nome da Agencia], [Codigo do Cedente] ) VALUES ( "
            sqlNumero(1, Me.mCodigo.ToString, ", ")
            sqlTexto(1, Me.mNome, ", ")
            sqlNumero(1, Me.mEmpresa.ToString, ", ")
            sqlTexto(1, Me.mNumeroContaContabil, ", ")
            sqlBoolean(1, Me.mInstituicaoFinanceira.ToString, ", ")
            sqlNumero(1, Me.mCodigoBanco.ToString, ", ")
            sqlTexto(1, Me.mNumeroContaBancaria, ", ")
            sqlTexto(1, Me.mCodigoAgencia, ", ")
            sqlTexto(1, Me.mNomeAgencia, ", ")
            sqlTexto(1, Me.mCodigoCedente, " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                bRetorno = True
            End If

        Catch

            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            cmd.Dispose()

        End Try

        Return bRetorno

    End Function

    ''' <summary>
    ''' Previous record by code across all companies. It needs a loaded Codigo and leaves the fields
    ''' untouched when no code lies below it.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim bRetorno As Boolean = False

        Dim sCondicao As String = " WHERE Codigo < " & Me.mCodigo
        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo DESC")
        ' The flags make Localizar read one row, load it into the fields, then close the reader
        ' and dispose the command.
        If Me.Localizar(1, True, True, True) Then

            bRetorno = True

        End If

        Return bRetorno

    End Function
    Public Function LocalizarCodigo(ByVal pCodigo As Short) As Boolean

        Dim bRetorno As Boolean = False

        Dim sCondicao As String = " WHERE Codigo = " & pCodigo
        gSQL = PreparaSQL(sCondicao, "")


        If Me.Localizar(1, True, True, True) Then

            bRetorno = True

        End If

        Return bRetorno


    End Function

    ''' <summary>
    ''' With duplicate names, the first row the database returns wins, since there is no ORDER BY.
    ''' </summary>
    Public Function LocalizarNome(ByVal pNome As String) As Boolean

        Dim bRetorno As Boolean = False

        gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(pNome), "")

        If Me.Localizar(1, True, True, True) Then

            bRetorno = True

        End If

        Return bRetorno

    End Function

    ''' <summary>
    ''' With no condition, ascending order plus TOP 1 yields the lowest code; Trim drops the unused
    ''' spaces.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim bRetorno As Boolean = False

        gSQL = PreparaSQL("", "ORDER BY Codigo ASC")

        If Me.Localizar(1, True, True, True) Then

            bRetorno = True

        End If

        Return bRetorno

    End Function
    ''' <summary>
    ''' Next record by code, the mirror of LocalizarAnterior; at the last row it returns False and
    ''' keeps the fields.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim bRetorno As Boolean = False

        Dim sCondicao As String = " WHERE Codigo > " & Me.mCodigo
        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo ASC")

        If Me.Localizar(1, True, True, True) Then

            bRetorno = True

        End If

        Return bRetorno

    End Function
    ''' <summary>
    ''' Highest code in the whole table, regardless of Empresa.
    ''' </summary>
    Public Function LocalizarUltimo() As Boolean

        Dim bRetorno As Boolean = False

        gSQL = PreparaSQL("", "ORDER BY Codigo DESC")

        If Me.Localizar(1, True, True, True) Then

            bRetorno = True

        End If

        Return bRetorno


    End Function

    ''' <summary>
    ''' Fills a table named PortadorFinanceiro from arbitrary SQL. After the error message the
    ''' function returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As New DataSet

        Try

            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "PortadorFinanceiro")
            Return ds

        Catch

            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally


        End Try

    End Function

    ''' <summary>
    ''' Next free code is the highest Codigo plus one: 12 gives 13, and an empty table gives 1.
    ''' </summary>
    Public Function NovoCodigo() As Short

        Dim iNovoCodigo As Short = 1

        gSQL = "SELECT Codigo FROM PortadorFinanceiro ORDER BY Codigo DESC"

        ' Only Codigo is selected, so AtribuiValor, which reads ten columns, must be skipped. The
        ' reader is also kept open so the value can be read below, and this method closes it
        ' itself.
        If Me.Localizar(1, True, False, False) Then

            iNovoCodigo = drTabela("Codigo") + 1

        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return iNovoCodigo

    End Function

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Requires a positioned reader over the ten columns that PreparaSQL selects.
    ''' </summary>
    Private Sub AtribuiValor()

        Me.mCodigo = drTabela("Codigo")
        Me.mNome = drTabela("Nome")
        Me.mEmpresa = drTabela("Empresa")
        Me.mNumeroContaContabil = drTabela("Numero da Conta Contabil")
        Me.mInstituicaoFinanceira = drTabela("Instituicao Financeira")
        Me.mCodigoBanco = drTabela("Codigo do Banco")
        Me.mNumeroContaBancaria = drTabela("Numero da Conta Bancaria")
        Me.mCodigoAgencia = drTabela("Codigo da Agencia")
        Me.mNomeAgencia = drTabela("Nome da Agencia")
        Me.mCodigoCedente = drTabela("Codigo do Cedente")

    End Sub

    ''' <summary>
    ''' Splices TOP n after the leading six characters, so "SELECT Codigo, ..." becomes "SELECT Top
    ''' 1 Codigo, ...". pLeRegistro reads the first row and makes the result depend on it; when it
    ''' is False, the result is True once the query runs and the reader is left unread.
    ''' pAtribuiValor loads the fields from that row. pFecha closes the reader and disposes cmd in
    ''' Finally; otherwise the caller must do both.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Dim bRetorno As Boolean = False
        Dim iTamanho As Short = Len(gSQL)

        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, iTamanho - 6)
        End If

        Try

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If pLeRegistro Then

                If drTabela.Read Then

                    If pAtribuiValor Then
                        Me.AtribuiValor()
                    End If
                    bRetorno = True

                End If

            Else

                bRetorno = True

            End If

        Catch

            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If

        End Try

        Return bRetorno

    End Function

    ''' <summary>
    ''' Conditions arrive with a leading space, and Trim removes the trailing blanks left when the
    ''' condition or the order text is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        Return Trim("SELECT Codigo, Nome, Empresa, [Numero da Conta Contabil], [Instituicao Financeira], [Codigo do Banco], [Numero da Conta Bancaria], [Codigo da Agencia], [Nome da Agencia], [Codigo do Cedente] FROM PortadorFinanceiro " & pCondicao & " " & pTipoOrdem)

    End Function

#End Region

End Class
