Imports System.Windows.Forms

''' <summary>
''' Holds one row of the Ecf table and moves it to and from the database the same way as
''' cDependente, except that its lookup routine takes flags controlling how much of the read it
''' performs.
''' </summary>
Public Class cEcf

    Private mEmpresa As Short
    Private mCodigo As Short
    Private mNumeroSerie As String
    Private mIlha As Short
    Private mIPPdv As String
    Private mModelo As String

    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Reader left by Localizar. With pFecha False it would stay open for the caller, but every
    ''' lookup in this class passes True.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand

    Public Property Empresa() As Short
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    Public Property Codigo() As Short
        Get
            Return mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property
    Public Property NumeroSerie() As String
        Get
            Return mNumeroSerie
        End Get
        Set(ByVal Value As String)
            mNumeroSerie = Value
        End Set
    End Property
    Public Property Ilha() As Short
        Get
            Return mIlha
        End Get
        Set(ByVal Value As Short)
            mIlha = Value
        End Set
    End Property
    Public Property IPPdv() As String
        Get
            Return mIPPdv
        End Get
        Set(ByVal Value As String)
            mIPPdv = Value
        End Set
    End Property
    Public Property Modelo() As String
        Get
            Return mModelo
        End Get
        Set(ByVal Value As String)
            mModelo = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes every field, Empresa and Codigo included, to the row identified by pEmpresa and
    ''' pCodigo, so a record can get a new key by setting the fields and passing the old key. Errors
    ''' show a fixed message without details and return False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean

        Alterar = False

        Try
            gSQL = "UPDATE Ecf SET "
            sqlNumero(2, "Empresa = ", mEmpresa.ToString())
            sqlNumero(2, ", Codigo = ", mCodigo.ToString())
            sqlTexto(2, ", [Numero de Serie] = ", mNumeroSerie)
            sqlNumero(2, ", Ilha = ", mIlha.ToString())
            sqlTexto(2, ", [IP do Pdv] = ", mIPPdv)
            sqlTexto(2, ", Modelo = ", mModelo)
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND Codigo = " & CStr(pCodigo)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            End If

        Catch ex As Exception
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The Nothing check lets Finally run when no command has yet been created on this
            ' instance.
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Deletes the row with the given key; it returns True only when a row was actually removed.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
        Excluir = False

        Try
            gSQL = "DELETE FROM Ecf"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND Codigo = " & CStr(pCodigo)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Excluir = True
            End If

        Catch ex As Exception
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Mode 1 calls follow the column list order. IPPdv and Modelo are read through their
    ''' properties, which return the same fields.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try
            gSQL = "INSERT INTO Ecf ( Empresa, Codigo, [Numero de Serie], Ilha, [IP do Pdv], "
            gSQL = gSQL & "Modelo ) VALUES ( "
            sqlNumero(1, mEmpresa.ToString(), ", ")
            sqlNumero(1, mCodigo.ToString(), ", ")
            sqlTexto(1, mNumeroSerie, ", ")
            sqlNumero(1, mIlha.ToString(), ", ")
            sqlTexto(1, IPPdv, ", ")
            sqlTexto(1, Modelo, " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True
            End If

        Catch ex As Exception
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Exact lookup by company and code. Each lookup in this class calls Localizar with TOP 1 and
    ''' all three flags set, so the row is read, copied into the fields, and the reader is closed.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, _
                                    ByVal pCodigo As Short) As Boolean
        Dim xCondicao As String

        LocalizarCodigo = False

        xCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        xCondicao = xCondicao & "   AND Codigo = " & CStr(pCodigo)

        gSQL = PreparaSQL(xCondicao, "")

        LocalizarCodigo = Localizar(1, True, True, True)

    End Function
    ''' <summary>
    ''' The IP goes through PreparaTexto before the comparison. With several matches the database
    ''' picks which one is loaded, since no order is given.
    ''' </summary>
    Public Function LocalizarIpPdv(ByVal pEmpresa As Short, _
                                   ByVal pIpPdv As String) As Boolean
        Dim xCondicao As String

        LocalizarIpPdv = False

        xCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        xCondicao = xCondicao & "  AND [IP do Pdv] = " & PreparaTexto(pIpPdv)

        gSQL = PreparaSQL(xCondicao, "")

        LocalizarIpPdv = Localizar(1, True, True, True)

    End Function
    ''' <summary>
    ''' Same pattern as LocalizarIpPdv, matching on the serial number instead.
    ''' </summary>
    Public Function LocalizarNumeroSerie(ByVal pEmpresa As Short, _
                                         ByVal pNumeroSerie As String) As Boolean
        Dim xCondicao As String

        LocalizarNumeroSerie = False

        xCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        xCondicao = xCondicao & "  AND [Numero de Serie] = " & PreparaTexto(pNumeroSerie)

        gSQL = PreparaSQL(xCondicao, "")

        LocalizarNumeroSerie = Localizar(1, True, True, True)

    End Function
    ''' <summary>
    ''' Fills a table named "Ecf" from the caller's query; after showing an error it returns
    ''' Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim dsDados As New DataSet

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsDados, "Ecf")
            Return dsDados
        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Copies the reader row into the properties while xLocal records the step, so the log names
    ''' the failing column; for example, xLocal=4 means Ilha failed. Fields set before the failure
    ''' keep their new values and later ones keep their old values. The error is logged rather than
    ''' raised, so Localizar still returns True.
    ''' </summary>
    Private Sub AtribuiValor()
        Dim xLocal As Short

        Try
            xLocal = 1
            Me.Empresa = drTabela.Item("Empresa")
            xLocal = 2
            Me.Codigo = drTabela.Item("Codigo")
            xLocal = 3
            Me.NumeroSerie = drTabela.Item("Numero de Serie")
            xLocal = 4
            Me.Ilha = drTabela.Item("Ilha")
            xLocal = 5
            Me.IPPdv = drTabela.Item("IP do Pdv")
            xLocal = 6
            Me.Modelo = CStr(drTabela.Item("Modelo"))

        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & CStr(xLocal))

        End Try


    End Sub
    ''' <summary>
    ''' A pQtdRegistro above zero adds TOP n after "SELECT", giving "SELECT Top 1 Empresa, ...".
    ''' With pLeRegistro False it returns True as soon as the query runs, without reading.
    ''' pAtribuiValor controls copying into the fields, and pFecha closes the reader and disposes
    ''' the command.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, _
                               ByVal pLeRegistro As Boolean, _
                               ByVal pAtribuiValor As Boolean, _
                               ByVal pFecha As Boolean) As Boolean
        Dim xLen As Short

        Localizar = False
        xLen = Len(gSQL)

        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, xLen - 6)
        End If

        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If pLeRegistro Then
                If drTabela.Read() Then
                    Localizar = True
                    If pAtribuiValor Then
                        Call AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If


        Catch ex As Exception
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Exit Function still runs the Finally block, so the reader and command are released
            ' on error too.
            Exit Function
        Finally
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Same construction as the cDependente version: a fixed column list, with Trim dropping the
    ''' trailing space when pTipoOrdem is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, _
                                ByVal pTipoOrdem As String) As String
        Dim xStr As String

        xStr = Trim("SELECT " _
                    & "Empresa, " _
                    & "Codigo, " _
                    & "[Numero de Serie], " _
                    & "Ilha, " _
                    & "[IP do Pdv], " _
                    & "Modelo " _
                    & "FROM Ecf " _
                    & pCondicao & " " _
                    & pTipoOrdem)
        Return xStr
    End Function

End Class
