Imports System.Windows.Forms

Public Class cMovimentoCartaFrete
  Dim mEmpresa As Short
  Dim mData As Date
  Dim mPeriodo As Short
  Dim mTipoMovimento As Short
  Dim mNumero As Integer
  Dim mCodigoCliente As Integer
  Dim mNome As String
  Dim mVeiculo As String
  Dim mValorCarta As Decimal
  Dim mValorAbastecimento As Decimal
  Dim mTrocoDinheiroPista As Decimal
  Dim mTrocoDinheiroEscritorio As Decimal
  Dim mTrocoCheque As Decimal
  Dim mNumeroContaCheque As String
  Dim mNumeroMovimentoCaixaInicial As Integer
  Dim mNumeroMovimentoCaixaFinal As Integer

  Dim daTabela As OleDb.OleDbDataAdapter
  Dim drTabela As OleDb.OleDbDataReader
  Dim cmd As OleDb.OleDbCommand

  Property Empresa() As Short
    Get
      Empresa = mEmpresa
    End Get
    Set(ByVal Value As Short)
      mEmpresa = Value
    End Set
  End Property

  Property Data() As Date
    Get
      Data = mData
    End Get
    Set(ByVal Value As Date)
      mData = Value
    End Set
  End Property

  Property Periodo() As Short
    Get
      Periodo = mPeriodo
    End Get
    Set(ByVal Value As Short)
      mPeriodo = Value
    End Set
  End Property

  Property TipoMovimento() As Short
    Get
      TipoMovimento = mTipoMovimento
    End Get
    Set(ByVal Value As Short)
      mTipoMovimento = Value
    End Set
  End Property

  Property Numero() As Integer
    Get
      Numero = mNumero
    End Get
    Set(ByVal Value As Integer)
      mNumero = Value
    End Set
  End Property

  Property CodigoCliente() As Integer
    Get
      CodigoCliente = mCodigoCliente
    End Get
    Set(ByVal Value As Integer)
      mCodigoCliente = Value
    End Set
  End Property

  Property Nome() As String
    Get
      Nome = mNome
    End Get
    Set(ByVal Value As String)
      mNome = Value
    End Set
  End Property

  Property Veiculo() As String
    Get
      Veiculo = mVeiculo
    End Get
    Set(ByVal Value As String)
      mVeiculo = Value
    End Set
  End Property

  Property ValorCarta() As Decimal
    Get
      ValorCarta = mValorCarta
    End Get
    Set(ByVal Value As Decimal)
      mValorCarta = Value
    End Set
  End Property

  Property ValorAbastecimento() As Decimal
    Get
      ValorAbastecimento = mValorAbastecimento
    End Get
    Set(ByVal Value As Decimal)
      mValorAbastecimento = Value
    End Set
  End Property

  Property TrocoDinheiroPista() As Decimal
    Get
      TrocoDinheiroPista = mTrocoDinheiroPista
    End Get
    Set(ByVal Value As Decimal)
      mTrocoDinheiroPista = Value
    End Set
  End Property

  Property TrocoDinheiroEscritorio() As Decimal
    Get
      TrocoDinheiroEscritorio = mTrocoDinheiroEscritorio
    End Get
    Set(ByVal Value As Decimal)
      mTrocoDinheiroEscritorio = Value
    End Set
  End Property

  Property TrocoCheque() As Decimal
    Get
      TrocoCheque = mTrocoCheque
    End Get
    Set(ByVal Value As Decimal)
      mTrocoCheque = Value
    End Set
  End Property

  Property NumeroContaCheque() As String
    Get
      NumeroContaCheque = mNumeroContaCheque
    End Get
    Set(ByVal Value As String)
      mNumeroContaCheque = Value
    End Set
  End Property

  Property NumeroMovimentoCaixaInicial() As Integer
    Get
      NumeroMovimentoCaixaInicial = mNumeroMovimentoCaixaInicial
    End Get
    Set(ByVal Value As Integer)
      mNumeroMovimentoCaixaInicial = Value
    End Set
  End Property

  Property NumeroMovimentoCaixaFinal() As Integer
    Get
      NumeroMovimentoCaixaFinal = mNumeroMovimentoCaixaFinal
    End Get
    Set(ByVal Value As Integer)
      mNumeroMovimentoCaixaFinal = Value
    End Set
  End Property

  ''' <summary>
  ''' Finds one record by its full five-part key (company, date, period, movement type, number). It
  ''' asks for TOP 1 with the first row already read, and copies the columns into the fields only on
  ''' a hit. On a miss the fields keep their previous values and the function returns False.
  ''' </summary>
  Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pTipoMovimento As Short, ByVal pNumero As Integer) As Boolean
    LocalizarCodigo = False
    Dim xCondicao As String
    xCondicao = " WHERE Empresa = " & pEmpresa
    xCondicao = xCondicao & " AND Data = " & PreparaData(pData)
    xCondicao = xCondicao & " AND Periodo = " & pPeriodo
    xCondicao = xCondicao & " AND [Tipo do Movimento] = " & pTipoMovimento
    xCondicao = xCondicao & " AND Numero = " & pNumero
    gSQL = PreparaSQL(xCondicao, "")
    If (Localizar(1, True)) Then
      LocalizarCodigo = True
      AtribuiValor()
    End If
    ' The reader and command are held in the shared fields drTabela and cmd, which the next
    ' Localizar call replaces. They are closed and disposed here so that no reader is left open on
    ' gConn.
    If drTabela IsNot Nothing Then drTabela.Close()
    cmd.Cancel()
    cmd.Dispose()
  End Function

  ''' <summary>
  ''' Steps back one record from the current one, whose key comes from the fields. It reads every
  ''' row of the company dated on or before mData, newest key first, with no TOP and no pre-read. It
  ''' skips rows until it reaches the row equal to the current key, and the row read after that is
  ''' the previous record.
  ''' </summary>
  Public Function LocalizarAnterior() As Boolean
    LocalizarAnterior = False
    Dim xCondicao As String
    Dim xAchei As Boolean = False
    xCondicao = " WHERE Empresa = " & mEmpresa
    xCondicao = xCondicao & " AND Data <= " & PreparaData(mData)
    gSQL = PreparaSQL(xCondicao, "ORDER BY Data DESC, Periodo DESC, [Tipo do Movimento] DESC, Numero DESC")
    If (Localizar(0, False)) Then
      ' Example in descending order: keys (day 5, period 1, type 1, number 3) then (5, 1, 1,
      ' number 2), with the current record at number 3. The first Read matches and sets xAchei,
      ' and the second Read lands on number 2, which is returned. If the current record is last in
      ' this order or is never matched, the result stays False.
      Do While drTabela.Read()
        If Not xAchei Then
          ' Empresa is not compared because the WHERE clause already limits rows to mEmpresa. The
          ' four conditions are joined with And, so every column is evaluated on each row.
          If (drTabela.Item("Data") = mData) And (drTabela.Item("Periodo") = mPeriodo) And (drTabela.Item("Tipo do Movimento") = mTipoMovimento) And (drTabela.Item("Numero") = mNumero) Then
            xAchei = True
          End If
        Else
          ' drTabela is still positioned on the row after the match, and AtribuiValor below reads
          ' that row.
          LocalizarAnterior = True
          Exit Do
        End If
      Loop
    End If
    If LocalizarAnterior Then
      AtribuiValor()
    End If
    If drTabela IsNot Nothing Then drTabela.Close()
    cmd.Cancel()
    cmd.Dispose()
  End Function

  ''' <summary>
  ''' Matches on Nome alone, with no company filter and no ORDER BY. When several rows share the
  ''' name, which one TOP 1 returns is left to the database.
  ''' </summary>
  Public Function LocalizarNome(ByVal pNome As String) As Boolean
    LocalizarNome = False
    gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(pNome), "")
    If (Localizar(1, True)) Then
      LocalizarNome = True
      AtribuiValor()
    End If
    If drTabela IsNot Nothing Then drTabela.Close()
    cmd.Cancel()
    cmd.Dispose()
  End Function

  ''' <summary>
  ''' Uses the company in mEmpresa, so Empresa must be set before calling. Ascending key order with
  ''' TOP 1 yields the company's earliest record.
  ''' </summary>
  Public Function LocalizarPrimeiro() As Boolean
    LocalizarPrimeiro = False
    Dim xCondicao As String
    xCondicao = " WHERE Empresa = " & mEmpresa
    gSQL = PreparaSQL(xCondicao, "ORDER BY Data ASC, Periodo ASC, [Tipo do Movimento] ASC, Numero ASC")
    If (Localizar(1, True)) Then
      LocalizarPrimeiro = True
      AtribuiValor()
    End If
    If drTabela IsNot Nothing Then drTabela.Close()
    cmd.Cancel()
    cmd.Dispose()
  End Function

  ''' <summary>
  ''' Mirror of LocalizarAnterior: rows dated on or after mData in ascending key order. The row read
  ''' right after the one equal to the current key becomes the new current record.
  ''' </summary>
  Public Function LocalizarProximo() As Boolean
    LocalizarProximo = False
    Dim xCondicao As String
    Dim xAchei As Boolean = False
    xCondicao = " WHERE Empresa = " & mEmpresa
    xCondicao = xCondicao & " AND Data >= " & PreparaData(mData)
    gSQL = PreparaSQL(xCondicao, "ORDER BY Data ASC, Periodo ASC, [Tipo do Movimento] ASC, Numero ASC")
    If (Localizar(0, False)) Then
      Do While drTabela.Read()
        If Not xAchei Then
          If (drTabela.Item("Data") = mData) And (drTabela.Item("Periodo") = mPeriodo) And (drTabela.Item("Tipo do Movimento") = mTipoMovimento) And (drTabela.Item("Numero") = mNumero) Then
            xAchei = True
          End If
        Else
          LocalizarProximo = True
          Exit Do
        End If
      Loop
    End If
    If LocalizarProximo Then
      AtribuiValor()
    End If
    If drTabela IsNot Nothing Then drTabela.Close()
    cmd.Cancel()
    cmd.Dispose()
  End Function

  ''' <summary>
  ''' Unlike LocalizarPrimeiro, this takes the company as a parameter. Descending order with TOP 1
  ''' gives the highest key.
  ''' </summary>
  Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
    LocalizarUltimo = False
    Dim xCondicao As String
    xCondicao = " WHERE Empresa = " & pEmpresa
    gSQL = PreparaSQL(xCondicao, "ORDER BY Data DESC, Periodo DESC, [Tipo do Movimento] DESC, Numero DESC")
    If (Localizar(1, True)) Then
      LocalizarUltimo = True
      AtribuiValor()
    End If
    If drTabela IsNot Nothing Then drTabela.Close()
    cmd.Cancel()
    cmd.Dispose()
  End Function

  ''' <summary>
  ''' Inserts the current field values as a new row. Each helper call in mode 1 takes a value and
  ''' the text that follows it, and the final call passes " )" to close the VALUES list. The order
  ''' of these calls must match the column list above. Any error is shown in a message box and the
  ''' function returns False.
  ''' </summary>
  Public Function Incluir() As Boolean
    Incluir = False
    Try
      gSQL = "INSERT INTO MovimentoCartaFrete ( Empresa, Data, Periodo, "
      gSQL = gSQL & "[Tipo do Movimento], Numero, [Codigo do Cliente], Nome, "
      gSQL = gSQL & "Veiculo, [Valor da Carta], [Valor do Abastecimento], "
      gSQL = gSQL & "[Troco em Dinheiro Pista], [Troco em Dinheiro Escritorio], "
      gSQL = gSQL & "[Troco em Cheque], [Numero da Conta do Cheque], "
      gSQL = gSQL & "[Numero do Movimento do Caixa Inicial], "
      gSQL = gSQL & "[Numero do Movimento do Caixa Final] "
      gSQL = gSQL & " ) VALUES ( "
      sqlNumero(1, mEmpresa, ", ")
      sqlData(1, mData, ", ")
      sqlNumero(1, mPeriodo, ", ")
      sqlNumero(1, mTipoMovimento, ", ")
      sqlNumero(1, mNumero, ", ")
      sqlNumero(1, mCodigoCliente, ", ")
      sqlTexto(1, mNome, ", ")
      sqlTexto(1, mVeiculo, ", ")
      sqlValor(1, mValorCarta, ", ")
      sqlValor(1, mValorAbastecimento, ", ")
      sqlValor(1, mTrocoDinheiroPista, ", ")
      sqlValor(1, mTrocoDinheiroEscritorio, ", ")
      sqlValor(1, mTrocoCheque, ", ")
      sqlTexto(1, mNumeroContaCheque, ", ")
      sqlNumero(1, mNumeroMovimentoCaixaInicial, ", ")
      sqlNumero(1, mNumeroMovimentoCaixaFinal, " )")
      ' Success requires the database to report at least one affected row.
      cmd = New OleDb.OleDbCommand(gSQL, gConn)
      If cmd.ExecuteNonQuery > 0 Then
        Incluir = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' The SET list writes every column, key columns included, from the fields, while the WHERE
  ''' clause locates the row by the parameters. This lets a record's key be changed: pass the old
  ''' key as parameters after putting the new values in the properties.
  ''' </summary>
  Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pTipoMovimento As Short, ByVal pNumero As Integer) As Boolean
    Alterar = False
    Try
      gSQL = "UPDATE MovimentoCartaFrete SET "
      ' In mode 2 the helpers take the leading text (column name and, after the first, a comma)
      ' followed by the value.
      sqlNumero(2, "Empresa = ", mEmpresa)
      sqlData(2, ", Data = ", mData)
      sqlNumero(2, ", Periodo = ", mPeriodo)
      sqlNumero(2, ", [Tipo do Movimento] = ", mTipoMovimento)
      sqlNumero(2, ", Numero = ", mNumero)
      sqlNumero(2, ", [Codigo do Cliente] = ", mCodigoCliente)
      sqlTexto(2, ", Nome = ", mNome)
      sqlTexto(2, ", Veiculo = ", mVeiculo)
      sqlValor(2, ", [Valor da Carta] = ", mValorCarta)
      sqlValor(2, ", [Valor do Abastecimento] = ", mValorAbastecimento)
      sqlValor(2, ", [Troco em Dinheiro Pista] = ", mTrocoDinheiroPista)
      sqlValor(2, ", [Troco em Dinheiro Escritorio] = ", mTrocoDinheiroEscritorio)
      sqlValor(2, ", [Troco em Cheque] = ", mTrocoCheque)
      sqlTexto(2, ", [Numero da Conta do Cheque] = ", mNumeroContaCheque)
      sqlNumero(2, ", [Numero do Movimento do Caixa Inicial] = ", mNumeroMovimentoCaixaInicial)
      sqlNumero(2, ", [Numero do Movimento do Caixa Final] = ", mNumeroMovimentoCaixaFinal)
      gSQL = gSQL & " WHERE Empresa = " & pEmpresa
      gSQL = gSQL & " AND Data = " & PreparaData(pData)
      gSQL = gSQL & " AND Periodo = " & pPeriodo
      gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
      gSQL = gSQL & " AND Numero = " & pNumero
      cmd = New OleDb.OleDbCommand(gSQL, gConn)
      If cmd.ExecuteNonQuery > 0 Then
        Alterar = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Deletes by the full key. Returns False both when no row matched and when the command failed.
  ''' </summary>
  Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pTipoMovimento As Short, ByVal pNumero As Integer) As Boolean
    Excluir = False
    Try
      gSQL = "DELETE FROM MovimentoCartaFrete"
      gSQL = gSQL & " WHERE Empresa = " & pEmpresa
      gSQL = gSQL & " AND Data = " & PreparaData(pData)
      gSQL = gSQL & " AND Periodo = " & pPeriodo
      gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
      gSQL = gSQL & " AND Numero = " & pNumero
      cmd = New OleDb.OleDbCommand(gSQL, gConn)
      If cmd.ExecuteNonQuery > 0 Then
        Excluir = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Numbers restart for each company and date, regardless of period or movement type. For example,
  ''' if numbers 1, 2 and 7 exist for the day, the TOP 1 descending query returns 7 and the result
  ''' is 8. With no rows the result stays 1.
  ''' </summary>
  Public Function ProximoNumero(ByVal pEmpresa As Short, ByVal pData As Date) As Integer
    ProximoNumero = 1
    ' This query is built without PreparaSQL but still starts with "SELECT", which
    ' AtualizaRecordset needs in order to insert TOP.
    gSQL = "SELECT Numero FROM MovimentoCartaFrete"
    gSQL = gSQL & " WHERE Empresa = " & pEmpresa
    gSQL = gSQL & "   AND Data = " & PreparaData(pData)
    gSQL = gSQL & " ORDER BY Numero DESC"
    If Localizar(1, True) Then
      ProximoNumero = drTabela.Item("Numero") + 1
    End If
    If drTabela IsNot Nothing Then drTabela.Close()
    cmd.Cancel()
    cmd.Dispose()
  End Function

  ''' <summary>
  ''' Sums Valor da Carta for one company, date, period and movement type. The aggregate always
  ''' yields one row, so no TOP is added, and the row is read at once.
  ''' </summary>
  Public Function TotalPeriodo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pPeriodo As Short, ByVal pTipoMovimento As Short) As Decimal
    TotalPeriodo = 0
    gSQL = "SELECT SUM([Valor da Carta]) as Total FROM MovimentoCartaFrete"
    gSQL = gSQL & " WHERE Empresa = " & pEmpresa
    gSQL = gSQL & " AND Data = " & PreparaData(pData)
    gSQL = gSQL & " AND Periodo = " & pPeriodo
    gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento
    If Localizar(0, True) Then
      ' SUM over zero matching rows returns NULL, and in that case the result stays 0.
      If Not IsDBNull(drTabela.Item("Total")) Then
        TotalPeriodo = drTabela.Item("Total")
      End If
    End If
    If drTabela IsNot Nothing Then drTabela.Close()
    cmd.Dispose()
  End Function

  ''' <summary>
  ''' Fills a DataSet from any caller-supplied SQL into a table named MovimentoCartaFrete. MontaDS
  ''' is assigned only after Fill succeeds, so on an error the message is shown and Nothing is
  ''' returned.
  ''' </summary>
  Public Function MontaDS(ByVal pSQL As String) As DataSet
    Dim dsTabela As New DataSet
    Try
      daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
      daTabela.Fill(dsTabela, "MovimentoCartaFrete")
      MontaDS = dsTabela
    Catch
      MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally

    End Try
  End Function

  ''' <summary>
  ''' The column list must contain every column that AtribuiValor reads. Trim drops the trailing
  ''' space left when no ORDER BY text is passed.
  ''' </summary>
  Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
    PreparaSQL = Trim("SELECT Empresa, Data, Periodo, [Tipo do Movimento], Numero, [Codigo do Cliente], Nome, Veiculo, [Valor da Carta], [Valor do Abastecimento], [Troco em Dinheiro Pista], [Troco em Dinheiro Escritorio], [Troco em Cheque], [Numero da Conta do Cheque], [Numero do Movimento do Caixa Inicial], [Numero do Movimento do Caixa Final] FROM MovimentoCartaFrete " & xCondicao & " " & xTipoOrdem)
  End Function

  ''' <summary>
  ''' Runs the global gSQL and leaves the open reader in drTabela and the command in cmd; the caller
  ''' must close and dispose both. A positive xQtdRegistro inserts TOP after the first six
  ''' characters, and 0 means no limit. With xLeRegistro True, the first row is read and success
  ''' needs a row to exist. With False, success only means the query ran, and the caller drives Read
  ''' itself.
  ''' </summary>
  Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
    AtualizaRecordset = False
    Dim xPosicao As Short = Len(gSQL)
    If xQtdRegistro > 0 Then
      ' Example: "SELECT Empresa, ..." with xQtdRegistro 1 becomes "SELECT" & " TOP 1" & "
      ' Empresa, ...". This depends on gSQL starting with exactly "SELECT", and it rewrites gSQL
      ' in place.
      gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, xPosicao - 6)
    End If
    Try
      cmd = New OleDb.OleDbCommand(gSQL, gConn)
      drTabela = cmd.ExecuteReader()
      If xLeRegistro Then
        If drTabela.Read Then
          AtualizaRecordset = True
        End If
      Else
        AtualizaRecordset = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Function

  ''' <summary>
  ''' The reader must already be positioned on a row. Values arrive as Object and rely on implicit
  ''' conversion to each field's type. Some lines go through property setters and others write
  ''' fields directly, which has the same effect because the setters only store the value.
  ''' </summary>
  Private Sub AtribuiValor()
    Empresa = drTabela.Item("Empresa")
    Data = drTabela.Item("Data")
    Periodo = drTabela.Item("Periodo")
    mTipoMovimento = drTabela.Item("Tipo do Movimento")
    Numero = drTabela.Item("Numero")
    CodigoCliente = drTabela.Item("Codigo do Cliente")
    mNome = drTabela.Item("Nome")
    mVeiculo = drTabela.Item("Veiculo")
    mValorCarta = drTabela.Item("Valor da Carta")
    mValorAbastecimento = drTabela.Item("Valor do Abastecimento")
    mTrocoDinheiroPista = drTabela.Item("Troco em Dinheiro Pista")
    mTrocoDinheiroEscritorio = drTabela.Item("Troco em Dinheiro Escritorio")
    mTrocoCheque = drTabela.Item("Troco em Cheque")
    mNumeroContaCheque = drTabela.Item("Numero da Conta do Cheque")
    mNumeroMovimentoCaixaInicial = drTabela.Item("Numero do Movimento do Caixa Inicial")
    mNumeroMovimentoCaixaFinal = drTabela.Item("Numero do Movimento do Caixa Final")
  End Sub

  ''' <summary>
  ''' Delegates to AtualizaRecordset with the same arguments and passes its result back, so drTabela
  ''' and cmd are left set for the caller to read and release.
  ''' </summary>
  Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
    Localizar = False
    If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
      Localizar = True
    End If
  End Function

End Class
