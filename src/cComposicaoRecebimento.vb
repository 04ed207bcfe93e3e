' Reads and writes rows of the ComposicaoRecebimento table through the shared connection gConn,
' with one property per column acting as the record buffer. Incluir and Alterar build their SQL in
' the shared gSQL string, mixing helper-formatted numbers, dates and values with positional ?
' parameters for text. Excluir and the lookups identify a row by Empresa, Data, Numero and
' Sequencia. LocalizarCodigo and ProximoRegistro go through Localizar, which adds a TOP clause,
' opens a reader into drTabela and can copy the row into the properties through AtribuiValor. The
' command object cmd is a field reused by every method, so each call replaces the previous
' command.
Option Strict Off
Option Explicit On 
Imports System.Data
Imports System.Data.OleDb

Public Class cComposicaoRecebimento

#Region "InstanciaRecordset"

    ''' <summary>
    ''' These data access objects are kept as fields so Localizar can leave drTabela open for its
    ''' caller, and AdicionaParametroTexto can attach parameters to whichever command the current
    ''' method created.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Each backing field mirrors one column of ComposicaoRecebimento. Incluir and Alterar write
    ''' them all, and AtribuiValor fills them from a row that was read.
    ''' </summary>
    Private mEmpresa As Short
    Private mData As Date
    Private mNumero As Short
    Private mSequencia As Short
    Private mTipoDocumento As String
    Private mCodigoRecebimento As Short
    Private mDataInicial As Date
    Private mDataFinal As Date
    Private mTipoData As String
    Private mNumeroDocumento As String
    Private mValorRecebido As Decimal
    Private mQuantidade As Decimal
    Private mObservacao As String
    Private mNumeroMovimentoFinanceiro As Integer
    Private mComplementoRegistro As String
    Private mPeriodo As Short
    Private mCodigoCartao As Short
    Private mCodigoCliente As Integer

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property
    Public Property Numero() As Short
        Get
            Numero = mNumero
        End Get
        Set(ByVal Value As Short)
            mNumero = Value
        End Set
    End Property
    Public Property Sequencia() As Short
        Get
            Sequencia = mSequencia
        End Get
        Set(ByVal Value As Short)
            mSequencia = Value
        End Set
    End Property
    Public Property TipoDocumento() As String
        Get
            TipoDocumento = mTipoDocumento
        End Get
        Set(ByVal Value As String)
            mTipoDocumento = Value
        End Set
    End Property
    Public Property CodigoRecebimento() As Short
        Get
            CodigoRecebimento = mCodigoRecebimento
        End Get
        Set(ByVal Value As Short)
            mCodigoRecebimento = Value
        End Set
    End Property
    Public Property DataInicial() As Date
        Get
            DataInicial = mDataInicial
        End Get
        Set(ByVal Value As Date)
            mDataInicial = Value
        End Set
    End Property
    Public Property DataFinal() As Date
        Get
            DataFinal = mDataFinal
        End Get
        Set(ByVal Value As Date)
            mDataFinal = Value
        End Set
    End Property
    Public Property TipoData() As String
        Get
            TipoData = mTipoData
        End Get
        Set(ByVal Value As String)
            mTipoData = Value
        End Set
    End Property
    Public Property NumeroDocumento() As String
        Get
            NumeroDocumento = mNumeroDocumento
        End Get
        Set(ByVal Value As String)
            mNumeroDocumento = Value
        End Set
    End Property
    Public Property ValorRecebido() As Decimal
        Get
            ValorRecebido = mValorRecebido
        End Get
        Set(ByVal Value As Decimal)
            mValorRecebido = Value
        End Set
    End Property
    Public Property Quantidade() As Decimal
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal Value As Decimal)
            mQuantidade = Value
        End Set
    End Property
    Public Property Observacao() As String
        Get
            Observacao = mObservacao
        End Get
        Set(ByVal Value As String)
            mObservacao = Value
        End Set
    End Property
    Public Property NumeroMovimentoFinanceiro() As Integer
        Get
            NumeroMovimentoFinanceiro = mNumeroMovimentoFinanceiro
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoFinanceiro = Value
        End Set
    End Property
    Public Property ComplementoRegistro() As String
        Get
            ComplementoRegistro = mComplementoRegistro
        End Get
        Set(ByVal Value As String)
            mComplementoRegistro = Value
        End Set
    End Property
    Public Property Periodo() As Short
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
        End Set
    End Property
    Public Property CodigoCartao() As Short
        Get
            CodigoCartao = mCodigoCartao
        End Get
        Set(ByVal Value As Short)
            mCodigoCartao = Value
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

