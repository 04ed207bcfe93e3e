''' <summary>
''' Holds one row of the Movimento_Nota_Abastecimento table in private fields and moves it to and
''' from the database through the shared connection gConn, building each SQL statement as text in
''' the global gSQL. The row is identified by seven columns: Empresa, client code, fill date, note
''' number, Ordem, Codigo do Produto2 and Periodo. Incluir and Alterar write the field values, and
''' Excluir deletes by key. The Localizar* methods run a SELECT through Localizar and
''' AtualizaRecordset, which leave the open reader in drTabela, and then copy the row into the
''' properties with AtribuiValor. Every read path closes that reader and disposes cmd before
''' returning, because the next query replaces both fields. LocalizarProximo and LocalizarAnterior
''' step from whatever key the fields hold at the time, so a record must be loaded before they are
''' called.
''' </summary>
Public Class cMovimentoNotaAbastecimento

    Private mEmpresa As Short
    Private mCodigoCliente As Integer
    Private mDataAbastecimento As Date
    Private mNumeroNota As Integer
    Private mCodigoProduto2 As Integer
    Private mPeriodo As String
    Private mQuantidade As Decimal
    Private mValorUnitario As Decimal
    Private mValorTotal As Decimal
    Private mCodigoConveniado As Integer
    Private mTipoMovimento As String
    Private mPlacaLetra As String
    Private mPlacaNumero As String
    Private mHistorico As String
    Private mNumeroCupom As Integer
    Private mValorDescontoUnitario As Decimal
    Private mNumeroMovimentoCaixa As Integer
    Private mBaixadoPelaDuplicata As Boolean
    Private mNumeroIlha As Integer
    Private mOrigem As String
    Private mDataConferencia As Date
    Private mOrdem As Short
    Private mKM As Decimal

    ''' <summary>
    ''' Filled only by MontaDS, and a new adapter is created on each call.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Current reader set by AtualizaRecordset and read by AtribuiValor and by the callers' loops;
    ''' each public method closes it, since only one can be open per command.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    ''' <summary>
    ''' Command last created by a query or write method; every method that creates it disposes it
    ''' before returning.
    ''' </summary>
    Private cmd As OleDb.OleDbCommand

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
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

    Public Property DataAbastecimento() As Date
        Get
            DataAbastecimento = mDataAbastecimento
        End Get
        Set(ByVal Value As Date)
            mDataAbastecimento = Value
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

    Public Property CodigoProduto2() As Integer
        Get
            CodigoProduto2 = mCodigoProduto2
        End Get
        Set(ByVal Value As Integer)
            mCodigoProduto2 = Value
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

    Public Property NumeroCupom() As Integer
        Get
            NumeroCupom = mNumeroCupom
        End Get
        Set(ByVal Value As Integer)
            mNumeroCupom = Value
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

    Public Property BaixadoPelaDuplicata() As Boolean
        Get
            BaixadoPelaDuplicata = mBaixadoPelaDuplicata
        End Get
        Set(ByVal Value As Boolean)
            mBaixadoPelaDuplicata = Value
        End Set
    End Property

    Public Property NumeroIlha() As Integer
        Get
            NumeroIlha = mNumeroIlha
        End Get
        Set(ByVal Value As Integer)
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

    Public Property DataConferencia() As Date
        Get
            DataConferencia = mDataConferencia
        End Get
        Set(ByVal Value As Date)
            mDataConferencia = Value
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

    ''' <summary>
    ''' The parameters carry the key of the row as it is now, and the SET list takes the new values
    ''' from the fields, so key columns such as Ordem or Periodo can be changed in the same call.
    ''' Returns True only if the database reports at least one affected row. On a database error it
    ''' shows a message box and returns False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigoCliente As Integer, ByVal pDataAbastecimento As Date, ByVal pNumeroNota As Integer, ByVal pOrdem As Short, ByVal pCodigoProduto2 As Integer, ByVal pPeriodo As String) As Boolean
        Alterar = False
        Try
            ' The helper calls below add the SET list to gSQL in mode 2, with the column text
            ' passed ahead of the value and a leading comma on every column after the first.
            gSQL = "UPDATE Movimento_Nota_Abastecimento SET "
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", [Codigo do Cliente] = ", CStr(mCodigoCliente))
            sqlData(2, ", [Data do Abastecimento] = ", CStr(mDataAbastecimento))
            sqlNumero(2, ", [Numero da Nota] = ", CStr(mNumeroNota))
            sqlNumero(2, ", [Codigo do Produto2] = ", CStr(mCodigoProduto2))
            sqlTexto(2, ", Periodo = ", mPeriodo)
            sqlValor(2, ", Quantidade = ", CStr(mQuantidade))
            sqlValor(2, ", [Valor Unitario] = ", CStr(mValorUnitario))
            sqlValor(2, ", [Valor Total] = ", CStr(mValorTotal))
            sqlNumero(2, ", [Codigo do Conveniado] = ", CStr(mCodigoConveniado))
            sqlTexto(2, ", [Tipo do Movimento] = ", mTipoMovimento)
            sqlTexto(2, ", [Placa Letra] = ", mPlacaLetra)
            sqlTexto(2, ", [Placa Numero] = ", mPlacaNumero)
            sqlTexto(2, ", Historico = ", mHistorico)
            sqlNumero(2, ", [Numero do Cupom] = ", CStr(mNumeroCupom))
            sqlValor(2, ", [Valor Desconto Unitario] = ", CStr(mValorDescontoUnitario))
            sqlNumero(2, ", [Numero do Movimento do Caixa] = ", CStr(mNumeroMovimentoCaixa))
            sqlBoolean(2, ", [Baixado Pela Duplicata] = ", CStr(mBaixadoPelaDuplicata))
            sqlNumero(2, ", [Numero da Ilha] = ", CStr(mNumeroIlha))
            sqlTexto(2, ", Origem = ", mOrigem)
            sqlData(2, ", [Data da Conferencia] = ", CStr(mDataConferencia))
            sqlNumero(2, ", Ordem = ", CStr(mOrdem))
            sqlValor(2, ", KM = ", CStr(mKM))
            ' The WHERE clause is built from the parameters, not the fields, so it still matches
            ' the stored row after the fields have been edited.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Codigo do Cliente] = " & pCodigoCliente
            gSQL = gSQL & " AND [Data do Abastecimento] = " & PreparaData(pDataAbastecimento)
            gSQL = gSQL & " AND [Numero da Nota] = " & pNumeroNota
            ' Ordem goes through PreparaTexto here, although Incluir writes it with sqlNumero; the
            ' same pattern appears in Excluir and LocalizarCodigo.
            gSQL = gSQL & " AND Ordem = " & PreparaTexto(CStr(pOrdem))
            gSQL = gSQL & " AND [Codigo do Produto2] = " & pCodigoProduto2
            gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the affected row count, so zero, meaning no row with that
            ' key, leaves the result False without raising an error.
            If cmd.ExecuteNonQuery > 0 Then Alterar = True
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the full seven-column key given as parameters and ignores the fields. Returns
    ''' True when at least one row was removed, and on an error it shows a message box and returns
    ''' False.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigoCliente As Integer, ByVal pDataAbastecimento As Date, ByVal pNumeroNota As Integer, ByVal pOrdem As Short, ByVal pCodigoProduto2 As Integer, ByVal pPeriodo As String) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Movimento_Nota_Abastecimento"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Codigo do Cliente] = " & pCodigoCliente
            gSQL = gSQL & " AND [Data do Abastecimento] = " & PreparaData(pDataAbastecimento)
            gSQL = gSQL & " AND [Numero da Nota] = " & pNumeroNota
            gSQL = gSQL & " AND Ordem = " & PreparaTexto(CStr(pOrdem))
            gSQL = gSQL & " AND [Codigo do Produto2] = " & pCodigoProduto2
            gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then Excluir = True
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any row of the company references the given product code in the Codigo do
    ''' Produto2 column, which can be used to check whether a product is still in use.
    ''' </summary>
    Public Function ExisteProduto(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        Dim pCondicao As String
        ExisteProduto = False
        ' pCondicao starts as Nothing, and VB string concatenation treats Nothing as an empty
        ' string, so the clause begins cleanly with WHERE.
        pCondicao = pCondicao & " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & "   AND [Codigo do Produto2] = " & pCodigoProduto
        gSQL = PreparaSQL(pCondicao, "")
        ' TOP 1 with an immediate Read makes the result True exactly when at least one matching
        ' row exists. No fields are loaded from that row.
        ExisteProduto = Localizar(1, True)
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Inserts a row from the current field values, with all 23 columns listed explicitly. The
    ''' VALUES list must follow the column order of the INSERT header line by line.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO Movimento_Nota_Abastecimento ( Empresa, [Codigo do Cliente], "
            gSQL = gSQL & "[Data do Abastecimento], [Numero da Nota], [Codigo do Produto2], "
            gSQL = gSQL & "Periodo, Quantidade, [Valor Unitario], [Valor Total], "
            gSQL = gSQL & "[Codigo do Conveniado], [Tipo do Movimento], [Placa Letra], "
            gSQL = gSQL & "[Placa Numero], Historico, [Numero do Cupom], "
            gSQL = gSQL & "[Valor Desconto Unitario], [Numero do Movimento do Caixa], "
            gSQL = gSQL & "[Baixado Pela Duplicata], [Numero da Ilha], Origem, "
            gSQL = gSQL & "[Data da Conferencia], Ordem, KM ) VALUES ( "
            ' In mode 1 each helper is passed the value first and then the separator. The last
            ' call passes the closing parenthesis instead of a comma.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mCodigoCliente), ", ")
            sqlData(1, CStr(mDataAbastecimento), ", ")
            sqlNumero(1, CStr(mNumeroNota), ", ")
            sqlNumero(1, CStr(mCodigoProduto2), ", ")
            sqlTexto(1, mPeriodo, ", ")
            sqlValor(1, CStr(mQuantidade), ", ")
            sqlValor(1, CStr(mValorUnitario), ", ")
            sqlValor(1, CStr(mValorTotal), ", ")
            sqlNumero(1, CStr(mCodigoConveniado), ", ")
            sqlTexto(1, mTipoMovimento, ", ")
            sqlTexto(1, mPlacaLetra, ", ")
            sqlTexto(1, mPlacaNumero, ", ")
            sqlTexto(1, mHistorico, ", ")
            sqlNumero(1, CStr(mNumeroCupom), ", ")
            sqlValor(1, CStr(mValorDescontoUnitario), ", ")
            sqlNumero(1, CStr(mNumeroMovimentoCaixa), ", ")
            sqlBoolean(1, CStr(mBaixadoPelaDuplicata), ", ")
            sqlNumero(1, CStr(mNumeroIlha), ", ")
            sqlTexto(1, mOrigem, ", ")
            sqlData(1, CStr(mDataConferencia), ", ")
            sqlNumero(1, CStr(mOrdem), ", ")
            sqlValor(1, CStr(mKM), " )")
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' Success means the provider reported at least one inserted row. A key violation or a
            ' type error goes to the Catch block, which shows a message box and returns False.
            If cmd.ExecuteNonQuery > 0 Then Incluir = True
        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Moves to the row just before the loaded one in the descending key order. It reads every row
    ''' of the company dated on or before the current fill date, skips rows until it meets the
    ''' current full key, and then stops on the row after it.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim pCondicao As String
        Dim pAchou As Boolean
        LocalizarAnterior = False
        pAchou = False
        pCondicao = " WHERE Empresa = " & mEmpresa
        ' The filter uses <= rather than <, so the current record and others on the same date are
        ' included. Same-day ordering then falls to Periodo, note number, Ordem, client and
        ' product.
        pCondicao = pCondicao & " AND [Data do Abastecimento] <= " & PreparaData(mDataAbastecimento)
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Data do Abastecimento] DESC, Periodo DESC, [Numero da Nota] DESC, Ordem DESC, [Codigo do Cliente] DESC, [Codigo do Produto2] DESC")
        ' Zero rows with no pre-read leave the reader before the first row, so the loop below does
        ' its own Read calls.
        If Localizar(0, False) Then
            Do While drTabela.Read
                If pAchou = False Then
                    ' The current record is matched on six key columns, without Empresa, because
                    ' the WHERE clause already fixes it. If the loaded key does not exist in the
                    ' table, pAchou never becomes True and the method returns False.
                    If drTabela("Data do Abastecimento") = mDataAbastecimento And drTabela("Periodo") = mPeriodo And drTabela("Numero da Nota") = mNumeroNota And drTabela("Ordem") = mOrdem And drTabela("Codigo do Cliente") = mCodigoCliente And drTabela("Codigo do Produto2") = mCodigoProduto2 Then
                        pAchou = True
                    End If
                Else
                    ' This branch runs on the first row read after the match. If the match was the
                    ' last row, meaning the oldest record, the loop ends and the result stays
                    ' False.
                    LocalizarAnterior = True
                    Exit Do
                End If
            Loop
        End If
        ' The fields are overwritten only on success. On failure they keep the old record, so the
        ' caller remains positioned where it was.
        If LocalizarAnterior = True Then AtribuiValor()
        If Not drTabela Is Nothing Then drTabela.Close()
        ' Cancelling before Dispose stops the command from waiting on rows left unread in the
        ' result set.
        cmd.Cancel()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Loads the single row with the given seven-part key into the fields. Returns False and leaves
    ''' the fields unchanged when no row matches.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigoCliente As Integer, ByVal pDataAbastecimento As Date, ByVal pNumeroNota As Integer, ByVal pOrdem As Short, ByVal pCodigoProduto2 As Integer, ByVal pPeriodo As String) As Boolean
        Dim pCondicao As String
        LocalizarCodigo = False
        pCondicao = " WHERE Empresa = " & pEmpresa
        pCondicao = pCondicao & " AND [Codigo do Cliente] = " & pCodigoCliente
        pCondicao = pCondicao & " AND [Data do Abastecimento] = " & PreparaData(pDataAbastecimento)
        pCondicao = pCondicao & " AND [Numero da Nota] = " & pNumeroNota
        pCondicao = pCondicao & " AND Ordem = " & PreparaTexto(CStr(pOrdem))
        pCondicao = pCondicao & " AND [Codigo do Produto2] = " & pCodigoProduto2
        pCondicao = pCondicao & " AND Periodo = " & PreparaTexto(pPeriodo)
        gSQL = PreparaSQL(pCondicao, "")
        If Localizar(1, True) Then
            LocalizarCodigo = True
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Uses mEmpresa, so Empresa must be set before the call. With ascending order and TOP 1 it
    ''' loads the oldest record: the earliest date first, then the lowest Periodo, note, Ordem,
    ''' client and product.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim pCondicao As String
        LocalizarPrimeiro = False
        pCondicao = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Data do Abastecimento] ASC, Periodo ASC, [Numero da Nota] ASC, Ordem ASC, [Codigo do Cliente] ASC, [Codigo do Produto2] ASC")
        If Localizar(1, True) Then
            LocalizarPrimeiro = True
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior in ascending order. It scans rows dated on or after the current
    ''' date, finds the current key, and takes the following row.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim pCondicao As String
        Dim pAchou As Boolean
        LocalizarProximo = False
        pAchou = False
        pCondicao = " WHERE Empresa = " & mEmpresa
        pCondicao = pCondicao & " AND [Data do Abastecimento] >= " & PreparaData(mDataAbastecimento)
        ' This sort key must match the one in LocalizarPrimeiro and LocalizarUltimo so that
        ' stepping forward and back visits records in the same sequence.
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Data do Abastecimento] ASC, Periodo ASC, [Numero da Nota] ASC, Ordem ASC, [Codigo do Cliente] ASC, [Codigo do Produto2] ASC")
        If Localizar(0, False) Then
            Do While drTabela.Read
                If pAchou = False Then
                    If drTabela("Data do Abastecimento") = mDataAbastecimento And drTabela("Periodo") = mPeriodo And drTabela("Numero da Nota") = mNumeroNota And drTabela("Ordem") = mOrdem And drTabela("Codigo do Cliente") = mCodigoCliente And drTabela("Codigo do Produto2") = mCodigoProduto2 Then
                        pAchou = True
                    End If
                Else
                    ' Reached only on the row after the match. When the current record is the
                    ' newest, the method returns False and the fields stay as they were.
                    LocalizarProximo = True
                    Exit Do
                End If
            Loop
        End If
        If LocalizarProximo = True Then AtribuiValor()
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Takes the company as a parameter, unlike LocalizarPrimeiro, which reads mEmpresa. The
    ''' descending order with TOP 1 loads the newest record.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        Dim pCondicao As String
        LocalizarUltimo = False
        pCondicao = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(pCondicao, "ORDER BY [Data do Abastecimento] DESC, Periodo DESC, [Numero da Nota] DESC, Ordem DESC, [Codigo do Cliente] DESC, [Codigo do Produto2] DESC")
        If Localizar(1, True) Then
            LocalizarUltimo = True
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Runs any caller-supplied SELECT and returns the rows in a DataSet, in a table named
    ''' Movimento_Nota_Abastecimento. On failure it shows the error and returns Nothing, so callers
    ''' must check for Nothing before use.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim dsTabela As New DataSet
        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "Movimento_Nota_Abastecimento")
            MontaDS = dsTabela
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the earliest fill date as a string. The filter covers all clients of the company
    ''' when pCodigoCliente is 0 or negative, and one client otherwise.
    ''' </summary>
    Public Function PrimeiraData(ByVal pEmpresa As Short, ByVal pCodigoCliente As Integer) As String
        ' Stays an empty string when there are no rows or the date is null. Otherwise the implicit
        ' Date-to-String conversion formats the date with the current culture.
        PrimeiraData = ""
        gSQL = "SELECT [Data do Abastecimento]"
        gSQL = gSQL & "  FROM Movimento_Nota_Abastecimento"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        If pCodigoCliente > 0 Then
            gSQL = gSQL & "   AND [Codigo do Cliente] = " & pCodigoCliente
        End If
        gSQL = gSQL & " ORDER BY [Data do Abastecimento] ASC"
        If Localizar(1, True) Then
            If Not IsDBNull(drTabela("Data do Abastecimento")) Then
                PrimeiraData = drTabela("Data do Abastecimento")
            End If
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    Public Function ProximaOrdem(ByVal pEmpresa As Short, ByVal pDataAbastecimento As Date, ByVal pPeriodo As String, ByVal pNumeroNota As Integer) As Integer
        ProximaOrdem = 1
        gSQL = "SELECT Ordem FROM Movimento_Nota_Abastecimento"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & " AND [Data do Abastecimento] = " & PreparaData(pDataAbastecimento)
        gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
        gSQL = gSQL & " AND [Numero da Nota] = " & pNumeroNota
        gSQL = gSQL & " ORDER BY Ordem DESC"
        If Localizar(1, True) Then ProximaOrdem = drTabela("Ordem") + 1
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Note numbers are numbered per company and fill date only, across all periods. If the highest
    ''' note that day is 17, the result is 18. A day with no notes gives 1.
    ''' </summary>
    Public Function ProximoNumeroNota(ByVal pEmpresa As Short, ByVal pDataAbastecimento As Date) As Integer
        ProximoNumeroNota = 1
        gSQL = "SELECT [Numero da Nota] FROM Movimento_Nota_Abastecimento"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & "   AND [Data do Abastecimento] = " & PreparaData(pDataAbastecimento)
        gSQL = gSQL & " ORDER BY [Numero da Nota] DESC"
        If Localizar(1, True) Then ProximoNumeroNota = drTabela("Numero da Nota") + 1
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Sums Valor Total for one company, date, Periodo and movement type. The result is 0 when no
    ''' rows match.
    ''' </summary>
    Public Function TotalPeriodo(ByVal pEmpresa As Short, ByVal pDataAbastecimento As Date, ByVal pPeriodo As String, ByVal pTipoMovimento As String) As Decimal
        TotalPeriodo = 0
        gSQL = "SELECT SUM([Valor Total]) as Total FROM Movimento_Nota_Abastecimento"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & " AND [Data do Abastecimento] = " & PreparaData(pDataAbastecimento)
        gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
        gSQL = gSQL & " AND [Tipo do Movimento] = " & PreparaTexto(pTipoMovimento)
        ' An aggregate always returns exactly one row, so no TOP is added (count 0) and the row is
        ' read at once.
        If Localizar(0, True) Then
            ' SUM over zero rows yields NULL rather than 0, hence the DBNull check before the
            ' assignment.
            If Not IsDBNull(drTabela("Total")) Then
                TotalPeriodo = drTabela("Total")
            End If
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Copies the reader's current row into the properties. The caller must already have advanced
    ''' the reader onto a row. Only the placa, historico, cupom, discount and conference-date
    ''' columns are checked for DBNull. A null in any other column makes the conversion throw.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela("Empresa")
        CodigoCliente = drTabela("Codigo do Cliente")
        DataAbastecimento = drTabela("Data do Abastecimento")
        NumeroNota = drTabela("Numero da Nota")
        CodigoProduto2 = drTabela("Codigo do Produto2")
        Periodo = drTabela("Periodo")
        Quantidade = drTabela("Quantidade")
        ValorUnitario = drTabela("Valor Unitario")
        ValorTotal = drTabela("Valor Total")
        CodigoConveniado = drTabela("Codigo do Conveniado")
        TipoMovimento = drTabela("Tipo do Movimento")
        If IsDBNull(drTabela("Placa Letra")) Then
            PlacaLetra = ""
        Else
            PlacaLetra = drTabela("Placa Letra")
        End If
        If IsDBNull(drTabela("Placa Numero")) Then
            PlacaNumero = ""
        Else
            PlacaNumero = drTabela("Placa Numero")
        End If
        If IsDBNull(drTabela("Historico")) Then
            Historico = ""
        Else
            Historico = drTabela("Historico")
        End If
        If IsDBNull(drTabela("Numero do Cupom")) Then
            NumeroCupom = 0
        Else
            NumeroCupom = drTabela("Numero do Cupom")
        End If
        If IsDBNull(drTabela("Valor Desconto Unitario")) Then
            ValorDescontoUnitario = 0
        Else
            ValorDescontoUnitario = drTabela("Valor Desconto Unitario")
        End If
        NumeroMovimentoCaixa = drTabela("Numero do Movimento do Caixa")
        BaixadoPelaDuplicata = drTabela("Baixado Pela Duplicata")
        NumeroIlha = drTabela("Numero da Ilha")
        Origem = drTabela("Origem")
        If IsDBNull(drTabela("Data da Conferencia")) Then
            ' A null conference date becomes a time-only value, which as a .NET Date is midnight
            ' of 1 January of year 1, so it can be told apart from a real date.
            DataConferencia = CDate("00:00:00")
        Else
            DataConferencia = drTabela("Data da Conferencia")
        End If
        Ordem = drTabela("Ordem")
        KM = drTabela("KM")
    End Sub

    ''' <summary>
    ''' Opens a reader on gSQL and stores it in drTabela and cmd for the caller. A pQtdRegistro
    ''' above 0 inserts TOP n right after the first six characters, so gSQL must begin with SELECT.
    ''' With pLeRegistro True it reads the first row and returns whether one existed. With False it
    ''' returns True as soon as the reader opens. Errors are shown in a message box and return
    ''' False.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
        AtualizaRecordset = False
        Dim pTamanho As Short
        pTamanho = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Example: "SELECT Ordem FROM ..." with a count of 1 becomes "SELECT TOP 1 Ordem FROM
            ' ...". The Mid starting at position 7 keeps the original leading space after SELECT.
            ' gSQL itself is rewritten, so the global afterwards holds the statement that was
            ' actually run.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & pQtdRegistro & Mid(gSQL, 7, pTamanho - 6)
        End If
        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then AtualizaRecordset = True
            Else
                AtualizaRecordset = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Thin entry point used by every read method. It passes the arguments through and returns the
    ''' same success flag.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
        Localizar = False
        If AtualizaRecordset(pQtdRegistro, pLeRegistro) Then Localizar = True
    End Function

    ''' <summary>
    ''' Builds the full-column SELECT that AtribuiValor expects, so every column AtribuiValor reads
    ''' must be listed here. The condition and the ORDER BY text are appended as given, and Trim
    ''' removes the trailing space left when the ordering is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim pSQL As String
        pSQL = Trim("SELECT Empresa, [Codigo do Cliente], [Data do Abastecimento], " & _
            "[Numero da Nota], [Codigo do Produto2], Periodo, Quantidade, [Valor Unitario], " & _
            "[Valor Total], [Codigo do Conveniado], [Tipo do Movimento], [Placa Letra], " & _
            "[Placa Numero], Historico, [Numero do Cupom], [Valor Desconto Unitario], " & _
            "[Numero do Movimento do Caixa], [Baixado Pela Duplicata], [Numero da Ilha], Origem, " & _
            "[Data da Conferencia], Ordem, KM " & _
            "FROM Movimento_Nota_Abastecimento " & pCondicao & " " & pTipoOrdem)
        PreparaSQL = pSQL
    End Function

End Class
