' Keeps one Aliquota row, keyed by ECF series and code, in properties and persists it with INSERT,
' UPDATE and DELETE text assembled in the shared StringBuilder sbSQL and executed on gConn.
' Lookups build a SELECT through PreparaSbSQL. Localizar then turns its leading SELECT into SELECT
' TOP n when asked and opens drTabela; for single-row lookups it also copies the row into the
' properties through AtribuiValor and closes everything. The previous and next lookups instead
' keep the reader open, scan for the current row and close it themselves. Errors, and writes that
' affect no rows, go to CriaLogRN with the SQL text instead of a message box.
Imports System.Text
Imports System.Data.OleDb

Public Class cAliquota
    Private mSerieECF As String
    Private mCodigo As Int16
    Private mCodigoFiscal As String
    Private mNome As String
    Private mAliquota As [Decimal]
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Public Property SerieECF() As String
        Get
            SerieECF = mSerieECF
        End Get
        Set(ByVal Value As String)
            mSerieECF = Value
        End Set
    End Property

    Public Property Codigo() As Int16
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Int16)
            mCodigo = Value
        End Set
    End Property

    Public Property CodigoFiscal() As String
        Get
            CodigoFiscal = mCodigoFiscal
        End Get
        Set(ByVal Value As String)
            mCodigoFiscal = Value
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

    Public Property Aliquota() As [Decimal]
        Get
            Aliquota = mAliquota
        End Get
        Set(ByVal Value As [Decimal])
            mAliquota = Value
        End Set
    End Property

    ''' <summary>
    ''' Updates series, name, fiscal code and rate from the properties on the row found by the
    ''' parameters. Codigo is not in the SET list, so the series can change here but the code
    ''' cannot. Returns True only if a row was affected; otherwise the SQL is logged and False is
    ''' returned.
    ''' </summary>
    Public Function Alterar(ByVal pSerieECF As String, ByVal pCodigo As Int16) As Boolean
        Alterar = False
        Try
            ' sbSQL is shared by every statement builder, so it is emptied first to drop whatever
            ' the previous call left in it.
            sbSQL.Remove(0, sbSQL.Length)
            sbSQL.Append("UPDATE Aliquota SET ")
            sqlTextoSB(2, "[Serie ECF] = ", mSerieECF)
            sqlTextoSB(2, ", Nome = ", mNome)
            sqlTextoSB(2, ", [Codigo Fiscal] = ", mCodigoFiscal)
            sqlValorSB(2, ", [Aliquota do Imposto] = ", mAliquota)
            sbSQL.Append(" WHERE [Serie ECF] = ")
            sbSQL.Append(PreparaTexto(pSerieECF))
            sbSQL.Append(" AND Codigo = ")
            sbSQL.Append(pCodigo)
            cmd = New OleDbCommand(sbSQL.ToString, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - " & "Não foi possível alterar.", Err.Description, sbSQL.ToString)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Alterar - " & "Erro inesperado", Err.Description, sbSQL.ToString)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the series and code given as parameters and leaves the properties untouched. A
    ''' delete that matches nothing is logged and returns False.
    ''' </summary>
    Public Function Excluir(ByVal pSerieECF As String, ByVal pCodigo As Int16) As Boolean
        Excluir = False
        Try
            sbSQL.Remove(0, sbSQL.Length)
            sbSQL.Append("DELETE FROM Aliquota")
            sbSQL.Append(" WHERE [Serie ECF] = ")
            sbSQL.Append(PreparaTexto(pSerieECF))
            sbSQL.Append(" AND Codigo = ")
            sbSQL.Append(pCodigo)
            cmd = New OleDbCommand(sbSQL.ToString, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - " & "Não foi possível excluir.", Err.Description, sbSQL.ToString)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Excluir - " & "Erro inesperado", Err.Description, sbSQL.ToString)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Mode 1 helpers take the value and then the separator, so their order must follow the column
    ''' list above; the last call closes VALUES with " )".
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            sbSQL.Remove(0, sbSQL.Length)
            sbSQL.Append("INSERT INTO Aliquota ( [Serie ECF], Codigo, [Codigo Fiscal], Nome, [Aliquota do Imposto] ) ")
            sbSQL.Append("VALUES ( ")
            sqlTextoSB(1, mSerieECF, ", ")
            sqlNumeroSB(1, mCodigo, ", ")
            sqlTextoSB(1, mCodigoFiscal, ", ")
            sqlTextoSB(1, mNome, ", ")
            sqlValorSB(1, mAliquota, " )")
            cmd = New OleDbCommand(sbSQL.ToString, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - " & "Não foi possível incluir.", Err.Description, sbSQL.ToString)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - " & "Erro inesperado", Err.Description, sbSQL.ToString)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Moves to the previous rate in descending series and code order. If the current record is
    ''' the first overall, this returns False and the properties stay unchanged.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False
        ' Only series at or below the current one are fetched. Within the current series every
        ' code comes back, and the loop skips the higher codes until it meets the current row.
        PreparaSbSQL("WHERE [Serie ECF] <= " & PreparaTexto(mSerieECF), "ORDER BY [Serie ECF] DESC, Codigo DESC")
        Dim mAchouAtual As Boolean
        If Localizar(0, False, False, False) Then
            ' Example: rows A/1, A/2 and B/1 with B/1 current are read as B/1, A/2, A/1. The flag
            ' is set on B/1 and A/2 is loaded.
            While drTabela.Read
                If Not mAchouAtual Then
                    If drTabela("Serie ECF") = mSerieECF And drTabela("Codigo") = mCodigo Then
                        mAchouAtual = True
                    End If
                Else
                    LocalizarAnterior = True
                    AtribuiValor()
                    Exit While
                End If
            End While
        End If
        ' Localizar was called with pFecha False, so the reader and command are closed here.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    Public Function LocalizarCodigo(ByVal pSerieECF As String, ByVal pCodigo As Int16) As Boolean
        LocalizarCodigo = False
        Dim vCondicao As String = "WHERE [Serie ECF] = " & PreparaTexto(pSerieECF)
        vCondicao &= " AND Codigo = " & pCodigo
        PreparaSbSQL(vCondicao, "")
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Matches the code in any series. There is no ORDER BY, so when several series share the code
    ''' the row returned is whichever the provider yields first.
    ''' </summary>
    Public Function LocalizarCodigoAliquota(ByVal pCodigo As Int16) As Boolean
        LocalizarCodigoAliquota = False
        Dim vCondicao As String = "WHERE Codigo = " & pCodigo
        PreparaSbSQL(vCondicao, "")
        LocalizarCodigoAliquota = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Finds a rate by name within one series; if the name appears more than once, TOP 1 keeps only
    ''' one row.
    ''' </summary>
    Public Function LocalizarNome(ByVal pSerieECF As String, ByVal pNome As String) As Boolean
        LocalizarNome = False
        Dim vCondicao As String = "WHERE [Serie ECF] = " & PreparaTexto(pSerieECF)
        vCondicao &= " AND Nome = " & PreparaTexto(pNome)
        PreparaSbSQL(vCondicao, "")
        LocalizarNome = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Has no filter, so it moves to the lowest code of the lowest series across all series.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False
        PreparaSbSQL("", "ORDER BY [Serie ECF] ASC, Codigo ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior in ascending order, reading from the current series upward.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False
        ' With the rows of the earlier example and A/2 current, the ascending rows are A/1, A/2,
        ' B/1; the flag is set on A/2 and B/1 is loaded. If the current row is no longer in the
        ' table, the flag is never set and False is returned.
        PreparaSbSQL("WHERE [Serie ECF] >= " & PreparaTexto(mSerieECF), "ORDER BY [Serie ECF] ASC, Codigo ASC")
        Dim mAchouAtual As Boolean
        If Localizar(0, False, False, False) Then
            While drTabela.Read
                If Not mAchouAtual Then
                    If drTabela("Serie ECF") = mSerieECF And drTabela("Codigo") = mCodigo Then
                        mAchouAtual = True
                    End If
                Else
                    LocalizarProximo = True
                    AtribuiValor()
                    Exit While
                End If
            End While
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Without a filter this lands on the highest code of the highest series.
    ''' </summary>
    Public Function LocalizarUltimo() As Boolean
        LocalizarUltimo = False
        PreparaSbSQL("", "ORDER BY [Serie ECF] DESC, Codigo DESC")
        LocalizarUltimo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Fills the caller's query into a table named Aliquota. On failure the error and the query are
    ''' logged, and the function returns Nothing because its return value was never assigned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            Me.daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Aliquota")
            MontaDS = ds
        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - " & "Erro inesperado", Err.Description, pSQL)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Needs drTabela on a row whose columns carry the names from the select list in PreparaSbSQL.
    ''' </summary>
    Private Sub AtribuiValor()
        SerieECF = drTabela("Serie ECF")
        Codigo = drTabela("Codigo")
        CodigoFiscal = drTabela("Codigo Fiscal")
        Nome = drTabela("Nome")
        Aliquota = drTabela("Aliquota do Imposto")
    End Sub

    ''' <summary>
    ''' Works like the lookup helper of cAcertoVendaECF but executes sbSQL. Its flags choose the TOP
    ''' size, whether the first row is read, whether that row is copied into the properties, and
    ''' whether the reader and command are closed before returning.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Localizar = False
        Dim vTamStr As Int16 = Len(gSQL)
        If pQtdRegistro > 0 Then
            Dim SQLModificado As New StringBuilder
            SQLModificado.Append("SELECT TOP ")
            SQLModificado.Append(pQtdRegistro)
            ' Replace acts on every "SELECT" in sbSQL. With the single statement from PreparaSbSQL
            ' and 1, "SELECT [Serie ECF], ..." becomes "SELECT TOP 1 [Serie ECF], ...".
            sbSQL.Replace("SELECT", SQLModificado.ToString)
        End If
        Try
            cmd = New OleDbCommand(sbSQL.ToString, gConn)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' Without a read, success only means the reader opened, so an empty result still
                ' returns True.
                Localizar = True
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Localizar - " & "Erro inesperado", Err.Description, sbSQL.ToString)
        Finally
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Conditions passed here start with WHERE and no leading space, which the space after the
    ''' table name supplies. An empty order leaves only a harmless trailing space.
    ''' </summary>
    Private Sub PreparaSbSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String)
        sbSQL.Remove(0, sbSQL.Length)
        sbSQL.Append("SELECT [Serie ECF], Codigo, [Codigo Fiscal], Nome, [Aliquota do Imposto] FROM Aliquota ")
        sbSQL.Append(pCondicao)
        sbSQL.Append(" ")
        sbSQL.Append(pTipoOrdem)
    End Sub
End Class
