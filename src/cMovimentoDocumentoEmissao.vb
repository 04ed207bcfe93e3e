Option Strict Off
Option Explicit On 

Imports System.Data.OleDb

''' <summary>
''' One instance holds one record in its properties. It shares gSQL and gConn with the rest of the
''' program, so each method overwrites gSQL before it queries.
''' </summary>
Public Class cMovimentoDocumentoEmissao
    'Local variable(s) to hold property value(s)
    Private mEmpresa As Short 'local copy
    Private mData As Date 'local copy
    Private mCodigoCliente As Integer 'local copy
    Private mNumeroDocumento As Integer 'local copy
    Private mNumeroDocumentoOrigem As Integer 'local copy
    Private mValor As Decimal 'local copy
    Private mValorFixo As Boolean 'local copy
    Private mDataRecebimento As Date 'local copy
    Private mValorRecebimento As Decimal 'local copy
    Private mTipoMovimentoRecebimento As Short 'local copy
    Private mPeriodoRecebimento As Short 'local copy
    Private mNumeroMovimentoCaixa As Integer 'local copy

    ''' <summary>
    ''' These are reused by every call, so only one reader is open at a time. A method that leaves
    ''' drTabela open must close it before another lookup runs.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Public Property Empresa() As Short
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.Empresa
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.Empresa = 5
            mEmpresa = Value
        End Set
    End Property


    Public Property Data() As Date
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.Data
            Data = mData
        End Get
        Set(ByVal Value As Date)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.Data = 5
            mData = Value
        End Set
    End Property


    Public Property CodigoCliente() As Integer
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.CodigoCliente
            CodigoCliente = mCodigoCliente
        End Get
        Set(ByVal Value As Integer)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.CodigoCliente = 5
            mCodigoCliente = Value
        End Set
    End Property


    Public Property NumeroDocumento() As Integer
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.NumeroDocumento
            NumeroDocumento = mNumeroDocumento
        End Get
        Set(ByVal Value As Integer)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.NumeroDocumento = 5
            mNumeroDocumento = Value
        End Set
    End Property


    Public Property NumeroDocumentoOrigem() As Integer
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.NumeroDocumentoOrigem
            NumeroDocumentoOrigem = mNumeroDocumentoOrigem
        End Get
        Set(ByVal Value As Integer)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.NumeroDocumentoOrigem = 5
            mNumeroDocumentoOrigem = Value
        End Set
    End Property


    Public Property Valor() As Decimal
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.Valor
            Valor = mValor
        End Get
        Set(ByVal Value As Decimal)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.Valor = 5
            mValor = Value
        End Set
    End Property


    Public Property ValorFixo() As Boolean
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.ValorFixo
            ValorFixo = mValorFixo
        End Get
        Set(ByVal Value As Boolean)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.ValorFixo = 5
            mValorFixo = Value
        End Set
    End Property


    Public Property DataRecebimento() As Date
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.DataRecebimento
            DataRecebimento = mDataRecebimento
        End Get
        Set(ByVal Value As Date)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.DataRecebimento = 5
            mDataRecebimento = Value
        End Set
    End Property


    Public Property ValorRecebimento() As Decimal
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.ValorRecebimento
            ValorRecebimento = mValorRecebimento
        End Get
        Set(ByVal Value As Decimal)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.ValorRecebimento = 5
            mValorRecebimento = Value
        End Set
    End Property


    Public Property TipoMovimentoRecebimento() As Short
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.TipoMovimentoRecebimento
            TipoMovimentoRecebimento = mTipoMovimentoRecebimento
        End Get
        Set(ByVal Value As Short)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.TipoMovimentoRecebimento = 5
            mTipoMovimentoRecebimento = Value
        End Set
    End Property


    Public Property PeriodoRecebimento() As Short
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.PeriodoRecebimento
            PeriodoRecebimento = mPeriodoRecebimento
        End Get
        Set(ByVal Value As Short)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.PeriodoRecebimento = 5
            mPeriodoRecebimento = Value
        End Set
    End Property


    Public Property NumeroMovimentoCaixa() As Integer
        Get
            'Used when retrieving value of a property, on the left
            'side of an assignment.
            'Syntax: Debug.Print X.NumeroMovimentoCaixa
            NumeroMovimentoCaixa = mNumeroMovimentoCaixa
        End Get
        Set(ByVal Value As Integer)
            'Used when assigning a value to the property, on the
            'left side of an assignment.
            'Syntax: X.NumeroMovimentoCaixa = 5
            mNumeroMovimentoCaixa = Value
        End Set
    End Property

    ''' <summary>
    ''' Record the values to write in the properties before calling. The SET list takes its values
    ''' from the properties, while the WHERE clause takes them from the parameters. This lets a key
    ''' field change: the parameters name the row as it was, and the properties give it its new
    ''' values. Returns True only if some row matched. Any error shows a message and returns False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pCodigoCliente As Short, ByVal pNumeroDocumento As Integer) As Boolean
        Dim vRetorno As Boolean = False

        Try

            gSQL = "UPDATE MovimentoDocumentoEmissao SET "
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlData(2, ", Data = ", CStr(mData))
            sqlNumero(2, ", [Codigo do Cliente] = ", CStr(mCodigoCliente))
            sqlNumero(2, ", [Numero do Documento] = ", CStr(mNumeroDocumento))
            sqlNumero(2, ", [Numero do Documento de Origem] = ", CStr(mNumeroDocumentoOrigem))
            sqlValor(2, ", Valor = ", CStr(mValor))
            sqlBoolean(2, ", [Valor Fixo] = ", CStr(mValorFixo))
            sqlData(2, ", [Data do Recebimento] = ", CStr(mDataRecebimento))
            sqlValor(2, ", [Valor do Recebimento] = ", CStr(mValorRecebimento))
            sqlNumero(2, ", [Tipo de Movimento do Recebimento] = ", CStr(mTipoMovimentoRecebimento))
            sqlNumero(2, ", [Periodo do Recebimento] = ", CStr(mPeriodoRecebimento))
            sqlNumero(2, ", [Numero do Movimento do Caixa] = ", CStr(mNumeroMovimentoCaixa))
            ' The parameters are joined into the SQL text as they are. Only the date goes through
            ' PreparaData.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND [Codigo do Cliente] = " & pCodigoCliente
            gSQL = gSQL & "   AND [Numero do Documento] = " & pNumeroDocumento

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                vRetorno = True
            End If

        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()
        End Try

        Return vRetorno
    End Function

    ''' <summary>
    ''' Deletes the single row with this four-part key. Returns False when nothing matched or when
    ''' an error occurred.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pCodigoCliente As Short, ByVal pNumeroDocumento As Integer) As Boolean
        Dim vRetorno As Boolean = False

        Try

            gSQL = "DELETE FROM MovimentoDocumentoEmissao"

            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND [Codigo do Cliente] = " & pCodigoCliente
            gSQL = gSQL & "   AND [Numero do Documento] = " & pNumeroDocumento

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                vRetorno = True
            End If

        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()
        End Try

        Return vRetorno
    End Function

    Public Function Incluir() As Boolean
        Dim vRetorno As Boolean = False

        Try

            gSQL = "INSERT INTO MovimentoDocumentoEmissao ( Empresa, Data, [Codigo do Cliente], [Numero do Documento], "
            gSQL &= "[Numero do Documento de Origem], Valor, [Valor Fixo], [Data do Recebimento], [Valor do Recebimento], "
            gSQL &= "[Tipo de Movimento do Recebimento], [Periodo do Recebimento], [Numero do Movimento do Caixa] ) VALUES ( "

            ' Values must follow the column list above in the same order. The last one carries the
            ' closing parenthesis.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlNumero(1, CStr(mCodigoCliente), ", ")
            sqlNumero(1, CStr(mNumeroDocumento), ", ")
            sqlNumero(1, CStr(mNumeroDocumentoOrigem), ", ")
            sqlValor(1, CStr(mValor), ", ")
            sqlBoolean(1, CStr(mValorFixo), ", ")
            sqlData(1, CStr(mDataRecebimento), ", ")
            sqlValor(1, CStr(mValorRecebimento), ", ")
            sqlNumero(1, CStr(mTipoMovimentoRecebimento), ", ")
            sqlNumero(1, CStr(mPeriodoRecebimento), ", ")
            sqlNumero(1, CStr(mNumeroMovimentoCaixa), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            ' Returns True only if the insert reported at least one row. A failed insert shows a
            ' message and returns False.
            If cmd.ExecuteNonQuery() > 0 Then
                vRetorno = True
            End If

        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()
        End Try

        Return vRetorno
    End Function

    Public Function LocalizarAnterior(ByVal pBaixado As Boolean) As Boolean
        Dim vLeu As Boolean = False
        Dim vPassou As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & mEmpresa
        ' A record counts as settled when its receipt date is present and as open when that date
        ' is NULL. Every navigation method uses the same test.
        If pBaixado Then
            vCondicao &= "   AND NOT [Data do Recebimento] IS NULL"
        Else
            vCondicao &= "   AND [Data do Recebimento] IS NULL"
        End If
        ' The filter includes the current date itself, so records sharing that date are still
        ' found by the key scan below.
        vCondicao &= "   AND Data <= " & PreparaData(mData)
        gSQL = PreparaSQL(vCondicao, "ORDER BY Data DESC, [Codigo do Cliente] DESC, [Numero do Documento] DESC")

        ' This reads every row at or before the current date, newest first, and walks past the
        ' current record. The row after the match is the previous one. If the current record is
        ' the last of them, the result is False.
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read()

                If Not vPassou Then
                    ' The current record is matched on the full key of date, customer and document
                    ' number. Data must match exactly, time included.
                    If drTabela("Data") = mData _
                        And drTabela("Codigo do Cliente") = mCodigoCliente _
                        And drTabela("Numero do Documento") = mNumeroDocumento Then
                        vPassou = True
                    End If
                Else
                    vLeu = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vLeu
    End Function

    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pCodigoCliente As Short, ByVal pNumeroDocumento As Integer) As Boolean
        Dim vRetorno As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & pEmpresa
        vCondicao &= "   AND Data = " & PreparaData(pData)
        vCondicao &= "   AND [Codigo do Cliente] = " & pCodigoCliente
        vCondicao &= "   AND [Numero do Documento] = " & pNumeroDocumento

        gSQL = PreparaSQL(vCondicao, "")

        ' Loads the matching record into the properties and closes the reader. Returns False when
        ' no row matches.
        vRetorno = Localizar(1, True, True, True)

        Return vRetorno
    End Function

    Public Function LocalizarCodigoExistente(ByVal pEmpresa As Short, ByVal pNumeroDocumento As Integer, ByVal pBaixado As Boolean) As Integer
        Dim vRetorno As Integer = 0
        Dim vCondicao As String

        ' The count comes from SUM(1) rather than COUNT. SUM returns NULL when no row matches,
        ' hence the DBNull check below that leaves the result at 0.
        gSQL = "SELECT SUM(1) AS Total FROM MovimentoDocumentoEmissao"
        vCondicao = " WHERE Empresa = " & pEmpresa
        vCondicao &= " AND [Numero do Documento] = " & pNumeroDocumento
        If pBaixado Then
            vCondicao &= "   AND NOT [Data do Recebimento] IS NULL"
        Else
            vCondicao &= "   AND [Data do Recebimento] IS NULL"
        End If
        gSQL &= vCondicao

        ' A count of 0 here means no Top clause is inserted. The reader is left open and is closed
        ' just below.
        If Localizar(0, True, False, False) Then
            If Not IsDBNull(drTabela("Total")) Then
                vRetorno = drTabela("Total")
            End If
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        If vRetorno > 0 Then
            ' When at least one record exists, the newest one by Data is loaded into the
            ' properties. The same condition as the count is reused.
            gSQL = PreparaSQL(vCondicao, "ORDER BY Data DESC")
            Localizar(1, True, True, True)
            drTabela.Close()
            cmd.Dispose()
        End If
        Return vRetorno
    End Function

    ''' <summary>
    ''' This uses the company already in the Empresa property. LocalizarUltimo takes the company as
    ''' a parameter instead.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal pBaixado As Boolean) As Boolean
        Dim vRetorno As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & mEmpresa
        If pBaixado Then
            vCondicao &= "   AND NOT [Data do Recebimento] IS NULL"
        Else
            vCondicao &= "   AND [Data do Recebimento] IS NULL"
        End If

        gSQL = PreparaSQL(vCondicao, "ORDER BY Data ASC, [Codigo do Cliente] ASC, [Numero do Documento] ASC")

        vRetorno = Localizar(1, True, True, True)

        Return vRetorno
    End Function

    Public Function LocalizarProximo(ByVal pBaixado As Boolean) As Boolean
        Dim vLeu As Boolean = False
        Dim vPassou As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & mEmpresa
        If pBaixado Then
            vCondicao &= "   AND NOT [Data do Recebimento] IS NULL"
        Else
            vCondicao &= "   AND [Data do Recebimento] IS NULL"
        End If
        vCondicao &= "   AND Data >= " & PreparaData(mData)
        gSQL = PreparaSQL(vCondicao, "ORDER BY Data ASC, [Codigo do Cliente] ASC, [Numero do Documento] ASC")

        ' This works the same way as LocalizarAnterior in ascending order. The row after the
        ' current record is the next one.
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read()

                If Not vPassou Then
                    If drTabela("Data") = mData _
                        And drTabela("Codigo do Cliente") = mCodigoCliente _
                        And drTabela("Numero do Documento") = mNumeroDocumento Then
                        vPassou = True
                    End If
                Else
                    vLeu = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vLeu
    End Function

    ''' <summary>
    ''' Ordering by date, customer and document, all descending, puts the last record first. Top 1
    ''' then loads it into the properties.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short, ByVal pBaixado As Boolean) As Boolean
        Dim vRetorno As Boolean = False
        Dim vCondicao As String

        vCondicao = " WHERE Empresa = " & pEmpresa
        If pBaixado Then
            vCondicao &= "   AND NOT [Data do Recebimento] IS NULL"
        Else
            vCondicao &= "   AND [Data do Recebimento] IS NULL"
        End If

        gSQL = PreparaSQL(vCondicao, "ORDER BY Data DESC, [Codigo do Cliente] DESC, [Numero do Documento] DESC")

        vRetorno = Localizar(1, True, True, True)

        Return vRetorno
    End Function
    ''' <summary>
    ''' Runs the SQL exactly as given by the caller. On error it shows the message and returns
    ''' Nothing, since no value is returned on that path.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim mDataSet As New DataSet

        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(mDataSet, "MovimentoDocumentoEmissao")

            Return mDataSet
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function
    Private Sub AtribuiValor()
        Empresa = drTabela("Empresa")
        Data = drTabela("Data")
        CodigoCliente = drTabela("Codigo do Cliente")
        NumeroDocumento = drTabela("Numero do Documento")
        NumeroDocumentoOrigem = drTabela("Numero do Documento de Origem")
        Valor = drTabela("Valor")
        ValorFixo = drTabela("Valor Fixo")
        ' A missing receipt date is stored as CDate("00:00:00"), a time with no date part. It is
        ' not kept as Nothing, because a Date property cannot hold DBNull.
        If IsDBNull(drTabela("Data do Recebimento")) Then
            DataRecebimento = CDate("00:00:00")
        Else
            DataRecebimento = drTabela("Data do Recebimento")
        End If
        ' These columns, like those above, are read without a null check. A NULL in any of them
        ' raises a conversion error here.
        ValorRecebimento = drTabela("Valor do Recebimento")
        TipoMovimentoRecebimento = drTabela("Tipo de Movimento do Recebimento")
        PeriodoRecebimento = drTabela("Periodo do Recebimento")
        NumeroMovimentoCaixa = drTabela("Numero do Movimento do Caixa")

    End Sub
    ''' <summary>
    ''' Runs whatever is in gSQL at call time, so callers must build gSQL first. With pFecha False
    ''' the reader stays open in drTabela and the caller must close it and dispose cmd. With
    ''' pLeRegistro False it returns True once the query runs, even if there are no rows.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim vRetorno As Boolean = False
        Dim vTamanho As Short

        vTamanho = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' This splices " Top n" in right after the first six characters, so gSQL must begin
            ' with "SELECT". For example, "SELECT Empresa, ..." with pQtdRegistro = 1 becomes
            ' "SELECT Top 1 Empresa, ...". Passing 0 leaves the statement unchanged.
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, vTamanho - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read() Then
                    vRetorno = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                vRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

        Return vRetorno
    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim vSql As String

        ' The result always starts with "SELECT", which the Top insertion in Localizar depends on.
        ' Trim drops the trailing space when no order is given.
        vSql = Trim("SELECT " _
                    & "Empresa, Data, [Codigo do Cliente], [Numero do Documento], [Numero do Documento de Origem], " _
                    & "Valor, [Valor Fixo], [Data do Recebimento], [Valor do Recebimento], [Tipo de Movimento do Recebimento], " _
                    & "[Periodo do Recebimento], [Numero do Movimento do Caixa] " _
                    & "FROM MovimentoDocumentoEmissao " & _
                     pCondicao & " " & _
                     pTipoOrdem)

        Return vSql
    End Function

End Class
