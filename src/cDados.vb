Imports System
Imports System.Drawing
Imports System.Security
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports CadastroDLL.FuncoesDiversas

''' <summary>
''' Data access for the Dados table, keyed by Codigo. All commands run on the shared gConn, which
''' this class never opens or closes itself.
''' </summary>
Public Class cDados

    ' Objetos para uso com acesso a dados
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

#Region "Variaveis de classe"
    Private mCodigo As Short
    Private mEmpresa As Short
    Private mContaBancaria As String
    Private mEmpresa2 As Short
#End Region

#Region "Propriedades da classe"

    Public Property Codigo() As Short
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property ContaBancaria() As String
        Get
            ContaBancaria = mContaBancaria
        End Get
        Set(ByVal Value As String)
            mContaBancaria = Value
        End Set
    End Property

    Public Property Empresa2() As Short
        Get
            Empresa2 = mEmpresa2
        End Get
        Set(ByVal Value As Short)
            mEmpresa2 = Value
        End Set
    End Property

#End Region

#Region "Rotinas da classe"

#Region "Rotinas Básicas"

    ''' <summary>
    ''' Reads at most one row. AtribuiValor runs only when a row was read; otherwise False is
    ''' returned and the fields keep their previous values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal nCodigo As Short) As Boolean

        Dim Retorno As Boolean = False
        Dim Condicao As String

        Condicao = " WHERE Codigo = " & nCodigo

        gSQL = PreparaSQL(Condicao, "")

        If Localizar(1) Then
            Retorno = True
            AtribuiValor()
        End If

        ' AtualizaRecordset leaves the reader open so that AtribuiValor can read the current row.
        ' It is closed here once the values are copied.
        If drTabela IsNot Nothing Then drTabela.Close()
        Call cmd.Dispose()

        LocalizarCodigo = Retorno

    End Function

    Public Function Incluir() As Boolean

        Dim Retorno As Boolean = False

        Try

            ' The ? is the third value and stands for [Conta Bancaria]. OleDb binds by position,
            ' so the parameter name plays no part in matching. A Nothing account is stored as an
            ' empty string.
            gSQL = "INSERT INTO Dados ( Codigo, Empresa, [Conta Bancaria], [Empresa 2] ) VALUES ( "
            sqlNumero(1, CStr(mCodigo), ", ")
            sqlNumero(1, CStr(mEmpresa), ", ")
            gSQL = gSQL & "?, "
            sqlNumero(1, CStr(mEmpresa2), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            cmd.Parameters.AddWithValue("@ContaBancaria", If(mContaBancaria, String.Empty))
            If cmd.ExecuteNonQuery > 0 Then Retorno = True

        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Call cmd.Dispose()
        End Try

        Incluir = Retorno

    End Function

    ''' <summary>
    ''' The SET list writes mCodigo too, so the row's Codigo changes when it differs from nCodigo.
    ''' Returns False when no row has Codigo equal to nCodigo, or on error.
    ''' </summary>
    Public Function Alterar(ByVal nCodigo As Short) As Boolean

        Dim Retorno As Boolean = False

        Try

            gSQL = "UPDATE Dados SET "
            sqlNumero(2, "Codigo = ", CStr(mCodigo))
            sqlNumero(2, ", Empresa = ", CStr(mEmpresa))
            gSQL = gSQL & ", [Conta Bancaria] = ?"
            sqlNumero(2, ", [Empresa 2] = ", CStr(mEmpresa2))
            gSQL = gSQL & " WHERE Codigo = " & nCodigo

            cmd = New OleDbCommand(gSQL, gConn)
            cmd.Parameters.AddWithValue("@ContaBancaria", If(mContaBancaria, String.Empty))
            If cmd.ExecuteNonQuery > 0 Then Retorno = True

        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Call cmd.Dispose()
        End Try

        Alterar = Retorno

    End Function

#End Region

#Region "Rotinas Privadas"

    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        ' Objetivo      : Montar o SQL da localizacao
        ' Parametros    : xCondicao  - Condicao da localizacao do registro
        '               : xTipoOrdem - Como ordenar
        ' Retorno       : SQL montado
        Dim Retorno As String

        ' Trim removes the trailing space when xTipoOrdem is empty, keeping "SELECT" at the start
        ' for the TOP insertion.
        Retorno = Trim("SELECT Codigo, Empresa, [Conta Bancaria], [Empresa 2] FROM Dados " & xCondicao & " " & xTipoOrdem)

        PreparaSQL = Retorno
    End Function

    ''' <summary>
    ''' Inserts TOP n after the leading "SELECT". Example: xQtdRegistro 1 gives "SELECT TOP 1
    ''' Codigo, Empresa, ...". The reader is left open on the current row, and the caller must close
    ''' it.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        ' Objetivo      : Localizar registros na tabela e antes da execucao do SQL
        '               : acrescenta no SQL a qtde de registros
        ' Parametros    : xQtdRegistro   - Qtde de registros  
        ' Retorno       : True - registros localizados / False - nenhum registro localizados

        Dim Tamanho As Short
        Dim Retorno As Boolean = False

        ' Atribuindo o tamanho na variavel gSQL
        Tamanho = Len(gSQL)

        ' Se o usuario definiu que sera lido so um registro, tem que enviar um TOP
        ' Para ser efetuado a procura com uma TOP 1
        If xQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, (Tamanho - 6))

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If drTabela.Read = True Then
                Retorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        AtualizaRecordset = Retorno

    End Function

    ''' <summary>
    ''' Column names must match those selected in PreparaSQL. Each value is converted implicitly to
    ''' the property's type.
    ''' </summary>
    Private Sub AtribuiValor()
        ' Objetivo      : Populando os atributos com os dados da tabela
        ' Parametro     : Nenhum

        Codigo = drTabela.Item("Codigo")
        Empresa = drTabela.Item("Empresa")
        ContaBancaria = drTabela.Item("Conta Bancaria")
        Empresa2 = drTabela.Item("Empresa 2")

    End Sub

    Private Function Localizar(ByVal xQtdRegistro As Short) As Boolean
        ' Objetivo      : Verifica existencia de registros na tabela
        ' Parametros    : xQtdRegistro - quantidade de registro que sera aberto
        ' Retorno       : True - registros existe / False - nenhum registro retornado 

        Dim Retorno As Boolean = False

        If AtualizaRecordset(xQtdRegistro) Then
            Retorno = True
        End If

        Localizar = Retorno

    End Function

#End Region

#End Region

End Class
