' Reads, inserts, updates and deletes rows of the Credito table on the central database, keyed by
' [Tipo de Pessoa] plus Codigo, and holds one row in its properties. The constructor sets up the
' central connection string, and each public routine then writes its SQL into the shared gSQL,
' opens a new connection, runs the SQL and closes the connection in its Finally block. Condicao is
' always sent as an OleDb parameter and the other columns are written into the text. A lookup goes
' LocalizarCodigo, then PreparaSQL, then Localizar, then AtribuiValor, which copies the row read
' into the properties.
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Security
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports CadastroDLL.FuncoesDiversas

Public Class cCreditoNFe

    ' Objetos para uso com acesso a dados
    Private oleConnCentral As OleDbConnection
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared between Localizar, which opens and reads it, and AtribuiValor, which reads the
    ''' current row from it.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Reused by every routine, and disposed in each routine's Finally block.
    ''' </summary>
    Private cmd As OleDbCommand

    ''' <summary>
    ''' Created with the instance, so it is ready when the constructor passes it on.
    ''' </summary>
    Dim ConfiguracaoDiversa As New cConfiguracaoDiversa


#Region "Variaveis de classe"
    ''' <summary>
    ''' Backing fields for one Credito row, in table column order. AtribuiValor fills them, and
    ''' Incluir and Alterar write them back.
    ''' </summary>
    Private mTipoPessoa As Short
    Private mCodigo As Integer
    Private mAprovado As Boolean
    Private mPrazo As Short
    Private mDiasAtraso As Short
    Private mLimite As Decimal
    Private mCondicao As String
#End Region

#Region "Propriedades da classe"

    Public Property TipoPessoa() As Short
        Get
            TipoPessoa = mTipoPessoa
        End Get
        Set(ByVal Value As Short)
            mTipoPessoa = Value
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

    Public Property Aprovado() As Boolean
        Get
            Aprovado = mAprovado
        End Get
        Set(ByVal Value As Boolean)
            mAprovado = Value
        End Set
    End Property

    Public Property Prazo() As Short
        Get
            Prazo = mPrazo
        End Get
        Set(ByVal Value As Short)
            mPrazo = Value
        End Set
    End Property

    Public Property DiasAtraso() As Short
        Get
            DiasAtraso = mDiasAtraso
        End Get
        Set(ByVal Value As Short)
            mDiasAtraso = Value
        End Set
    End Property

    Public Property Limite() As Decimal
        Get
            Limite = mLimite
        End Get
        Set(ByVal Value As Decimal)
            mLimite = Value
        End Set
    End Property

    Public Property Condicao() As String
        Get
            Condicao = mCondicao
        End Get
        Set(ByVal Value As String)
            mCondicao = Value
        End Set
    End Property

#End Region

#Region "Rotinas da classe"

    ''' <summary>
    ''' Builds gStringConexaoCentral from the central server named in ConfiguracaoDiversa, as
    ''' cClienteNFe does.
    ''' </summary>
    Public Sub New()
        cClienteNFe.DefineConexaoCentral(ConfiguracaoDiversa)
    End Sub

#Region "Rotinas Básicas"

    ''' <summary>
    ''' Writes every field, key columns included, to the row that matches the passed key. Passing
    ''' the old key with new key values in the properties therefore moves the record. Returns True
    ''' only if at least one row changed; on an exception it shows a message and returns False.
    ''' </summary>
    Public Function Alterar(ByVal pTipoPessoa As Short, ByVal pCodigo As Integer) As Boolean

        Dim Retorno As Boolean = False

        Try

            gSQL = "UPDATE Credito SET "
            ' Mode 2 is used for the "column = value" pieces of the SET list. Incluir uses mode 1
            ' for its VALUES list.
            sqlNumero(2, "[Tipo de Pessoa] = ", CStr(mTipoPessoa))
            sqlNumero(2, ", Codigo = ", CStr(mCodigo))
            sqlBoolean(2, ", Aprovado = ", CStr(mAprovado))
            sqlNumero(2, ", Prazo = ", CStr(mPrazo))
            sqlNumero(2, ", [Dias de Atraso] = ", CStr(mDiasAtraso))
            sqlValor(2, ", Limite = ", CStr(mLimite))
            ' OleDb binds ? by position, so this placeholder takes the single parameter added
            ' below; the "@Condicao" name plays no part. A Nothing Condicao is stored as an empty
            ' string.
            gSQL = gSQL & ", Condicao = ?"
            ' The key values are Short and Integer, so only digits and a minus sign can reach the
            ' text.
            gSQL = gSQL & " WHERE [Tipo de Pessoa] = " & pTipoPessoa
            gSQL = gSQL & " AND Codigo = " & pCodigo

            ' If the connection fails this returns False with no message box; AbreConexaoCentral
            ' only writes a log entry.
            If AbreConexaoCentral() Then

                cmd = New OleDbCommand(gSQL, oleConnCentral)
                cmd.Parameters.AddWithValue("@Condicao", If(mCondicao, String.Empty))
                If cmd.ExecuteNonQuery > 0 Then Retorno = True

            End If

        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cmd Is Nothing Then Call cmd.Dispose()
            Call FechaConexaoCentral()
        End Try

        Alterar = Retorno

    End Function

    ''' <summary>
    ''' Deletes by key and returns True only when a row was removed, so a missing key gives False.
    ''' </summary>
    Public Function Excluir(ByVal pTipoPessoa As Short, ByVal pCodigo As Integer) As Boolean

        Dim Retorno As Boolean = False

        Try

            gSQL = "DELETE FROM Credito"
            gSQL = gSQL & " WHERE [Tipo de Pessoa] = " & pTipoPessoa
            gSQL = gSQL & " AND Codigo = " & pCodigo

            If AbreConexaoCentral() Then

                cmd = New OleDbCommand(gSQL, oleConnCentral)
                If cmd.ExecuteNonQuery > 0 Then Retorno = True

            End If

        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cmd Is Nothing Then Call cmd.Dispose()
            Call FechaConexaoCentral()
        End Try

        Excluir = Retorno

    End Function

    ''' <summary>
    ''' The VALUES order must match the column list. Condicao stays last as the single ? placeholder
    ''' bound below.
    ''' </summary>
    Public Function Incluir() As Boolean

        Dim Retorno As Boolean = False

        Try

            gSQL = "INSERT INTO Credito ( [Tipo de Pessoa], Codigo, Aprovado, Prazo, [Dias de Atraso], "
            gSQL = gSQL & "Limite, Condicao ) VALUES ( "
            sqlNumero(1, CStr(mTipoPessoa), ", ")
            sqlNumero(1, CStr(mCodigo), ", ")
            sqlBoolean(1, CStr(mAprovado), ", ")
            sqlNumero(1, CStr(mPrazo), ", ")
            sqlNumero(1, CStr(mDiasAtraso), ", ")
            sqlValor(1, CStr(mLimite), ", ")
            gSQL = gSQL & "? )"

            If AbreConexaoCentral() Then

                cmd = New OleDbCommand(gSQL, oleConnCentral)
                cmd.Parameters.AddWithValue("@Condicao", If(mCondicao, String.Empty))
                If cmd.ExecuteNonQuery > 0 Then Retorno = True

            End If

        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cmd Is Nothing Then Call cmd.Dispose()
            Call FechaConexaoCentral()
        End Try

        Incluir = Retorno

    End Function

    ''' <summary>
    ''' Example: pTipoPessoa 1 and pCodigo 25 give "SELECT ... FROM Credito WHERE [Tipo de Pessoa] =
    ''' 1 AND Codigo = 25". Localizar turns this into "SELECT Top 1 ...", reads the row, fills the
    ''' properties and closes everything. If no row is found, the properties keep their earlier
    ''' values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pTipoPessoa As Short, ByVal pCodigo As Integer) As Boolean

        Dim Retorno As Boolean = False
        Dim Condicao As String

        Condicao = " WHERE [Tipo de Pessoa] = " & pTipoPessoa
        Condicao = Condicao & " AND Codigo = " & pCodigo

        gSQL = PreparaSQL(Condicao, "")

        If Localizar(1, True, True, True) Then
            Retorno = True
        End If

        LocalizarCodigo = Retorno

    End Function