#End Region

#Region "Metodos Rotina"

    ''' <summary>
    ''' Updates the row whose current key is given by the parameters and writes every property, key
    ''' columns included. Setting Empresa, Data, Numero or Sequencia before the call therefore
    ''' changes the key itself. Returns True when at least one row was affected; on any exception it
    ''' shows an error box and returns False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumero As Short, ByVal pSequencia As Short) As Boolean

        Alterar = False

        Try

            ' The command must exist before the text parameters are added, because
            ' AdicionaParametroTexto appends them to cmd.
            cmd = New OleDbCommand

            gSQL = "UPDATE ComposicaoRecebimento SET "
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlNumero(2, ", Numero = ", mNumero)
            sqlNumero(2, ", Sequencia = ", mSequencia)
            ' OLE DB matches ? markers by position, so each AdicionaParametroTexto call must stay
            ' right after the marker it fills. Reordering the SET items without moving these calls
            ' would write text into the wrong columns.
            gSQL = gSQL & ", [Tipo do Documento] = ?"
            AdicionaParametroTexto(mTipoDocumento)
            sqlNumero(2, ", [Codigo do Recebimento] = ", mCodigoRecebimento)
            sqlData(2, ", [Data Inicial] = ", mDataInicial)
            sqlData(2, ", [Data Final] = ", mDataFinal)
            gSQL = gSQL & ", [Tipo de Data] = ?"
            AdicionaParametroTexto(mTipoData)
            gSQL = gSQL & ", [Numero do Documento] = ?"
            AdicionaParametroTexto(mNumeroDocumento)
            sqlValor(2, ", [Valor Recebido] = ", mValorRecebido)
            sqlValor(2, ", Quantidade = ", mQuantidade)
            gSQL = gSQL & ", Observacao = ?"
            AdicionaParametroTexto(mObservacao)
            sqlNumero(2, ", [Numero do Movimento Financeiro] = ", mNumeroMovimentoFinanceiro)
            gSQL = gSQL & ", [Complemento do Registro] = ?"
            AdicionaParametroTexto(mComplementoRegistro)
            sqlNumero(2, ", Periodo = ", mPeriodo)
            sqlNumero(2, ", [Codigo do Cartao] = ", mCodigoCartao)
            sqlNumero(2, ", [Codigo do Cliente] = ", mCodigoCliente)

            ' The WHERE clause uses the p arguments rather than the properties, which is what lets
            ' the SET list overwrite the key.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND Numero = " & pNumero
            gSQL = gSQL & "   AND Sequencia = " & pSequencia

            cmd.CommandText = gSQL
            cmd.Connection = gConn

            If cmd.ExecuteNonQuery > 0 Then Alterar = True

        Catch
            Call MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' Deletes the row with the given four-part key. Returns True when a row was removed, and False
    ''' when none matched or the command failed. No text parameters are used, so the command can be
    ''' built from the finished SQL.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumero As Short, ByVal pSequencia As Short) As Boolean

        Excluir = False

        Try

            gSQL = "DELETE FROM ComposicaoRecebimento"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND Numero = " & pNumero
            gSQL = gSQL & "   AND Sequencia = " & pSequencia

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then Excluir = True

        Catch

            Call MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' Inserts one row from the current property values and returns True when the insert affected a
    ''' row.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try

            If mSequencia = 1 Then mNumero = ProximoRegistro(mEmpresa, mData)

            cmd = New OleDbCommand

            gSQL = "INSERT INTO ComposicaoRecebimento ( Empresa, Data, Numero, Sequencia, [Tipo do Documento], "
            gSQL = gSQL & "[Codigo do Recebimento], [Data Inicial], [Data Final], [Tipo de Data], [Numero do Documento], "
            gSQL = gSQL & "[Valor Recebido], Quantidade, Observacao, [Numero do Movimento Financeiro], [Complemento do Registro], "
            gSQL = gSQL & "Periodo, [Codigo do Cartao], [Codigo do Cliente] ) VALUES ( "

            ' The values must follow the column list above. The text parameters must be added in
            ' the order of their ? markers: Tipo do Documento, Tipo de Data, Numero do Documento,
            ' Observacao, Complemento do Registro.
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlNumero(1, mNumero, ", ")
            sqlNumero(1, mSequencia, ", ")
            gSQL = gSQL & "?, "
            AdicionaParametroTexto(mTipoDocumento)
            sqlNumero(1, mCodigoRecebimento, ", ")
            sqlData(1, mDataInicial, ", ")
            sqlData(1, mDataFinal, ", ")
            gSQL = gSQL & "?, "
            AdicionaParametroTexto(mTipoData)
            gSQL = gSQL & "?, "
            AdicionaParametroTexto(mNumeroDocumento)
            sqlValor(1, mValorRecebido, ", ")
            sqlValor(1, mQuantidade, ", ")
            gSQL = gSQL & "?, "
            AdicionaParametroTexto(mObservacao)
            sqlNumero(1, mNumeroMovimentoFinanceiro, ", ")
            gSQL = gSQL & "?, "
            AdicionaParametroTexto(mComplementoRegistro)
            sqlNumero(1, mPeriodo, ", ")
            sqlNumero(1, mCodigoCartao, ", ")
            ' The last value closes the VALUES list instead of adding a separator.
            sqlNumero(1, mCodigoCliente, " )")

            cmd.CommandText = gSQL
            cmd.Connection = gConn

            If cmd.ExecuteNonQuery > 0 Then Incluir = True

        Catch

            Call MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

    End Function

