Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Holds one Configuracao_Pesquisa row, looked up by Programa, in four properties, and moves it to
''' and from the database through the shared gConn and gSQL. LocalizarPrograma sets gSQL with
''' PreparaSQL. Localizar then runs it through AtualizaDataReader with TOP 1, copies the row into
''' the fields and closes the reader. Atualiza saves the fields by updating the row for a given
''' Programa, or inserting one when nothing was updated. Errors are shown in a message box and
''' reported as False.
''' </summary>
Public Class cConfiguracaoPesquisa

    Private mPrograma As String
    Private mCampo As String
    Private mOperador As String
    Private mCondicao As String

    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

#Region "Propriedades"
    Public Property Programa() As String
        Get
            Programa = mPrograma
        End Get
        Set(ByVal Value As String)
            mPrograma = Value
        End Set
    End Property

    Public Property Campo() As String
        Get
            Campo = mCampo
        End Get
        Set(ByVal Value As String)
            mCampo = Value
        End Set
    End Property

    Public Property Operador() As String
        Get
            Operador = mOperador
        End Get
        Set(ByVal Value As String)
            mOperador = Value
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

#Region "Localizar Registro"
    ''' <summary>
    ''' Returns True and loads the fields when a row exists for nPrograma; otherwise the fields keep
    ''' their previous values.
    ''' </summary>
    Public Function LocalizarPrograma(ByVal nPrograma As String) As Boolean

        Dim xWhere As String

        LocalizarPrograma = False
        xWhere = " WHERE Programa = " & PreparaTexto(nPrograma)

        gSQL = PreparaSQL(xWhere, "")
        LocalizarPrograma = Localizar()
    End Function
#End Region

#Region "Atualiza"
    ''' <summary>
    ''' Saves or creates: nPrograma picks the existing row, which may be renamed to mPrograma. If
    ''' the UPDATE affects no row, the same field values are inserted instead. Returns True when
    ''' either statement affected a row.
    ''' </summary>
    Public Function Atualiza(ByVal nPrograma As String) As Boolean

        Atualiza = False
        Try
            gSQL = "UPDATE Configuracao_Pesquisa SET "
            sqlTexto(2, "Programa = ", mPrograma)
            sqlTexto(2, ", Campo = ", mCampo)
            sqlTexto(2, ", Operador = ", mOperador)
            sqlTexto(2, ", Condicao = ", mCondicao)

            gSQL = gSQL & " WHERE Programa = " & PreparaTexto(nPrograma)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Atualiza = True
            Else
                ' Reached only when no row had Programa equal to nPrograma; the new row takes
                ' mPrograma, not nPrograma, as its key.
                gSQL = "INSERT INTO Configuracao_Pesquisa ( Programa, Campo, Operador, Condicao ) VALUES ( "

                sqlTexto(1, mPrograma, ", ")
                sqlTexto(1, mCampo, ", ")
                sqlTexto(1, mOperador, ", ")
                sqlTexto(1, mCondicao, " )")
                cmd = New OleDbCommand(gSQL, gConn)
                If cmd.ExecuteNonQuery() > 0 Then
                    Atualiza = True
                End If
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Atualiza", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
#End Region

#Region "MontaDS"
    ''' <summary>
    ''' Fills a new DataSet from the caller's query under the table name Configuracao_Pesquisa; on
    ''' failure it shows the message and returns Nothing, since the result is never assigned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim vDataSet As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(vDataSet, "Configuracao_Pesquisa")

            MontaDS = vDataSet

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Selects the four columns; xCondicao carries the WHERE clause and xTipoOrdem any ORDER BY,
    ''' and Trim removes the trailing space when the order is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        PreparaSQL = Trim("SELECT Programa, Campo, Operador, Condicao FROM Configuracao_Pesquisa " & xCondicao & " " & xTipoOrdem)
    End Function

    ''' <summary>
    ''' Inserts TOP n after the six-character SELECT, as in "SELECT TOP 1 Programa, ...", runs gSQL
    ''' and moves to the first row. The reader stays open, so the caller must close drTabela and
    ''' dispose cmd afterwards, as Localizar does.
    ''' </summary>
    Private Function AtualizaDataReader(ByVal xQtdRegistro As Short) As Boolean
        AtualizaDataReader = False
        Dim xTam As Short

        xTam = Len(gSQL)
        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, xTam - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If drTabela.Read() Then
                AtualizaDataReader = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaDataReader", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region

#Region "Métodos Privados"
    Private Sub AtribuiValor()
        Programa = drTabela("Programa")
        Campo = drTabela("Campo")
        Operador = drTabela("Operador")
        Condicao = drTabela("Condicao")
    End Sub

    ''' <summary>
    ''' Reads at most one row and copies it into the properties only when one was found. It then
    ''' closes the reader and disposes the command whether or not a row came back.
    ''' </summary>
    Private Function Localizar() As Boolean
        Localizar = False

        If AtualizaDataReader(1) Then
            Localizar = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function
#End Region
End Class