#End Region

#Region "Rotinas Privadas"

    ''' <summary>
    ''' Makes a new connection on every call and replaces the field. A failure is logged together
    ''' with the connection string.
    ''' </summary>
    Private Function AbreConexaoCentral() As Boolean
        ' Objetivo      : Abrir a conexao com o Banco de Dados
        ' Retorno       : True - Conexao estabelecida / False - Falhou conexao

        Dim Retorno As Boolean = False

        Try
            oleConnCentral = New OleDbConnection(gStringConexaoCentral)
            oleConnCentral.Open()
            Retorno = True
        Catch
            CriaLogRN(Me.GetType.Name & ":AbreConexaoCentral - Erro inesperado", Err.Description, gStringConexaoCentral)
        End Try

        Return Retorno

    End Function

    ''' <summary>
    ''' Precondition: drTabela must be on a row, which means Read has returned True. The column
    ''' names must match the SELECT list built in PreparaSQL.
    ''' </summary>
    Private Sub AtribuiValor()
        ' Objetivo      : Populando os atributos com os dados da tabela
        ' Parametro     : Nenhum

        TipoPessoa = drTabela.Item("Tipo de Pessoa")
        Codigo = drTabela.Item("Codigo")
        Aprovado = drTabela.Item("Aprovado")
        Prazo = drTabela.Item("Prazo")
        DiasAtraso = drTabela.Item("Dias de Atraso")
        Limite = drTabela.Item("Limite")
        Condicao = drTabela.Item("Condicao")

    End Sub

    Private Sub FechaConexaoCentral()
        ' Objetivo      : Fechar a conexao com o Banco de Dados
        ' Retorno       : Nenhum
        Try
            ' State 1 is ConnectionState.Open, so only an open connection is closed. Errors are
            ' logged, not shown.
            If oleConnCentral.State = 1 Then oleConnCentral.Close()
        Catch
            CriaLogRN(Me.GetType.Name & ":FechaConexaoCentral - Erro inesperado", Err.Description, "")
        End Try
    End Sub

    ''' <summary>
    ''' Tamanho is a Short, so gSQL must stay under 32768 characters. With pQtdRegistro 0, no TOP is
    ''' added and every matching row is returned.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, _
                               ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        ' Objetivo      : Localizar registros na tabela e antes da execucao do SQL
        '               : acrescenta no SQL a qtde de registros
        ' Parametros    : pQtdRegistro   - Qtde de registros  
        '               : pLeRegistro    - Usando ou nao o Datareader
        '               : pAtribuiValor  - Populando os atributos com o valor da tabela 
        '               : pFecha         - Fechando o datatable ao final
        ' Retorno       : True - registros localizados / False - nenhum registro localizados

        Dim Tamanho As Short
        ' The TOP insertion below keeps the first 6 characters, adds " Top n", then appends the
        ' rest from character 7. "SELECT [Tipo..." therefore becomes "SELECT Top 1 [Tipo...". This
        ' only works when gSQL starts with the word SELECT.
        Dim Retorno As Boolean = False

        ' Atribuindo o tamanho da variavel gSQL
        Tamanho = Len(gSQL)

        ' Se o usuario definiu que sera lido so um registro, tem que enviar um TOP
        ' Para ser efetuado a procura com uma TOP 1
        If pQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, (Tamanho - 6))

        Try
            If AbreConexaoCentral() Then

                cmd = New OleDbCommand(gSQL, oleConnCentral)
                drTabela = cmd.ExecuteReader()

                ' When pLeRegistro is False, the result is True as soon as the reader opens, and
                ' no row is read.
                If pLeRegistro Then
                    If drTabela.Read = True Then
                        Retorno = True
                        If pAtribuiValor Then
                            AtribuiValor()
                        End If
                    End If

                Else
                    Retorno = True
                End If

            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' When pFecha is False, the reader, command and connection stay open, and the caller
            ' must close them. LocalizarCodigo always passes True.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                If Not cmd Is Nothing Then Call cmd.Dispose()
                Call FechaConexaoCentral()
            End If
        End Try

        Localizar = Retorno

    End Function

    ''' <summary>
    ''' Trim removes the trailing space that is left when pTipoOrdem is empty. pCondicao must start
    ''' with a space or with WHERE text, as LocalizarCodigo builds it.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        ' Objetivo      : Montar o SQL da localizacao
        ' Parametros    : pCondicao  - Condicao da localizacao do registro
        '               : pTipoOrdem - Como ordenar
        ' Retorno       : SQL montado

        Dim Retorno As String

        Retorno = Trim("SELECT [Tipo de Pessoa], Codigo, Aprovado, Prazo, [Dias de Atraso], Limite, " & _
                       "Condicao " & _
                       "FROM Credito " & pCondicao & " " & pTipoOrdem)

        PreparaSQL = Retorno

    End Function

#End Region

#End Region

End Class
