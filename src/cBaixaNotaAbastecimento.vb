Imports System
Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Data-access class for the Baixa_Nota_Abastecimento table. The properties hold one row, and
''' Incluir and Alterar write that row. LocalizarCodigo loads a row back into the properties. Every
''' SQL statement is built as text in the shared gSQL and run on the shared gConn connection.
''' </summary>
Public Class cBaixaNotaAbastecimento

#Region "Atributos"
    Private mCodigoCliente As Integer
    Private mDataPagamento As Date
    Private mCodigoProduto2 As Integer
    Private mNumeroNota As Integer
    Private mEmpresa As Short
    Private mPeriodo As String
    Private mDataAbastecimento As Date
    Private mQuantidade As Decimal
    Private mValorUnitario As Decimal
    Private mValorTotal As Decimal
    Private mCodigoConveniado As Integer
    Private mTipoMovimento As String
    Private mPlacaLetra As String
    Private mPlacaNumero As String
    Private mHistorico As String
    Private mValorPago As Decimal
    Private mValorDescontoUnitario As Decimal
    Private mNumeroMovimentoCaixa As Integer
    Private mNumeroMovimentoCaixaBaixa As Integer
    Private mBaixadoPelaDuplicata As Boolean
    Private mNumeroIlha As Short
    Private mOrigem As String
    Private mDataBaixa As Date
    Private mNumeroCupom As Integer
    Private mDataConferencia As Date
    Private mNumeroDuplicata As Integer
    Private mOrdem As Short
    Private mKM As Decimal
    ''' <summary>
    ''' Adapter kept as a field. MontaDS replaces it on every call, so it only ever refers to the
    ''' last DataSet that was filled.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Reader shared by Localizar and AtribuiValor. AtribuiValor reads the current row through it,
    ''' so Localizar must have called Read on it first. If Localizar is called with pFecha False,
    ''' the reader stays open here for the caller.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Command shared by every method that executes SQL. Each method's Finally disposes whatever
    ''' command this field holds at that moment.
    ''' </summary>
    Private cmd As OleDbCommand
#End Region

