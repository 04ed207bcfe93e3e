' Keeps one credit row of the Credito table, keyed by person type and code, in private fields
' exposed as properties, and moves it to and from the database over the shared connection gConn.
' Writes assemble their statement in the shared gSQL string. The helper calls add the numeric,
' boolean and value columns, and Condicao goes in as an OleDb parameter. LocalizarCodigo builds a
' SELECT with PreparaSQL, then Localizar adds a Top clause, runs it and, through AtribuiValor,
' copies the first row into the properties. Each method reports success as a Boolean and shows a
' message box instead of raising errors.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.data
Imports System.Data.OleDb

Public Class cCredito

    Private mTipoPessoa As Short 'local copy
    Private mCodigo As Integer 'local copy
    Private mAprovado As Boolean
    Private mPrazo As Short 'local copy
    Private mDiasAtraso As Short 'local copy
    Private mLimite As Decimal 'local copy
    Private mCondicao As String 'local copy
    ''' <summary>
    ''' drTabela is set by Localizar and read by AtribuiValor, so it must still be open when
    ''' AtribuiValor runs.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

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

    ''' <summary>
    ''' Updates the row found by the key passed in and writes the current field values, so a row can
    ''' be moved to a new person type or code by setting the properties and passing the old key.
    ''' Returns True when at least one row changed, and False when none matched or an error was
    ''' shown.
    ''' </summary>
    Public Function Alterar(ByVal pTipoPessoa As Short, ByVal pCodigo As Integer) As Boolean

        Dim lAlterou As Boolean = False

        Try
            gSQL = "UPDATE Credito SET "
            sqlNumero(2, "[Tipo de Pessoa] = ", CStr(mTipoPessoa))
            sqlNumero(2, ", Codigo = ", CStr(mCodigo))
            sqlBoolean(2, ", Aprovado = ", CStr(mAprovado))
            sqlNumero(2, ", Prazo = ", CStr(mPrazo))
            sqlNumero(2, ", [Dias de Atraso] = ", CStr(mDiasAtraso))
            sqlValor(2, ", Limite = ", CStr(mLimite))
            ' The ? placeholder is filled by the single parameter added below. OleDb binds by
            ' position, so this must stay the only placeholder.
            gSQL = gSQL & ", Condicao = ?"
            gSQL = gSQL & " WHERE [Tipo de Pessoa] = " & CStr(pTipoPessoa)
            gSQL = gSQL & " AND Codigo = " & CStr(pCodigo)
            cmd = New OleDbCommand(gSQL, gConn)
            ' ValorCondicao turns Nothing into an empty string.
            cmd.Parameters.Add("@Condicao", OleDbType.VarWChar).Value = ValorCondicao()
            ' ExecuteNonQuery returns the number of rows affected, so zero leaves the result
            ' False.
            If cmd.ExecuteNonQuery() > 0 Then
                lAlterou = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return lAlterou

    End Function

    ''' <summary>
    ''' Deletes by the key given as arguments and ignores the properties. Returns True only when a
    ''' row was removed.
    ''' </summary>
    Public Function Excluir(ByVal pTipoPessoa As Short, ByVal pCodigo As Integer) As Boolean

        Dim lExcluiu As Boolean = False

        Try
            gSQL = "DELETE FROM Credito"
            gSQL = gSQL & " WHERE [Tipo de Pessoa] = " & CStr(pTipoPessoa)
            gSQL = gSQL & " AND Codigo = " & CStr(pCodigo)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                lExcluiu = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return lExcluiu

    End Function

    ''' <summary>
    ''' Inserts the current field values as a new row. The third argument of each helper call is the
    ''' separator that follows the value, so the call order must match the column list above.
    ''' </summary>
    Public Function Incluir() As Boolean

        Dim lIncluiu As Boolean = False

        Try
            gSQL = "INSERT INTO Credito ( " & _
                    "[Tipo de Pessoa], " & _
                    "Codigo, " & _
                    "Aprovado, " & _
                    "Prazo, " & _
                    "[Dias de Atraso], "
            gSQL = gSQL & "Limite, " & _
                    "Condicao " & _
                    ") VALUES ( "
            sqlNumero(1, CStr(mTipoPessoa), ", ")
            sqlNumero(1, CStr(mCodigo), ", ")
            sqlBoolean(1, CStr(mAprovado), ", ")
            sqlNumero(1, CStr(mPrazo), ", ")
            sqlNumero(1, CStr(mDiasAtraso), ", ")
            sqlValor(1, CStr(mLimite), ", ")
            ' Condicao is the last column, so its placeholder also closes the VALUES list.
            gSQL = gSQL & "? )"
            cmd = New OleDbCommand(gSQL, gConn)
            cmd.Parameters.Add("@Condicao", OleDbType.VarWChar).Value = ValorCondicao()
            If cmd.ExecuteNonQuery() > 0 Then
                lIncluiu = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return lIncluiu

    End Function

    ''' <summary>
    ''' Looks up one row by key and, when found, loads it into the properties. The True flags ask
    ''' Localizar to read the first row, copy it and close the reader. When nothing matches, the
    ''' properties keep their previous values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pTipoPessoa As Short, ByVal pCodigo As Integer) As Boolean

        Dim lLocalizou As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE [Tipo de Pessoa] = " & CStr(pTipoPessoa)
        vCondicao = vCondicao & " AND Codigo = " & CStr(pCodigo)

        gSQL = PreparaSQL(vCondicao, "")

        If Localizar(1, True, True, True) Then
            lLocalizou = True
        End If

        Return lLocalizou

    End Function

    ''' <summary>
    ''' Fills a new DataSet table named Credito from any SQL the caller passes, independent of the
    ''' loaded row. On error a message is shown and the result is Nothing, because MontaDS is
    ''' assigned only after Fill succeeds.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim dsDados As New DataSet
        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsDados, "Credito")

            MontaDS = dsDados

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Nothing is sent as an empty string, as cCreditoNFe does, so AtribuiValor can read the row
    ''' back. Any other string is sent as it is.
    ''' </summary>
    Private Function ValorCondicao() As Object

        If mCondicao Is Nothing Then
            Return String.Empty
        End If

        Return mCondicao

    End Function

    Private Sub AtribuiValor()

        ' Each column is converted to its property type.
        TipoPessoa = drTabela("Tipo de Pessoa")
        Codigo = drTabela("Codigo")
        Aprovado = drTabela("Aprovado")
        Prazo = drTabela("Prazo")
        DiasAtraso = drTabela("Dias de Atraso")
        Limite = drTabela("Limite")
        Condicao = drTabela("Condicao")

    End Sub

    ''' <summary>
    ''' A pQtdRegistro above zero limits the rows with Top. pLeRegistro reads the first row,
    ''' pAtribuiValor copies it into the properties, and pFecha closes the reader and command
    ''' afterwards; with pFecha False both stay open in drTabela and cmd. Without pLeRegistro the
    ''' result is True as soon as the query runs.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Dim lLocalizou As Boolean = False
        Dim vTamSQL As Short

        vTamSQL = VB.Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Splits after the first six characters, which assumes gSQL starts with SELECT. For
            ' example, SELECT [Tipo de Pessoa], ... becomes SELECT Top 1 [Tipo de Pessoa], ...,
            ' because Mid from position 7 keeps the space that followed SELECT.
            gSQL = VB.Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & VB.Mid(gSQL, 7, vTamSQL - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If pLeRegistro Then
                If drTabela.Read() Then
                    lLocalizou = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                lLocalizou = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

        Return lLocalizou

    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        Dim vSql As String

        vSql = "SELECT [Tipo de Pessoa], " & _
                        "Codigo, " & _
                        "Aprovado, " & _
                        "Prazo, " & _
                        "[Dias de Atraso], " & _
                        "Limite, " & _
                        "Condicao " & _
                         "FROM Credito " & _
                         pCondicao & " " & _
                         pTipoOrdem

        ' Trim drops the trailing space left when pTipoOrdem is empty, as in LocalizarCodigo.
        PreparaSQL = Trim(vSql)

    End Function

End Class
