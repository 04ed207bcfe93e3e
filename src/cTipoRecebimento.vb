Option Strict Off
Option Explicit On

Public Class cTipoRecebimento

    ''' <summary>
    ''' Codigo and Nome hold the current record. The Localizar functions overwrite them after a
    ''' successful read, and the previous and next searches start from mCodigo.
    ''' </summary>
    Private mCodigo As Short
    Private mNome As String
    ''' <summary>
    ''' daTabela, drTabela and cmd are class fields reused by every call. Each method replaces
    ''' whatever object the previous call left there instead of using its own local.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand

#Region "[PROPERTIES]"

    Public Property Codigo() As Short
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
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

#End Region

#Region "[FUNCTIONS]"

    ''' <summary>
    ''' The SET list is built from the Codigo and Nome properties, while the WHERE clause uses
    ''' pCodigo. This lets the stored key differ from the new one. The result is True only when at
    ''' least one row was affected. A missing key returns False silently, and a database error shows
    ''' a message box and also returns False.
    ''' </summary>
    Function Alterar(ByVal pCodigo As Short) As Boolean
        Alterar = False

        Try
            gSQL = "UPDATE TipoRecebimento SET "

            Call sqlNumero(2, "Codigo = ", mCodigo)
            Call sqlTexto(2, ", Nome = ", mNome)

            gSQL = gSQL & " WHERE Codigo = " & pCodigo

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If

        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The result is True only if a row with that key was removed. An unknown key gives False with
    ''' no message, and a database error gives False after a message box.
    ''' </summary>
    Function Excluir(ByVal pCodigo As Short) As Boolean
        Excluir = False

        Try
            gSQL = "DELETE FROM TipoRecebimento"
            gSQL = gSQL & " WHERE Codigo = " & pCodigo

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If

        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current Codigo and Nome properties. Any failure raised while building or running
    ''' the statement is caught, reported in a message box and returned as False.
    ''' </summary>
    Function Incluir() As Boolean
        Incluir = False

        Try
            gSQL = "INSERT INTO TipoRecebimento ( Codigo, Nome ) VALUES ( "

            Call sqlNumero(1, mCodigo, ", ")
            Call sqlTexto(1, mNome, " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If

        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Steps back from the current key. With keys 3, 5 and 9 and Codigo 5, the descending order
    ''' plus the Top 1 added by Localizar yields 3. At the lowest key no row matches, so the result
    ''' is False and the properties keep their values.
    ''' </summary>
    Function LocalizarAnterior() As Boolean
        Dim vCondicao As String

        LocalizarAnterior = False

        vCondicao = " WHERE Codigo < " & mCodigo
        gSQL = PreparaSQL(vCondicao, "ORDER BY Codigo DESC")

        If (Localizar(1, True, True, True)) Then
            LocalizarAnterior = True
        End If
    End Function

    Function LocalizarCodigo(ByVal pCodigo As Short) As Boolean
        Dim vCondicao As String

        LocalizarCodigo = False

        vCondicao = " WHERE Codigo = " & pCodigo
        gSQL = PreparaSQL(vCondicao, "")

        If (Localizar(1, True, True, True)) Then
            LocalizarCodigo = True
        End If
    End Function

    ''' <summary>
    ''' Matches the name exactly. If several rows share it, there is no ORDER BY to decide which
    ''' single row is taken.
    ''' </summary>
    Function LocalizarNome(ByVal pNome As String) As Boolean
        LocalizarNome = False

        gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(pNome), "")

        If (Localizar(1, True, True, True)) Then
            LocalizarNome = True
        End If
    End Function

    ''' <summary>
    ''' Ascending order with Top 1 returns the lowest key. An empty table gives False.
    ''' </summary>
    Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False

        gSQL = PreparaSQL("", "ORDER BY Codigo ASC")

        If (Localizar(1, True, True, True)) Then
            LocalizarPrimeiro = True
        End If
    End Function

    Function LocalizarProximo() As Boolean
        Dim vCondicao As String

        LocalizarProximo = False

        vCondicao = " WHERE Codigo > " & mCodigo
        gSQL = PreparaSQL(vCondicao, "ORDER BY Codigo ASC")

        If (Localizar(1, True, True, True)) Then
            LocalizarProximo = True
        End If
    End Function

    Function LocalizarUltimo() As Boolean
        LocalizarUltimo = False

        gSQL = PreparaSQL("", "ORDER BY Codigo DESC")

        If (Localizar(1, True, True, True)) Then
            LocalizarUltimo = True
        End If
    End Function

    ''' <summary>
    ''' Runs SQL supplied by the caller into a new DataSet table named TipoRecebimento. On failure
    ''' the message box appears and the function returns Nothing, because its result is never
    ''' assigned.
    ''' </summary>
    Function MontaDS(ByVal pSQL As String) As DataSet
        Dim vDS As New DataSet

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(vDS, "TipoRecebimento")
            MontaDS = vDS
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region

#Region "[METHODS]"

    ''' <summary>
    ''' Runs only after a successful Read. The column values convert implicitly into the property
    ''' types because Option Strict is off.
    ''' </summary>
    Private Sub AtribuiValor()
        Codigo = drTabela.Item("Codigo")
        Nome = drTabela.Item("Nome")
    End Sub

    ''' <summary>
    ''' Every caller here passes 1, True, True, True. So one row is fetched, copied into the
    ''' properties, and the reader is closed before returning.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, _
                              ByVal pLeRegistro As Boolean, _
                              ByVal pAtribuiValor As Boolean, _
                              ByVal pFecha As Boolean) As Boolean
        Dim vTam As Short

        Localizar = False
        vTam = Len(gSQL)

        ' Splices " Top n" in after the first six characters, which relies on gSQL starting with
        ' SELECT as PreparaSQL produces. For example, "SELECT Codigo, Nome ..." becomes "SELECT
        ' Top 1 Codigo, Nome ...".
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, vTam - 6)
        End If

        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If pLeRegistro = True Then
                ' When no row comes back, the result stays False and the properties are left
                ' untouched.
                If drTabela.Read() Then
                    Localizar = True
                    If pAtribuiValor Then
                        Call AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' With pFecha False, the reader would stay open for the caller to use and close.
            If pFecha = True Then
                If drTabela IsNot Nothing Then
                    drTabela.Close()
                End If
                cmd.Dispose()
            End If
        End Try
    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, _
                                ByVal pTipoOrdem As String) As String
        ' Trim strips only the ends, which removes the trailing blank when the order clause is
        ' empty. Inner double spaces remain and do not affect the SQL.
        PreparaSQL = Trim("SELECT Codigo, Nome FROM TipoRecebimento " & pCondicao & " " & pTipoOrdem)
    End Function

#End Region

End Class
