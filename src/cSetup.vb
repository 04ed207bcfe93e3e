' Stores and reads Setup rows, each a Codigo with a Tipo de Formulario value, over the shared
' gConn connection, building every statement in the shared gSQL string. A lookup runs
' LocalizarCodigo, then Localizar, then AtualizaRecordset, which opens drTabela on the first row.
' AtribuiValor then copies that row into the properties, and Localizar closes the reader and
' disposes the command. Database errors are shown to the user in a message box instead of being
' logged.
Imports System.Windows.Forms

Public Class cSetup

    Private mCodigo As Short
    Private mTipoFormulario As Short

    Private daTabela As OleDb.OleDbDataAdapter
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand

    Public Property Codigo() As Short
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property

    Public Property TipoFormulario() As Short
        Get
            TipoFormulario = mTipoFormulario
        End Get
        Set(ByVal Value As Short)
            mTipoFormulario = Value
        End Set
    End Property

    Public Function LocalizarCodigo(ByVal nCodigo As Short) As Boolean

        LocalizarCodigo = False

        gSQL = PreparaSQL("WHERE Codigo = " & CStr(nCodigo))

        LocalizarCodigo = Localizar(1)

    End Function

    ''' <summary>
    ''' Inserts a row from the Codigo and TipoFormulario properties and returns True only if a row
    ''' was added.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try

            gSQL = "INSERT INTO Setup " & _
                "( Codigo, [Tipo de Formulario] ) " & _
                "VALUES ( "
            Call sqlNumero(1, CStr(mCodigo), ", ")
            Call sqlNumero(1, CStr(mTipoFormulario), " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Changes only the Tipo de Formulario of the row whose Codigo is nCodigo, taking the new value
    ''' from the TipoFormulario property. If no row is updated it returns False without showing a
    ''' message.
    ''' </summary>
    Public Function Alterar(ByVal nCodigo As Short) As Boolean

        Alterar = False

        Try

            gSQL = "UPDATE Setup SET "
            Call sqlNumero(2, "[Tipo de Formulario] = ", CStr(mTipoFormulario))

            gSQL = gSQL + " WHERE Codigo = " & CStr(nCodigo)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then Alterar = True

        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns True only if a row with this Codigo was deleted; a missing row gives False with no
    ''' message.
    ''' </summary>
    Public Function Excluir(ByVal nCodigo As Short) As Boolean

        Excluir = False

        Try

            gSQL = "DELETE FROM Setup"
            gSQL = gSQL & " WHERE Codigo = " & CStr(nCodigo)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then Excluir = True

        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Trim removes the trailing space left when no order clause is given.
    ''' </summary>
    Private Function PreparaSQL _
            (ByVal xCondicao As String, _
             Optional ByVal xTipoOrdem As String = "") As String

        PreparaSQL = _
            Trim("SELECT Codigo, [Tipo de Formulario]" & _
                 " FROM Setup " & xCondicao & " " & xTipoOrdem)


    End Function

    ''' <summary>
    ''' Opens drTabela on gSQL, inserting " TOP n" after the leading SELECT when n &gt; 0, and
    ''' returns True only if a first row was read. The reader is left open for AtribuiValor, so
    ''' Localizar must close it.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean

        AtualizaRecordset = False

        Dim pTamanhoSQL As Short

        pTamanhoSQL = CShort(Len(gSQL))

        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, pTamanhoSQL - 6)
        End If

        Try

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If drTabela.Read Then
                AtualizaRecordset = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    Private Sub AtribuiValor()

        Codigo = CShort(drTabela("Codigo"))
        TipoFormulario = CShort(drTabela("Tipo de Formulario"))

    End Sub

    ''' <summary>
    ''' Closes the reader and disposes cmd whether or not a row was found. When the lookup fails,
    ''' the properties keep their old values.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short) As Boolean

        Localizar = False

        If Me.AtualizaRecordset(xQtdRegistro) Then
            Localizar = True
            Call Me.AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

End Class
