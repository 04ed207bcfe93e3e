Option Strict Off
Option Explicit On

Imports System.Data.OleDb

''' <summary>
''' Maps one MovimentoNFeCupom row onto properties; the row links a cupom, identified by Empresa,
''' [Numero do Cupom] and [Codigo da Ecf], to an NF series and number. Writes are built as SQL text
''' in the shared gSQL and run on the shared gConn connection. Rows can be deleted either by the
''' cupom key or by the NF series and number. LocalizarNumeroCupom builds its SELECT with PreparaSQL
''' and passes it to Localizar, which limits it with Top, runs it and hands the row to AtribuiValor.
''' Failures are logged through CriaLogRN and returned as False rather than raised.
''' </summary>
Public Class cMovimentoNFeCupom

    Private mEmpresa As Integer
    Private mNumeroCupom As Integer
    Private mCodigoEcf As Int16
    Private mCupomNominal As Boolean
    Private mSerieNF As String
    Private mNumeroNF As Integer
    Private mDataCupom As Date
    Private mDataNF As Date
    Private mCodigoCliente As Integer
    Private mValorTotal As Decimal

    ''' <summary>
    ''' Adapter, reader and command are held per instance and replaced on each call. The reader is
    ''' closed only where Localizar's pFecha is True.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Public Property Empresa() As Integer
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Integer)
            mEmpresa = Value
        End Set
    End Property
    Public Property NumeroCupom() As Integer
        Get
            NumeroCupom = mNumeroCupom
        End Get
        Set(ByVal Value As Integer)
            mNumeroCupom = Value
        End Set
    End Property
    Public Property CodigoEcf() As Int16
        Get
            CodigoEcf = mCodigoEcf
        End Get
        Set(ByVal Value As Int16)
            mCodigoEcf = Value
        End Set
    End Property
    Public Property CupomNominal() As Boolean
        Get
            CupomNominal = mCupomNominal
        End Get
        Set(ByVal Value As Boolean)
            mCupomNominal = Value
        End Set
    End Property
    Public Property SerieNF() As String
        Get
            SerieNF = mSerieNF
        End Get
        Set(ByVal Value As String)
            mSerieNF = Value
        End Set
    End Property
    Public Property NumeroNF() As Integer
        Get
            NumeroNF = mNumeroNF
        End Get
        Set(ByVal Value As Integer)
            mNumeroNF = Value
        End Set
    End Property
    Public Property DataCupom() As Date
        Get
            DataCupom = mDataCupom
        End Get
        Set(ByVal Value As Date)
            mDataCupom = Value
        End Set
    End Property
    Public Property DataNF() As Date
        Get
            DataNF = mDataNF
        End Get
        Set(ByVal Value As Date)
            mDataNF = Value
        End Set
    End Property
    Public Property CodigoCliente() As Integer
        Get
            CodigoCliente = mCodigoCliente
        End Get
        Set(ByVal Value As Integer)
            mCodigoCliente = Value
        End Set
    End Property
    Public Property ValorTotal() As Decimal
        Get
            ValorTotal = mValorTotal
        End Get
        Set(ByVal Value As Decimal)
            mValorTotal = Value
        End Set
    End Property

    ''' <summary>
    ''' Rewrites the row found by the cupom key passed in with every current property value,
    ''' including the three key columns. Returns True only when at least one row was affected.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Integer, ByVal pNumeroCupom As Integer, ByVal pCodigoEcf As Int16) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE MovimentoNFeCupom SET "

            ' Mode 2 passes the column prefix and then the value. The helpers act on gSQL itself,
            ' so the WHERE clause is appended only after all of them have run.
            sqlNumero(2, "Empresa = ", mEmpresa.ToString)
            sqlNumero(2, ", [Numero do Cupom] = ", mNumeroCupom.ToString)
            sqlNumero(2, ", [Codigo da Ecf] = ", mCodigoEcf.ToString)
            ' The Boolean reaches sqlBoolean as the text "True" or "False"; turning it into a SQL
            ' literal is left to that helper.
            sqlBoolean(2, ", [Cupom Nominal] = ", mCupomNominal.ToString)
            sqlTexto(2, ", [Serie da NF] = ", mSerieNF)
            sqlNumero(2, ", [Numero da NF] = ", mNumeroNF.ToString)
            sqlData(2, ", [Data do Cupom] = ", mDataCupom.ToString)
            sqlData(2, ", [Data da NF] = ", mDataNF.ToString)
            sqlNumero(2, ", [Codigo do Cliente] = ", mCodigoCliente.ToString)
            sqlValor(2, ", [Valor Total] = ", mValorTotal.ToString)

            ' The key comes from the parameters, not the fields, because the fields may already
            ' hold new key values.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Numero do Cupom] = " & pNumeroCupom
            gSQL = gSQL & " AND [Codigo da Ecf] = " & pCodigoEcf


            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' No matching row gives zero here, which is logged and returned as False.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType().Name & ":Alterar - Erro ao alterar registro.", "Err.Description", gSQL)
            End If

        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' Guarded so that an exception raised before the command was created does not lead to
            ' a second failure in Finally.
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the single link for this cupom key and returns True only if a row was removed.
    ''' </summary>
    Public Function ExcluirNumeroCupom(ByVal pEmpresa As Integer, ByVal pNumeroCupom As Integer, ByVal pCodigoEcf As Int16) As Boolean
        ExcluirNumeroCupom = False
        Try
            gSQL = "DELETE FROM MovimentoNFeCupom"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Numero do Cupom] = " & pNumeroCupom
            gSQL = gSQL & " AND [Codigo da Ecf] = " & pCodigoEcf


            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ExcluirNumeroCupom = True
            Else
                CriaLogRN(Me.GetType().Name & ":ExcluirNumeroNF - Erro ao excluir registro.", "Err.Description", gSQL)
            End If

        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":ExcluirNumeroNF - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes every link row pointing at this NF series and number, which may cover several
    ''' cupons. It returns True when at least one row was removed, and False with a log entry when
    ''' none matched.
    ''' </summary>
    Public Function ExcluirNumeroNF(ByVal pEmpresa As Integer, ByVal pSerieNF As String, ByVal pNumeroNF As Integer) As Boolean
        ExcluirNumeroNF = False
        Try
            gSQL = "DELETE FROM MovimentoNFeCupom"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Serie da NF] = " & PreparaTexto(pSerieNF)
            gSQL = gSQL & " AND [Numero da NF] = " & pNumeroNF


            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ExcluirNumeroNF = True
            Else
                CriaLogRN(Me.GetType().Name & ":ExcluirNumeroNF - Erro ao excluir registro.", "Err.Description", gSQL)
            End If

        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":ExcluirNumeroNF - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Inserts the current property values as a new link row and returns True when the insert
    ''' affected a row.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO MovimentoNFeCupom ( Empresa, [Numero do Cupom], [Codigo da Ecf], [Cupom Nominal], [Serie da NF], "
            gSQL = gSQL & "[Numero da NF], [Data do Cupom], [Data da NF], [Codigo do Cliente], [Valor Total] ) VALUES ( "

            ' Mode 1 passes the value and then the separator that follows it, with " )" closing
            ' the list. The ten calls must stay in the same order as the column list above.
            sqlNumero(1, Me.Empresa.ToString, ", ")
            sqlNumero(1, Me.NumeroCupom.ToString, ", ")
            sqlNumero(1, Me.CodigoEcf.ToString, ", ")
            sqlBoolean(1, Me.CupomNominal.ToString, ", ")
            sqlTexto(1, Me.SerieNF, ", ")
            sqlNumero(1, Me.NumeroNF.ToString, ", ")
            sqlData(1, Me.DataCupom.ToString, ", ")
            sqlData(1, Me.DataNF.ToString, ", ")
            sqlNumero(1, Me.CodigoCliente.ToString, ", ")
            sqlValor(1, Me.ValorTotal.ToString, " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType().Name & ":Incluir - Erro ao incluir registro.", "Err.Description", gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Loads the link row for this cupom key into the properties. It returns False when no row
    ''' matches or the query fails.
    ''' </summary>
    Public Function LocalizarNumeroCupom(ByVal pEmpresa As Integer, ByVal pNumeroCupom As Integer, ByVal pCodigoEcf As Int16) As Boolean
        Dim sCondicao As String

        LocalizarNumeroCupom = False
        sCondicao = " WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & " AND [Numero do Cupom] = " & pNumeroCupom
        sCondicao = sCondicao & " AND [Codigo da Ecf] = " & pCodigoEcf
        gSQL = PreparaSQL(sCondicao, "")
        ' Arguments ask for one row (Top 1), read it, copy it into the properties and close the
        ' reader.
        LocalizarNumeroCupom = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Fills a table named MovimentoNFeCupom from the caller's SELECT. On failure it returns a new
    ''' DataSet with no tables, so a lookup of that table name returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "MovimentoNFeCupom")
            Return ds
        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
            ds = New DataSet
            Return ds
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Copies the current reader row into the properties. Local records which column was being read
    ''' when a conversion failed, for example xLocal=9 for a null [Codigo do Cliente].
    ''' </summary>
    Private Sub AtribuiValor()
        Dim Local As Int16
        Try
            Local = 1
            Me.Empresa = drTabela("Empresa")
            Local = 2
            Me.NumeroCupom = drTabela("Numero do Cupom")
            Local = 3
            Me.CodigoEcf = drTabela("Codigo da Ecf")
            Local = 4
            Me.CupomNominal = drTabela("Cupom Nominal")
            Local = 5
            Me.SerieNF = drTabela("Serie da NF")
            Local = 6
            Me.NumeroNF = drTabela("Numero da NF")
            Local = 7
            ' Only the two dates are checked for DBNull. A null becomes the time-only string
            ' "00:00:00", converted implicitly under Option Strict Off to the default Date.
            If IsDBNull(drTabela("Data do Cupom")) Then
                Me.DataCupom = "00:00:00"
            Else
                Me.DataCupom = drTabela("Data do Cupom")
            End If
            Local = 8
            If IsDBNull(drTabela("Data da NF")) Then
                Me.DataNF = "00:00:00"
            Else
                Me.DataNF = drTabela("Data da NF")
            End If
            Local = 9
            Me.CodigoCliente = drTabela("Codigo do Cliente")
            Local = 10
            Me.ValorTotal = drTabela("Valor Total")

        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & Local)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the SELECT in gSQL. pQtdRegistro above zero adds Top, pLeRegistro reads the first row,
    ''' pAtribuiValor copies it into the properties, and pFecha closes the reader and command.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim Tamanho As Int16
        Localizar = False

        ' Tamanho is Int16, so a statement over 32767 characters overflows here, before the Try.
        Tamanho = Len(gSQL)

        ' Assumes gSQL begins with the six characters SELECT. "SELECT Empresa, ..." with 1 becomes
        ' "SELECT Top 1 Empresa, ...".
        If pQtdRegistro > 0 Then
            '  _______________definir a quantidade de linhas que serao lidas
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, Tamanho - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read Then
                    ' Set as soon as a row is read, before AtribuiValor runs, so the result
                    ' reports that a matching row exists.
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If

            Else
                ' Without a read, True only means the query executed.
                Localizar = True
            End If

        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' With pFecha False the reader stays open in drTabela for the caller to read on.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' The column names must match those AtribuiValor reads. pCondicao is expected to start with a
    ''' space and WHERE, and Trim removes the trailing space when pTipoOrdem is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, [Numero do Cupom], [Codigo da Ecf], [Cupom Nominal], [Serie da NF], [Numero da NF], " _
                            & "[Data do Cupom], [Data da NF], [Codigo do Cliente], [Valor Total]" _
                          & " FROM MovimentoNFeCupom " & pCondicao & " " & pTipoOrdem)

    End Function

End Class
