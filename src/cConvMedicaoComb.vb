' Holds one fuel measurement conversion row, identified by company and measure, with four tank
' readings, and keeps it in step with the Conversao_Medicao_Combustivel table through the shared
' connection gConn. Writes build their statement in the shared gSQL string and report success as a
' Boolean. The Localizar methods act as record navigation. Each one builds a SELECT with
' PreparaSQL and has AtualizaRecordset add TOP 1, open drTabela and read a row; it then copies
' that row into the properties with AtribuiValor and closes the reader and command. Because
' LocalizarAnterior and LocalizarProximo start from the loaded Empresa and Medida, a row must be
' loaded or those properties set before stepping.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.data
Imports System.Data.OleDb

Public Class cConvMedicaoComb

    Private mEmpresa As Short 'local copy
    Private mMedida As Short 'local copy
    Private mMedicaoTanque10 As Decimal 'local copy
    Private mMedicaoTanque15 As Decimal 'local copy
    Private mMedicaoTanque20 As Decimal 'local copy
    Private mMedicaoTanque30 As Decimal 'local copy

    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' AtualizaRecordset leaves this reader open, and the public Localizar methods close it in
    ''' their Finally blocks after AtribuiValor has read it.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property Medida() As Short
        Get
            Medida = mMedida
        End Get
        Set(ByVal Value As Short)
            mMedida = Value
        End Set
    End Property

    Public Property MedicaoTanque10() As Decimal
        Get
            MedicaoTanque10 = mMedicaoTanque10
        End Get
        Set(ByVal Value As Decimal)
            mMedicaoTanque10 = Value
        End Set
    End Property

    Public Property MedicaoTanque15() As Decimal
        Get
            MedicaoTanque15 = mMedicaoTanque15
        End Get
        Set(ByVal Value As Decimal)
            mMedicaoTanque15 = Value
        End Set
    End Property

    Public Property MedicaoTanque20() As Decimal
        Get
            MedicaoTanque20 = mMedicaoTanque20
        End Get
        Set(ByVal Value As Decimal)
            mMedicaoTanque20 = Value
        End Set
    End Property

    Public Property MedicaoTanque30() As Decimal
        Get
            MedicaoTanque30 = mMedicaoTanque30
        End Get
        Set(ByVal Value As Decimal)
            mMedicaoTanque30 = Value
        End Set
    End Property

    ''' <summary>
    ''' Updates the row matched by the key arguments with all current field values, so Empresa and
    ''' Medida can themselves be changed. pMedida is ByRef but only read. Returns False when no row
    ''' matched or an error message was shown.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByRef pMedida As Short) As Boolean

        Dim lAlterou As Boolean = False

        Try

            gSQL = "UPDATE Conversao_Medicao_Combustivel SET "
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", Medida = ", CStr(mMedida))
            sqlValor(2, ", [Medicao Tanque 10] = ", CStr(mMedicaoTanque10))
            sqlValor(2, ", [Medicao Tanque 15] = ", CStr(mMedicaoTanque15))
            sqlValor(2, ", [Medicao Tanque 20] = ", CStr(mMedicaoTanque20))
            sqlValor(2, ", [Medicao Tanque 30] = ", CStr(mMedicaoTanque30))

            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Medida = " & CStr(pMedida)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                lAlterou = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return lAlterou

    End Function

    ''' <summary>
    ''' Deletes by the key arguments only; the loaded properties play no part.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByRef pMedida As Short) As Boolean

        Dim lExcluiu As Boolean = False

        Try

            gSQL = "DELETE FROM Conversao_Medicao_Combustivel"

            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Medida = " & CStr(pMedida)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                lExcluiu = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return lExcluiu

    End Function

    ''' <summary>
    ''' Inserts the fields as a new row. The third argument of each helper call is the text that
    ''' follows the value, and the last call passes " )" to close the VALUES list.
    ''' </summary>
    Public Function Incluir() As Boolean

        Dim lIncluiu As Boolean = False

        Try

            gSQL = "INSERT INTO Conversao_Medicao_Combustivel " & _
                    "( " & _
                      "Empresa, " & _
                      "Medida, " & _
                      "[Medicao Tanque 10], " & _
                      "[Medicao Tanque 15], " & _
                      "[Medicao Tanque 20], " & _
                      "[Medicao Tanque 30] " & _
                    ") VALUES ( "

            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mMedida), ", ")
            sqlValor(1, CStr(mMedicaoTanque10), ", ")
            sqlValor(1, CStr(mMedicaoTanque15), ", ")
            sqlValor(1, CStr(mMedicaoTanque20), ", ")
            sqlValor(1, CStr(mMedicaoTanque30), " )")

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                lIncluiu = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return lIncluiu

    End Function

    ''' <summary>
    ''' Moves to the row with the next lower Medida in the same company: descending order with TOP 1
    ''' picks the largest Medida below the current one. With measures 5, 10 and 20 and 10 loaded, it
    ''' loads 5. With 5 loaded nothing matches, so it returns False and the properties stay as they
    ''' were.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim lLocalizou As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        vCondicao = vCondicao & " AND Medida < " & CStr(mMedida)

        gSQL = PreparaSQL(vCondicao, "ORDER BY Empresa DESC, Medida DESC")

        Try
            If Localizar(1) Then
                lLocalizou = True
                AtribuiValor()
            End If
        Finally
            ' The reader and command are released here rather than in Localizar, because
            ' AtribuiValor above still needs the open reader.
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        Return lLocalizou

    End Function

    ''' <summary>
    ''' Loads the row with exactly this key. pMedida is ByRef but only read.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByRef pMedida As Short) As Boolean

        Dim lLocalizou As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        vCondicao = vCondicao & " AND Medida = " & CStr(pMedida)

        gSQL = PreparaSQL(vCondicao, "")

        Try
            If Localizar(1) Then
                lLocalizou = True
                AtribuiValor()
            End If
        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        Return lLocalizou

    End Function

    ''' <summary>
    ''' Loads the lowest Medida above zero for the current Empresa, so rows with Medida 0 or less
    ''' are skipped.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim lLocalizou As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        vCondicao = vCondicao & " AND Medida > 0"

        gSQL = PreparaSQL(vCondicao, "ORDER BY Empresa ASC, Medida ASC")

        Try
            If Localizar(1) Then
                lLocalizou = True
                AtribuiValor()
            End If
        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        Return lLocalizou

    End Function

    ''' <summary>
    ''' Works like LocalizarAnterior in the other direction: ascending order with TOP 1 picks the
    ''' smallest Medida above the current one. With 5, 10 and 20 and 10 loaded, it loads 20.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim lLocalizou As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        vCondicao = vCondicao & " AND Medida > " & CStr(mMedida)

        gSQL = PreparaSQL(vCondicao, "ORDER BY Empresa ASC, Medida ASC")

        Try
            If Localizar(1) Then
                lLocalizou = True
                AtribuiValor()
            End If
        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        Return lLocalizou

    End Function

    ''' <summary>
    ''' Unlike the other navigation methods, takes the company as an argument. It loads the highest
    ''' Medida below 9999, so a row at 9999 or above is not returned.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean

        Dim lLocalizou As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        vCondicao = vCondicao & " AND Medida < 9999"

        gSQL = PreparaSQL(vCondicao, "ORDER BY Empresa DESC, Medida DESC")

        Try
            If Localizar(1) Then
                lLocalizou = True
                AtribuiValor()
            End If
        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        Return lLocalizou

    End Function

    ''' <summary>
    ''' Fills a new DataSet table named Conversao_Medicao_Combustivel from whatever SQL the caller
    ''' gives. On error the message is shown and the function returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim dsDados As New DataSet

        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsDados, "Conversao_Medicao_Combustivel")

            MontaDS = dsDados

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Adds TOP when pQtdRegistro is above zero, runs gSQL and reads the first row, returning True
    ''' only when one exists. The reader and command are left open for the caller. On an exception
    ''' the message is shown and False is returned.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal pQtdRegistro As Short) As Boolean

        Dim lAtualizou As Boolean = False
        Dim vTamSQL As Short

        vTamSQL = VB.Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Assumes gSQL starts with SELECT: SELECT Empresa, ... becomes SELECT TOP 1 Empresa,
            ' ..., because Mid from position 7 keeps the space after SELECT.
            gSQL = VB.Mid(gSQL, 1, 6) & " TOP " & CStr(pQtdRegistro) & VB.Mid(gSQL, 7, vTamSQL - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If drTabela.Read() Then
                lAtualizou = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return lAtualizou

    End Function

    Private Sub AtribuiValor()

        ' With Option Strict Off, each column is converted here to its property type. A NULL
        ' column cannot convert, and the error is not caught here.
        Empresa = drTabela("Empresa")
        Medida = drTabela("Medida")
        MedicaoTanque10 = drTabela("Medicao Tanque 10")
        MedicaoTanque15 = drTabela("Medicao Tanque 15")
        MedicaoTanque20 = drTabela("Medicao Tanque 20")
        MedicaoTanque30 = drTabela("Medicao Tanque 30")

    End Sub

    ''' <summary>
    ''' Passes the row limit to AtualizaRecordset and returns its result unchanged.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short) As Boolean

        Dim lLocalizou As Boolean = False

        If AtualizaRecordset(pQtdRegistro) Then
            lLocalizou = True
        End If

        Return lLocalizou

    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        Dim vSql As String

        vSql = "SELECT Empresa, " & _
                        "Medida, " & _
                        "[Medicao Tanque 10], " & _
                        "[Medicao Tanque 15], " & _
                        "[Medicao Tanque 20], " & _
                        "[Medicao Tanque 30] " & _
                         "FROM Conversao_Medicao_Combustivel " & _
                         pCondicao & " " & _
                         pTipoOrdem

        ' Trim removes the trailing space when no ORDER BY is given, as in LocalizarCodigo.
        PreparaSQL = Trim(vSql)

    End Function

End Class