#Region "Propriedades"
    Public Property CodigoCliente() As Integer
        Get
            CodigoCliente = mCodigoCliente
        End Get
        Set(ByVal Value As Integer)
            mCodigoCliente = Value
        End Set
    End Property
    Public Property DataPagamento() As Date
        Get
            DataPagamento = mDataPagamento
        End Get
        Set(ByVal Value As Date)
            mDataPagamento = Value
        End Set
    End Property
    Public Property CodigoProduto2() As Integer
        Get
            CodigoProduto2 = mCodigoProduto2
        End Get
        Set(ByVal Value As Integer)
            mCodigoProduto2 = Value
        End Set
    End Property
    Public Property NumeroNota() As Integer
        Get
            NumeroNota = mNumeroNota
        End Get
        Set(ByVal Value As Integer)
            mNumeroNota = Value
        End Set
    End Property
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    Public Property Periodo() As String
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As String)
            mPeriodo = Value
        End Set
    End Property
    Public Property DataAbastecimento() As Date
        Get
            DataAbastecimento = mDataAbastecimento
        End Get
        Set(ByVal Value As Date)
            mDataAbastecimento = Value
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
    Public Property ValorUnitario() As Decimal
        Get
            ValorUnitario = mValorUnitario
        End Get
        Set(ByVal Value As Decimal)
            mValorUnitario = Value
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
    Public Property CodigoConveniado() As Integer
        Get
            CodigoConveniado = mCodigoConveniado
        End Get
        Set(ByVal Value As Integer)
            mCodigoConveniado = Value
        End Set
    End Property
    Public Property TipoMovimento() As String
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As String)
            mTipoMovimento = Value
        End Set
    End Property
    Public Property PlacaLetra() As String
        Get
            PlacaLetra = mPlacaLetra
        End Get
        Set(ByVal Value As String)
            mPlacaLetra = Value
        End Set
    End Property
    Public Property PlacaNumero() As String
        Get
            PlacaNumero = mPlacaNumero
        End Get
        Set(ByVal Value As String)
            mPlacaNumero = Value
        End Set
    End Property
    Public Property Historico() As String
        Get
            Historico = mHistorico
        End Get
        Set(ByVal Value As String)
            mHistorico = Value
        End Set
    End Property
    Public Property ValorPago() As Decimal
        Get
            ValorPago = mValorPago
        End Get
        Set(ByVal Value As Decimal)
            mValorPago = Value
        End Set
    End Property
    Public Property ValorDescontoUnitario() As Decimal
        Get
            ValorDescontoUnitario = mValorDescontoUnitario
        End Get
        Set(ByVal Value As Decimal)
            mValorDescontoUnitario = Value
        End Set
    End Property
    Public Property NumeroMovimentoCaixa() As Integer
        Get
            NumeroMovimentoCaixa = mNumeroMovimentoCaixa
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoCaixa = Value
        End Set
    End Property
    Public Property NumeroMovimentoCaixaBaixa() As Integer
        Get
            NumeroMovimentoCaixaBaixa = mNumeroMovimentoCaixaBaixa
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoCaixaBaixa = Value
        End Set
    End Property
    Public Property BaixadoPelaDuplicata() As Boolean
        Get
            BaixadoPelaDuplicata = mBaixadoPelaDuplicata
        End Get
        Set(ByVal Value As Boolean)
            mBaixadoPelaDuplicata = Value
        End Set
    End Property
    Public Property NumeroIlha() As Short
        Get
            NumeroIlha = mNumeroIlha
        End Get
        Set(ByVal Value As Short)
            mNumeroIlha = Value
        End Set
    End Property
    Public Property Origem() As String
        Get
            Origem = mOrigem
        End Get
        Set(ByVal Value As String)
            mOrigem = Value
        End Set
    End Property
    Public Property DataBaixa() As Date
        Get
            DataBaixa = mDataBaixa
        End Get
        Set(ByVal Value As Date)
            mDataBaixa = Value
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
    Public Property DataConferencia() As Date
        Get
            DataConferencia = mDataConferencia
        End Get
        Set(ByVal Value As Date)
            mDataConferencia = Value
        End Set
    End Property
    Public Property NumeroDuplicata() As Integer
        Get
            NumeroDuplicata = mNumeroDuplicata
        End Get
        Set(ByVal Value As Integer)
            mNumeroDuplicata = Value
        End Set
    End Property
    Public Property Ordem() As Short
        Get
            Ordem = mOrdem
        End Get
        Set(ByVal Value As Short)
            mOrdem = Value
        End Set
    End Property
    Public Property KM() As Decimal
        Get
            KM = mKM
        End Get
        Set(ByVal Value As Decimal)
            mKM = Value
        End Set
    End Property
#End Region

