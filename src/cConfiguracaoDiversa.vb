Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Maps one row of the ConfiguracaoDiversa table onto private fields exposed as properties, and
''' reads and writes that row through the shared connection gConn. Writes build their statement in
''' the shared gSQL through the sqlNumero, sqlTexto and related helper calls, then run it with
''' ExecuteNonQuery. Lookups set gSQL with PreparaSQL and call Localizar, which adds a TOP clause,
''' opens a reader and copies the first row into the fields through AtribuiValor. The navigation
''' methods read the current Empresa and Nome from the fields, so after a successful lookup the next
''' call moves on from the row just loaded. Failures are shown in a message box and returned as
''' False instead of being thrown.
''' </summary>
Public Class cConfiguracaoDiversa

    ''' <summary>
    ''' These fields hold the current row; Empresa and Nome together pick the row in Alterar,
    ''' Excluir and LocalizarCodigo, while the navigation lookups read them from here.
    ''' </summary>
    Private mEmpresa As Short
    Private mNome As String
    Private mCampoUtilizado As String
    Private mQuantidadeCasaDecimal As Short
    Private mQuantidadeCaracter As Short
    Private mData As Date
    Private mHora As Date
    Private mCodigo As Integer
    Private mValor As Decimal
    Private mVerdadeiro As Boolean
    Private mTexto As String

    ''' <summary>
    ''' cmd is replaced by each method that runs a statement and is disposed in its Finally block;
    ''' drTabela is the reader AtribuiValor copies from; daTabela is only used by MontaDS.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

#Region "Propriedades"
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property Nome() As String
        Get
            Nome = mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property

    Public Property CampoUtilizado() As String
        Get
            CampoUtilizado = mCampoUtilizado
        End Get
        Set(ByVal Value As String)
            mCampoUtilizado = Value
        End Set
    End Property

    Public Property QuantidadeCasaDecimal() As Short
        Get
            QuantidadeCasaDecimal = mQuantidadeCasaDecimal
        End Get
        Set(ByVal Value As Short)
            mQuantidadeCasaDecimal = Value
        End Set
    End Property

    Public Property QuantidadeCaracter() As Short
        Get
            QuantidadeCaracter = mQuantidadeCaracter
        End Get
        Set(ByVal Value As Short)
            mQuantidadeCaracter = Value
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

    Public Property Hora() As Date
        Get
            Hora = mHora
        End Get
        Set(ByVal Value As Date)
            mHora = Value
        End Set
    End Property

    Public Property Codigo() As Integer
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Integer)
            mCodigo = Value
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

    Public Property Verdadeiro() As Boolean
        Get
            Verdadeiro = mVerdadeiro
        End Get
        Set(ByVal Value As Boolean)
            mVerdadeiro = Value
        End Set
    End Property

    Public Property Texto() As String
        Get
            Texto = mTexto
        End Get
        Set(ByVal Value As String)
            mTexto = Value
        End Set
    End Property

#End Region

#Region "Alterar"
    ''' <summary>
    ''' Updates the row found by pEmpresa and pNome with every current field value, Empresa and Nome
    ''' included, so a key can be changed by setting the properties first and passing the old key
    ''' here. Returns True only when at least one row was affected; any error is shown in a message
    ''' box and gives False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pNome As String) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE ConfiguracaoDiversa SET "
            ' Each mode-2 helper call contributes one "column = value" pair to gSQL; only the
            ' first label has no leading comma, so these calls must keep this order for the SET
            ' list to stay valid.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlTexto(2, ", Nome = ", mNome)
            sqlTexto(2, ", [Campo Utilizado] = ", mCampoUtilizado)
            sqlNumero(2, ", [Quantidade de Casa Decimal] = ", CStr(mQuantidadeCasaDecimal))
            sqlNumero(2, ", [Quantidade de Caracter] = ", CStr(mQuantidadeCaracter))
            sqlData(2, ", Data = ", CStr(mData))
            sqlHora(2, ", Hora = ", CStr(mHora))
            sqlNumero(2, ", Codigo = ", CStr(mCodigo))
            sqlValor(2, ", Valor = ", CStr(mValor))
            sqlBoolean(2, ", Verdadeiro = ", CStr(mVerdadeiro))
            sqlTexto(2, ", Texto = ", mTexto)

            ' The WHERE clause takes the key from the parameters, not the fields, because the
            ' fields already carry the new values.
            gSQL &= " WHERE Empresa = " & CStr(pEmpresa)
            gSQL &= "   AND Nome = " & PreparaTexto(pNome)
            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the affected row count, so a key with no matching row leaves
            ' the result False without raising an error.
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by the given key only and leaves the fields untouched; True when at least one row
    ''' was removed.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pNome As String) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM ConfiguracaoDiversa"
            gSQL &= " WHERE Empresa = " & CStr(pEmpresa)
            gSQL &= "   AND Nome = " & PreparaTexto(pNome)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Inserts the current field values as a new row. Mode-1 calls pass the value first and the
    ''' text that follows it, so the last call supplies the closing parenthesis. Any database error
    ''' is shown and returned as False.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO ConfiguracaoDiversa ( Empresa, Nome, [Campo Utilizado], [Quantidade de Casa Decimal], [Quantidade de Caracter], "
            gSQL = gSQL & "Data, Hora, Codigo, Valor, Verdadeiro, "
            gSQL = gSQL & "Texto ) VALUES ( "

            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlTexto(1, mNome, ", ")
            sqlTexto(1, mCampoUtilizado, ", ")
            sqlNumero(1, CStr(mQuantidadeCasaDecimal), ", ")
            sqlNumero(1, CStr(mQuantidadeCaracter), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlHora(1, CStr(mHora), ", ")
            sqlNumero(1, CStr(mCodigo), ", ")
            sqlValor(1, CStr(mValor), ", ")
            sqlBoolean(1, CStr(mVerdadeiro), ", ")
            sqlTexto(1, mTexto, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
#End Region

#Region "Localizar"
    ''' <summary>
    ''' Finds the row whose Nome comes just before the current one in the same Empresa: names below
    ''' mNome sorted descending, cut to one row by Localizar. With names A, B, C and current B this
    ''' loads A; from A nothing is found and the fields stay as they were.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False

        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        vCondicao &= "  AND Nome < " & PreparaTexto(mNome)

        gSQL = PreparaSQL(vCondicao, "ORDER BY Nome DESC")

        If Localizar(1, True, True, True) Then
            LocalizarAnterior = True
        End If
    End Function

    ''' <summary>
    ''' Loads the row matching the given key into the fields; when none exists it returns False and
    ''' the fields keep their earlier values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pNome As String) As Boolean
        LocalizarCodigo = False

        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        vCondicao &= "   AND Nome = " & PreparaTexto(pNome)

        gSQL = PreparaSQL(vCondicao, "")

        If Localizar(1, True, True, True) Then
            LocalizarCodigo = True
        End If
    End Function

    ''' <summary>
    ''' Reads the company from the Empresa field, so it must be set before the call; ascending order
    ''' with TOP 1 gives the smallest Nome.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False

        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & CStr(mEmpresa)

        gSQL = PreparaSQL(vCondicao, "ORDER BY Nome ASC")

        If Localizar(1, True, True, True) Then
            LocalizarPrimeiro = True
        End If
    End Function

    ''' <summary>
    ''' Works like LocalizarAnterior in the other direction: names greater than mNome in ascending
    ''' order, so from B among A, B, C it loads C.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False

        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        vCondicao &= "  AND Nome > " & PreparaTexto(mNome)

        gSQL = PreparaSQL(vCondicao, "ORDER BY Nome ASC")

        If Localizar(1, True, True, True) Then
            LocalizarProximo = True
        End If
    End Function

    ''' <summary>
    ''' Unlike LocalizarPrimeiro it takes the company as a parameter; descending order with TOP 1
    ''' yields the largest Nome.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        LocalizarUltimo = False

        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & CStr(pEmpresa)

        gSQL = PreparaSQL(vCondicao, "ORDER BY Nome DESC")

        If Localizar(1, True, True, True) Then
            LocalizarUltimo = True
        End If
    End Function
#End Region

    ''' <summary>
    ''' Fills a new DataSet from whatever query the caller passes and names the table
    ''' ConfiguracaoDiversa. On failure it shows the message and returns Nothing, because the return
    ''' value is never assigned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim vDataSet As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(vDataSet, "ConfiguracaoDiversa")

            MontaDS = vDataSet

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#Region "Métodos Privados"
    ''' <summary>
    ''' Copies the reader's current row into the properties, relying on Option Strict Off for
    ''' implicit conversion to each property type. A null Data or Hora is replaced by the string
    ''' "00:00:00", which converts to a Date holding only midnight; the other columns are assigned
    ''' without a null check.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela("Empresa")
        Nome = drTabela("Nome")
        CampoUtilizado = drTabela("Campo Utilizado")
        QuantidadeCasaDecimal = drTabela("Quantidade de Casa Decimal")
        QuantidadeCaracter = drTabela("Quantidade de Caracter")
        If IsDBNull(drTabela("Data")) Then
            Data = "00:00:00"
        Else
            Data = drTabela("Data")
        End If
        If IsDBNull(drTabela("Hora")) Then
            Hora = "00:00:00"
        Else
            Hora = drTabela("Hora")
        End If
        Codigo = drTabela("Codigo")
        Valor = drTabela("Valor")
        Verdadeiro = drTabela("Verdadeiro")
        Texto = drTabela("Texto")
    End Sub

    ''' <summary>
    ''' Runs the query already placed in gSQL, so the caller must set gSQL just before. A
    ''' pQtdRegistro above zero inserts a TOP clause after the first six characters (the word
    ''' SELECT), so "SELECT Empresa, ..." becomes "SELECT Top 1 Empresa, ...". With pLeRegistro the
    ''' result says whether a first row existed; without it, True only means the query ran. pFecha
    ''' closes the reader and disposes the command. Every caller here passes 1, True, True, True.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Localizar = False

        Dim vTam As Short

        vTam = Len(gSQL)
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, vTam - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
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

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the SELECT of all eleven columns; pCondicao carries the WHERE clause and pTipoOrdem
    ''' any ORDER BY, and Trim drops the trailing space when no order is given.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, Nome, [Campo Utilizado], [Quantidade de Casa Decimal], [Quantidade de Caracter], Data, Hora, Codigo, Valor, Verdadeiro, Texto FROM ConfiguracaoDiversa " & pCondicao & " " & pTipoOrdem)

    End Function

#End Region

End Class
