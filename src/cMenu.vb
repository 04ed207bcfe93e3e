' Keeps per-user menu permission rows in the Menu table, keyed by user, type and menu, and can
' copy one user's set to another. It builds SQL in the shared gSQL and runs it on gConn, filling
' the properties from a reader through AtribuiValor. Localizar and AtualizaRecordset leave the
' reader and command open, so callers that look rows up must close them, as ExisteProgramaUsuario
' does. CriaMenuUsuario reuses Incluir for each copied row, so Incluir writes whatever
' AtribuiValor last loaded.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cMenu

    ' Campos da Tabela
    Private mUsuario As Short
    Private mTipo As String
    Private mMenu As String
    Private mDisco As String
    Private mInterno As String

    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Public Property Usuario() As Short
        Get
            Usuario = mUsuario
        End Get
        Set(ByVal value As Short)
            mUsuario = value
        End Set
    End Property

    Public Property Tipo() As String
        Get
            Tipo = mTipo
        End Get
        Set(ByVal value As String)
            mTipo = value
        End Set
    End Property

    Public Property Menu() As String
        Get
            Menu = mMenu
        End Get
        Set(ByVal value As String)
            mMenu = value
        End Set
    End Property

    Public Property Disco() As String
        Get
            Disco = mDisco
        End Get
        Set(ByVal value As String)
            mDisco = value
        End Set
    End Property

    Public Property Interno() As String
        Get
            Interno = mInterno
        End Get
        Set(ByVal value As String)
            mInterno = value
        End Set
    End Property

    ''' <summary>
    ''' Only tests whether the user has the row for this type and menu. The lookup reads one row but
    ''' never calls AtribuiValor, so the properties stay unchanged. It then closes the reader and
    ''' command that AtualizaRecordset left open.
    ''' </summary>
    Public Function ExisteProgramaUsuario(ByVal nUsuario As Short, ByVal nTipo As String, ByVal nMenu As String) As Boolean

        ExisteProgramaUsuario = False

        Dim xCondicao As String

        xCondicao = " WHERE Usuario = " & (nUsuario)
        xCondicao = xCondicao & " AND Tipo = " & PreparaTexto(nTipo)
        xCondicao = xCondicao & " AND Menu = " & PreparaTexto(nMenu)

        gSQL = PreparaSQL(xCondicao, "")
        ExisteProgramaUsuario = Localizar(1)
        If drTabela IsNot Nothing Then drTabela.Close()
        If cmd IsNot Nothing Then cmd.Dispose()

    End Function

    ''' <summary>
    ''' Writes the current properties as a new Menu row, with the values in column order and the
    ''' last one closing the list. Returns True when a row was added, otherwise False after an error
    ''' box.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False
        Try
            gSQL = "INSERT INTO Menu ( Usuario, Tipo, Menu, Disco, Interno ) VALUES ( "
            sqlNumero(1, mUsuario, ", ")
            sqlTexto(1, mTipo, ", ")
            sqlTexto(1, mMenu, ", ")
            sqlTexto(1, mDisco, ", ")
            sqlTexto(1, mInterno, " )")

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then Incluir = True

        Catch xError As Exception
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Removes one user's permission for a type and menu. Returns False when no row matched or the
    ''' command failed.
    ''' </summary>
    Public Function Excluir(ByVal nUsuario As Short, ByVal nTipo As String, ByVal nMenu As String) As Boolean

        Excluir = False
        Try
            gSQL = "DELETE FROM Menu"
            gSQL = gSQL & " WHERE Usuario = " & nUsuario
            gSQL = gSQL & " AND Tipo = " & PreparaTexto(nTipo)
            gSQL = gSQL & " AND Menu = " & PreparaTexto(nMenu)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then Excluir = True

        Catch xError As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Fills a new DataSet from the given query into a table named Menu. Returns Nothing on error,
    ''' since the function value is never assigned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim Ds As New DataSet

        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(Ds, "Menu")

            MontaDS = Ds

        Catch xError As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Replaces the new user's menu rows with copies of the existing user's. The new user's rows
    ''' are deleted first, then each source row is loaded, given the new user code and written with
    ''' Incluir. Returns True when the last copy succeeded. Returns False when the source user has
    ''' no rows, or when an insert fails, which stops the copy and leaves the rows already written.
    ''' </summary>
    Public Function CriaMenuUsuario(ByVal pCodigoUsuarioExistente As Short, _
                                    ByVal pCodigoUsuarioNovo As Short) As Boolean

        Dim xLast As String = ""
        Dim xLastTipo As String = ""
        Dim xConnection As OleDbCommand
        CriaMenuUsuario = False

        Try
            ' The delete runs before copying so no earlier rows of the new user remain beside the
            ' copies.
            gSQL = "DELETE FROM Menu"
            gSQL = gSQL & " WHERE Usuario = " & pCodigoUsuarioNovo
            xConnection = New OleDbCommand(gSQL, gConn)
            xConnection.ExecuteNonQuery()

            ' Walks the source rows one at a time in ascending Tipo and Menu order, the key of a
            ' user's rows. Each pass fetches the first row after the last one copied.
            While xLast <> "XXX FIM XXX"

                gSQL = "SELECT TOP 1 Usuario, Tipo, Menu, Disco, Interno FROM Menu"
                gSQL = gSQL & " WHERE Usuario = " & pCodigoUsuarioExistente
                ' With both keys empty, the first pass takes the user's first row. After copying
                ' type A and menu M1, the next pass wants type A with a menu after M1, or else any
                ' type after A, matching the ORDER BY.
                gSQL = gSQL & " AND (Tipo > " & PreparaTexto(xLastTipo) & " OR (Tipo = " & PreparaTexto(xLastTipo) & " AND Menu > " & PreparaTexto(xLast) & "))"
                gSQL = gSQL & " ORDER BY Tipo ASC, Menu ASC"

                xConnection.Dispose()
                xConnection = New OleDbCommand(gSQL, gConn)
                drTabela = xConnection.ExecuteReader

                If drTabela.Read Then

                    ' AtribuiValor overwrites every property from the source row, and only Usuario
                    ' is then swapped, so Incluir writes the same row under the new code.
                    AtribuiValor()
                    Me.Usuario = pCodigoUsuarioNovo
                    xLastTipo = Me.Tipo
                    xLast = Me.Menu
                    ' The reader is closed before Incluir runs its own command on gConn.
                    drTabela.Close()

                    If Incluir() Then
                        CriaMenuUsuario = True
                    Else
                        CriaMenuUsuario = False
                        ' Setting the sentinel stops the While loop after a failed insert.
                        xLast = "XXX FIM XXX"
                    End If

                Else
                    xLast = "XXX FIM XXX"
                End If

            End While

        Catch xError As Exception
            MessageBox.Show(Err.Description, "Erro: CriaMenuUsuario", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            xConnection.Dispose()
        End Try

    End Function

    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Usuario, Tipo, Menu, Disco, Interno FROM Menu " _
                            & xCondicao & " " & xTipoOrdem)

    End Function

    ''' <summary>
    ''' Same TOP splice as the fuel class: with 1, "SELECT Usuario, ..." becomes "SELECT TOP 1
    ''' Usuario, ...". It runs gSQL and reads the first row, but copies nothing into the properties
    ''' and closes nothing, leaving the reader and command in drTabela and cmd for the caller. An
    ''' exception shows a box and returns False.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean

        AtualizaRecordset = False

        Dim xLen As Short
        xLen = Len(gSQL)

        If xQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " TOP " & (xQtdRegistro) & Mid(gSQL, 7, xLen - 6)

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If drTabela.Read() Then AtualizaRecordset = True
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Disco is the only column checked for NULL, which becomes an empty string. The other columns
    ''' must be non-null or the conversion fails.
    ''' </summary>
    Private Sub AtribuiValor()
        Usuario = drTabela.Item("Usuario")
        Tipo = drTabela.Item("Tipo")
        Menu = drTabela.Item("Menu")
        If IsDBNull(drTabela.Item("Disco")) Then
            Disco = ""
        Else
            Disco = drTabela.Item("Disco")
        End If
        Interno = drTabela.Item("Interno")
    End Sub

    ''' <summary>
    ''' Passes straight through to AtualizaRecordset, so the same open reader is left behind.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short) As Boolean

        Localizar = False

        If AtualizaRecordset(xQtdRegistro) Then
            Localizar = True
        End If

    End Function

End Class