#End Region

#Region "Metodos Localiza"

    ''' <summary>
    ''' Loads the row with the given key into the properties and returns True if it exists; when no
    ''' row matches, the properties keep their previous values. Localizar is asked to read, assign
    ''' and close, so no reader is left open.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumero As Short, ByVal pSequencia As Short) As Boolean

        Dim pQtdRegistro As Short
        Dim pCondicao As String

        LocalizarCodigo = False

        pCondicao = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & "  AND Data = " & PreparaData(pData)
        pCondicao = pCondicao & "  AND Numero = " & pNumero
        pCondicao = pCondicao & "  AND Sequencia = " & pSequencia

        gSQL = PreparaSQL(pCondicao, "")

        ' A full key identifies a single row, so TOP 1 is enough.
        pQtdRegistro = 1

        If Localizar(pQtdRegistro, True, True, True) Then LocalizarCodigo = True

    End Function

#End Region

#Region "Metodos Gerais"

    ''' <summary>
    ''' Runs any SELECT text on gConn and returns its rows as a DataSet table named
    ''' ComposicaoRecebimento. On failure it shows the error and returns Nothing. The adapter is
    ''' kept in daTabela.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim pDS As New DataSet
        Dim pNomeTabela As String

        pNomeTabela = "ComposicaoRecebimento"

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(pDS, pNomeTabela)
            MontaDS = pDS

        Catch

            Call MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

        End Try

    End Function
    ''' <summary>
    ''' Returns the next Numero for an Empresa and Data: the highest existing Numero plus one, or 1
    ''' when that day has no rows. For example, with Numeros 3 and 7 stored, the descending order
    ''' and TOP 1 read 7, so the result is 8.
    ''' </summary>
    Public Function ProximoRegistro(ByVal pEmpresa As Short, ByVal pData As Date) As Integer

        Dim pQtdRegistro As Short

        ProximoRegistro = 1

        gSQL = ""
        gSQL = gSQL & "SELECT Numero"
        gSQL = gSQL & "  FROM ComposicaoRecebimento"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND Data = " & PreparaData(pData)
        gSQL = gSQL & " ORDER BY Numero DESC"

        pQtdRegistro = 1

        ' pFecha is False so the reader stays open long enough to read Numero here. This method
        ' then closes the reader and disposes the command itself.
        If Localizar(pQtdRegistro, True, False, False) Then
            ProximoRegistro = drTabela("Numero") + 1
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function
    ''' <summary>
    ''' Copies the current reader row into the properties. It needs drTabela positioned on a row by
    ''' a successful Read.
    ''' </summary>
    Private Sub AtribuiValor()

        Empresa = drTabela("Empresa")
        Data = drTabela("Data")
        Numero = drTabela("Numero")
        Sequencia = drTabela("Sequencia")
        TipoDocumento = drTabela("Tipo do Documento")
        CodigoRecebimento = drTabela("Codigo do Recebimento")
        ' A null start or end date becomes the string 00:00:00, which converts to midnight of the
        ' default Date value. The other columns are assigned without a null check.
        If IsDBNull(drTabela("Data Inicial")) Then
            DataInicial = "00:00:00"
        Else
            DataInicial = drTabela("Data Inicial")
        End If
        If IsDBNull(drTabela("Data Final")) Then
            DataFinal = "00:00:00"
        Else
            DataFinal = drTabela("Data Final")
        End If
        TipoData = drTabela("Tipo de Data")
        NumeroDocumento = drTabela("Numero do Documento")
        ValorRecebido = drTabela("Valor Recebido")
        Quantidade = drTabela("Quantidade")
        Observacao = drTabela("Observacao")
        NumeroMovimentoFinanceiro = drTabela("Numero do Movimento Financeiro")
        ComplementoRegistro = drTabela("Complemento do Registro")
        Periodo = drTabela("Periodo")
        CodigoCartao = drTabela("Codigo do Cartao")
        CodigoCliente = drTabela("Codigo do Cliente")

    End Sub
    ''' <summary>
    ''' Executes gSQL and reports whether it produced a usable result. With pLeRegistro it returns
    ''' True only when a first row exists, and can copy that row through AtribuiValor; without it,
    ''' it returns True once the reader opens. pFecha decides whether the reader and command are
    ''' released here or left for the caller. Errors show a message box.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Dim pPosicao As Short

        Localizar = False

        pPosicao = Len(gSQL)
        ' The TOP clause is spliced in after the first six characters, so gSQL must start with
        ' SELECT. For SELECT Numero FROM ... and a count of 1, the text becomes SELECT Top 1
        ' Numero FROM ...; a count of zero or less leaves the query unchanged.
        If pQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, pPosicao - 6)

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If pLeRegistro = True Then

                If drTabela.Read = True Then

                    Localizar = True

                    If pAtribuiValor = True Then AtribuiValor()

                End If

            Else

                Localizar = True

            End If

        Catch

            Call MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            If pFecha = True Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If

        End Try

    End Function
    ''' <summary>
    ''' Appends a text value as the next positional parameter of cmd, naming it p0, p1 and so on
    ''' from the current count; OLE DB ignores these names and binds by order. Nothing is turned
    ''' into an empty string so the parameter always carries a value.
    ''' </summary>
    Private Sub AdicionaParametroTexto(ByVal pValor As String)

        Dim pObjeto As Object

        If pValor Is Nothing Then pValor = ""
        pObjeto = pValor

        cmd.Parameters.Add(New OleDbParameter("p" & cmd.Parameters.Count, pObjeto))

    End Sub
    ''' <summary>
    ''' Builds the all-column SELECT that AtribuiValor reads from, followed by a condition and an
    ''' ordering; Trim drops the trailing space when the ordering is empty. Localizar relies on the
    ''' leading SELECT to insert TOP.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, Data, Numero, Sequencia, [Tipo do Documento], [Codigo do Recebimento], [Data Inicial], [Data Final], [Tipo de Data], [Numero do Documento], [Valor Recebido], Quantidade, Observacao, [Numero do Movimento Financeiro], [Complemento do Registro], Periodo, [Codigo do Cartao], [Codigo do Cliente] FROM ComposicaoRecebimento " & pCondicao & " " & pTipoOrdem)

    End Function

#End Region

End Class