#Region "Métodos"
    ''' <summary>
    ''' Updates one row. The seven parameters are the current key (Empresa, client, fuel date, note
    ''' number, Ordem, product, Periodo). The SET list writes every property, including the key
    ''' columns, so a row can be re-keyed by loading it, changing properties and passing the old key
    ''' here. Returns True when at least one row was affected. On any error it shows a message box
    ''' and returns False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigoCliente As Integer, ByVal pDataAbastecimento As Date, ByVal pNumeroNota As Integer, ByVal pOrdem As Short, ByVal pCodigoProduto2 As Integer, ByVal pPeriodo As String) As Boolean
        Alterar = False
        Try
            ' Starts the statement in the shared gSQL. The sql* helpers below are called without
            ' keeping a return value, so the SET list reaches the command only through gSQL.
            gSQL = "UPDATE Baixa_Nota_Abastecimento SET "
            ' In update mode 2 the helpers take the column text first and the value second. The
            ' first column text has no leading comma and each later one starts with ", ", which
            ' keeps the SET list well formed.
            sqlNumero(2, "[Codigo do Cliente] = ", mCodigoCliente)
            sqlData(2, ", [Data do Pagamento] = ", mDataPagamento)
            sqlNumero(2, ", [Codigo do Produto2] = ", mCodigoProduto2)
            sqlNumero(2, ", [Numero da Nota] = ", mNumeroNota)
            sqlNumero(2, ", Empresa = ", mEmpresa)
            sqlTexto(2, ", Periodo = ", mPeriodo)
            sqlData(2, ", [Data do Abastecimento] = ", mDataAbastecimento)
            sqlValor(2, ", Quantidade = ", mQuantidade)
            sqlValor(2, ", [Valor Unitario] = ", mValorUnitario)
            sqlValor(2, ", [Valor Total] = ", mValorTotal)
            sqlNumero(2, ", [Codigo do Conveniado] = ", mCodigoConveniado)
            sqlTexto(2, ", [Tipo do Movimento] = ", mTipoMovimento)
            sqlTexto(2, ", [Placa Letra] = ", mPlacaLetra)
            sqlTexto(2, ", [Placa Numero] = ", mPlacaNumero)
            sqlTexto(2, ", Historico = ", mHistorico)
            sqlValor(2, ", [Valor Pago] = ", mValorPago)
            sqlValor(2, ", [Valor Desconto Unitario] = ", mValorDescontoUnitario)
            sqlNumero(2, ", [Numero do Movimento do Caixa] = ", mNumeroMovimentoCaixa)
            sqlNumero(2, ", [Numero do Movimento do Caixa Baixa] = ", mNumeroMovimentoCaixaBaixa)
            sqlBoolean(2, ", [Baixado Pela Duplicata] = ", mBaixadoPelaDuplicata)
            sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha)
            sqlTexto(2, ", Origem = ", mOrigem)
            sqlData(2, ", [Data da Baixa] = ", mDataBaixa)
            sqlNumero(2, ", [Numero do Cupom] = ", mNumeroCupom)
            sqlData(2, ", [Data da Conferencia] = ", mDataConferencia)
            sqlNumero(2, ", [Numero da Duplicata] = ", mNumeroDuplicata)
            sqlNumero(2, ", Ordem = ", mOrdem)
            sqlValor(2, ", KM = ", mKM)
            ' The WHERE clause uses the parameters, not the properties. A caller that changed key
            ' properties still matches the row as it was stored.
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND [Codigo do Cliente] = " & CStr(pCodigoCliente)
            gSQL = gSQL & " AND [Data do Abastecimento] = " & PreparaData(pDataAbastecimento)
            gSQL = gSQL & " AND [Numero da Nota] = " & CStr(pNumeroNota)
            gSQL = gSQL & " AND Ordem = " & CStr(pOrdem)
            gSQL = gSQL & " AND [Codigo do Produto2] = " & CStr(pCodigoProduto2)
            gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the number of affected rows. Zero means no row had this key,
            ' and Alterar stays False without showing a message.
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
    ''' Deletes the rows matching the seven-column key, the same key used by Alterar and
    ''' LocalizarCodigo. Returns True if at least one row was deleted. Errors show a message box and
    ''' return False. The properties are not read or changed.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigoCliente As Integer, ByVal pDataAbastecimento As Date, ByVal pNumeroNota As Integer, ByVal pOrdem As Short, ByVal pCodigoProduto2 As Integer, ByVal pPeriodo As String) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Baixa_Nota_Abastecimento"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND [Codigo do Cliente] = " & CStr(pCodigoCliente)
            gSQL = gSQL & " AND [Data do Abastecimento] = " & PreparaData(pDataAbastecimento)
            gSQL = gSQL & " AND [Numero da Nota] = " & CStr(pNumeroNota)
            gSQL = gSQL & " AND Ordem = " & CStr(pOrdem)
            gSQL = gSQL & " AND [Codigo do Produto2] = " & CStr(pCodigoProduto2)
            gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
            cmd = New OleDbCommand(gSQL, gConn)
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
    ''' Reports whether any row in the company references the given product. Unlike the full key,
    ''' this filters only on Empresa and [Codigo do Produto2].
    ''' </summary>
    Public Function ExisteProduto(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        Dim sRetorno As String
        ExisteProduto = False
        ' sRetorno starts as Nothing. VB string concatenation treats Nothing as an empty string,
        ' so the clause begins with " WHERE".
        sRetorno = sRetorno & " WHERE Empresa = " & pEmpresa
        sRetorno = sRetorno & "   AND [Codigo do Produto2] = " & pCodigoProduto
        gSQL = PreparaSQL(sRetorno, "")
        ' The flags ask for TOP 1, a read of that row, no copy into the properties, and closing
        ' the reader. The result is True exactly when the filter matches at least one row.
        ExisteProduto = Localizar(1, True, False, True)
    End Function
    ''' <summary>
    ''' Inserts a new row from the current property values. The VALUES order must match the column
    ''' list above field for field, because values are placed by position.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO Baixa_Nota_Abastecimento ( [Codigo do Cliente], [Data do Pagamento], [Codigo do Produto2], [Numero da Nota], Empresa, "
            gSQL = gSQL & "Periodo, [Data do Abastecimento], Quantidade, [Valor Unitario], [Valor Total], "
            gSQL = gSQL & "[Codigo do Conveniado], [Tipo do Movimento], [Placa Letra], [Placa Numero], Historico, "
            gSQL = gSQL & "[Valor Pago], [Valor Desconto Unitario], [Numero do Movimento do Caixa], [Numero do Movimento do Caixa Baixa], [Baixado Pela Duplicata], "
            gSQL = gSQL & "[Numero da Ilha], Origem, [Data da Baixa], [Numero do Cupom], [Data da Conferencia], "
            gSQL = gSQL & "[Numero da Duplicata], Ordem, KM ) VALUES ( "
            ' In insert mode 1 the helpers take the value first and the separator second, the
            ' reverse of the update mode used by Alterar.
            sqlNumero(1, mCodigoCliente, ", ")
            sqlData(1, mDataPagamento, ", ")
            sqlNumero(1, mCodigoProduto2, ", ")
            sqlNumero(1, mNumeroNota, ", ")
            sqlNumero(1, mEmpresa, ", ")
            sqlTexto(1, mPeriodo, ", ")
            sqlData(1, mDataAbastecimento, ", ")
            sqlValor(1, mQuantidade, ", ")
            sqlValor(1, mValorUnitario, ", ")
            sqlValor(1, mValorTotal, ", ")
            sqlNumero(1, mCodigoConveniado, ", ")
            sqlTexto(1, mTipoMovimento, ", ")
            sqlTexto(1, mPlacaLetra, ", ")
            sqlTexto(1, mPlacaNumero, ", ")
            sqlTexto(1, mHistorico, ", ")
            sqlValor(1, mValorPago, ", ")
            sqlValor(1, mValorDescontoUnitario, ", ")
            sqlNumero(1, mNumeroMovimentoCaixa, ", ")
            sqlNumero(1, mNumeroMovimentoCaixaBaixa, ", ")
            sqlBoolean(1, mBaixadoPelaDuplicata, ", ")
            sqlNumero(1, mNumeroIlha, ", ")
            sqlTexto(1, mOrigem, ", ")
            sqlData(1, mDataBaixa, ", ")
            sqlNumero(1, mNumeroCupom, ", ")
            sqlData(1, mDataConferencia, ", ")
            sqlNumero(1, mNumeroDuplicata, ", ")
            sqlNumero(1, mOrdem, ", ")
            ' The last value gets " )" instead of ", " so the VALUES list closes. Adding a column
            ' means moving this closing text to the new last value.
            sqlValor(1, mKM, " )")
            cmd = New OleDbCommand(gSQL, gConn)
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
    ''' Finds the row with the full seven-column key and copies its columns into the properties.
    ''' Returns True only if a row was found. When nothing matches, the properties keep their
    ''' previous values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigoCliente As Integer, ByVal pDataAbastecimento As Date, ByVal pNumeroNota As Integer, ByVal pOrdem As Short, ByVal pCodigoProduto2 As Integer, ByVal pPeriodo As String) As Boolean
        LocalizarCodigo = False
        Dim sRetorno As String
        sRetorno = " WHERE Empresa = " & CStr(pEmpresa)
        sRetorno = sRetorno & " AND [Codigo do Cliente] = " & CStr(pCodigoCliente)
        sRetorno = sRetorno & " AND [Data do Abastecimento] = " & PreparaData(pDataAbastecimento)
        sRetorno = sRetorno & " AND [Numero da Nota] = " & CStr(pNumeroNota)
        sRetorno = sRetorno & " AND Ordem = " & CStr(pOrdem)
        sRetorno = sRetorno & " AND [Codigo do Produto2] = " & CStr(pCodigoProduto2)
        sRetorno = sRetorno & " AND Periodo = " & PreparaTexto(pPeriodo)
        ' PreparaSQL wraps the WHERE clause in a SELECT of all columns. Localizar then adds TOP 1,
        ' reads the row, runs AtribuiValor and closes the reader.
        gSQL = PreparaSQL(sRetorno, "")
        If Localizar(1, True, True, True) Then
            LocalizarCodigo = True
        End If
    End Function
    ''' <summary>
    ''' Runs any caller-supplied query and returns the results as a DataSet, in a table named
    ''' Baixa_Nota_Abastecimento. On error it shows the error text, and the function result is left
    ''' unassigned, so the caller gets Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            ' Fill opens and closes the connection itself only if it is closed; an already open
            ' gConn is used as it is.
            daTabela.Fill(ds, "Baixa_Nota_Abastecimento")
            MontaDS = ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Copies the reader's current row into the properties, column by column. nStep records which
    ''' column is being read. If one fails, for example a NULL in a column without an IsDBNull
    ''' check, the error is logged with "xLocal=" and that step number. The remaining properties
    ''' then keep their earlier values.
    ''' </summary>
    Private Sub AtribuiValor()
        Dim nStep As Short
        Try
            nStep = 1
            CodigoCliente = drTabela("Codigo do Cliente")
            nStep = 2
            ' Only the three date columns that can be NULL are checked. A NULL becomes the string
            ' "00:00:00", which converts to a Date with no time and the minimum date part.
            If IsDBNull(drTabela("Data do Pagamento")) Then
                DataPagamento = "00:00:00"
            Else
                DataPagamento = drTabela("Data do Pagamento")
            End If
            nStep = 3
            CodigoProduto2 = drTabela("Codigo do Produto2")
            nStep = 4
            NumeroNota = drTabela("Numero da Nota")
            nStep = 5
            Empresa = drTabela("Empresa")
            nStep = 6
            ' Assigning DBNull to a String property throws. The text columns therefore rely on the
            ' database never returning NULL; otherwise the Catch below stops the copy at this
            ' step.
            Periodo = drTabela("Periodo")
            nStep = 7
            DataAbastecimento = drTabela("Data do Abastecimento")
            nStep = 8
            Quantidade = drTabela("Quantidade")
            nStep = 9
            ValorUnitario = drTabela("Valor Unitario")
            nStep = 10
            ValorTotal = drTabela("Valor Total")
            nStep = 11
            CodigoConveniado = drTabela("Codigo do Conveniado")
            nStep = 12
            TipoMovimento = drTabela("Tipo do Movimento")
            nStep = 13
            PlacaLetra = drTabela("Placa Letra")
            nStep = 14
            PlacaNumero = drTabela("Placa Numero")
            nStep = 15
            Historico = drTabela("Historico")
            nStep = 16
            ValorPago = drTabela("Valor Pago")
            nStep = 17
            ValorDescontoUnitario = drTabela("Valor Desconto Unitario")
            nStep = 18
            NumeroMovimentoCaixa = drTabela("Numero do Movimento do Caixa")
            nStep = 19
            NumeroMovimentoCaixaBaixa = drTabela("Numero do Movimento do Caixa Baixa")
            nStep = 20
            ' The Boolean column is converted implicitly from the reader's value into the
            ' property.
            BaixadoPelaDuplicata = drTabela("Baixado Pela Duplicata")
            nStep = 21
            NumeroIlha = drTabela("Numero da Ilha")
            nStep = 22
            Origem = drTabela("Origem")
            nStep = 23
            If IsDBNull(drTabela("Data da Baixa")) Then
                DataBaixa = "00:00:00"
            Else
                DataBaixa = drTabela("Data da Baixa")
            End If
            nStep = 24
            NumeroCupom = drTabela("Numero do Cupom")
            nStep = 25
            If IsDBNull(drTabela("Data da Conferencia")) Then
                DataConferencia = "00:00:00"
            Else
                DataConferencia = drTabela("Data da Conferencia")
            End If
            nStep = 26
            NumeroDuplicata = drTabela("Numero da Duplicata")
            nStep = 27
            Ordem = drTabela("Ordem")
            nStep = 28
            KM = drTabela("KM")
        Catch ex As Exception
            ' Errors here go only to the log, not to a message box. LocalizarCodigo still returns
            ' True after a partial copy, because Localizar has already set its result before
            ' calling this.
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & CStr(nStep))
        End Try
    End Sub
    ''' <summary>
    ''' Runs the SELECT in gSQL. pQtdRegistro above zero inserts a TOP clause. pLeRegistro reads the
    ''' first row and makes the result depend on whether one exists. pAtribuiValor copies that row
    ''' into the properties. pFecha closes the reader and disposes the command afterwards.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim nStep As Short
        Localizar = False
        ' nStep is reused here to hold the length of the SQL text, not a step number.
        nStep = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Splits gSQL after its first six characters, so gSQL must start with SELECT. For
            ' example, "SELECT [Codigo do Cliente], ..." becomes "SELECT" + " Top 1" + " [Codigo
            ' do Cliente], ...", which gives "SELECT Top 1 [Codigo do Cliente], ...".
            gSQL = Mid$(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid$(gSQL, 7, nStep - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            ' With pLeRegistro False, the result is True as soon as the query executes, whether or
            ' not it returned rows. The caller then reads drTabela itself.
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then AtribuiValor()
                End If
            Else
                Localizar = True
            End If
        Catch
            ' Any failure in creating the command, executing it or reading shows the error text
            ' and leaves the result False.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' When pFecha is False, the reader and command stay open for the caller. The reader
            ' must be closed before other commands can run on gConn.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns a SELECT of all 28 columns, followed by the given condition and ordering text. The
    ''' column names match the ones AtribuiValor reads by name, so the two must change together.
    ''' Trim removes the trailing space left when pTipoOrdem is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        PreparaSQL = Trim("SELECT [Codigo do Cliente], [Data do Pagamento], [Codigo do Produto2], [Numero da Nota], " & _
                    "Empresa, Periodo, [Data do Abastecimento], Quantidade, [Valor Unitario], [Valor Total], " & _
                    "[Codigo do Conveniado], [Tipo do Movimento], [Placa Letra], [Placa Numero], Historico, " & _
                    "[Valor Pago], [Valor Desconto Unitario], [Numero do Movimento do Caixa], [Numero do Movimento do Caixa Baixa], [Baixado Pela Duplicata], " & _
                    "[Numero da Ilha], Origem, [Data da Baixa], [Numero do Cupom], [Data da Conferencia], " & _
                    "[Numero da Duplicata], Ordem, KM " & _
                    "FROM Baixa_Nota_Abastecimento " & _
                     pCondicao & " " & _
                     pTipoOrdem)
    End Function
#End Region

End Class
