Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cVeiculoCliente

  ''' <summary>
  ''' The fields mirror one VeiculoCliente row, keyed by the pair of client code and vehicle code;
  ''' the navigation methods read that pair to find neighbouring rows.
  ''' </summary>
  Private mCodigoCliente As Integer
  Private mCodigoVeiculo As Short
  Private mNome As String
  Private mAno As Short
  Private mCor As String
  Private mPlacaLetra As String
  Private mPlacaNumero As Short

  ''' <summary>
  ''' drTabela is opened by AtualizaRecordset and left open; each public finder closes it and
  ''' disposes cmd itself.
  ''' </summary>
  Private daTabela As OleDb.OleDbDataAdapter
  Private drTabela As OleDb.OleDbDataReader
  Private cmd As OleDb.OleDbCommand

  Public Property CodigoCliente() As Integer
    Get
      CodigoCliente = mCodigoCliente
    End Get
    Set(ByVal Value As Integer)
      mCodigoCliente = Value
    End Set
  End Property

  Public Property CodigoVeiculo() As Short
    Get
      CodigoVeiculo = mCodigoVeiculo
    End Get
    Set(ByVal Value As Short)
      mCodigoVeiculo = Value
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

  Public Property Ano() As Short
    Get
      Ano = mAno
    End Get
    Set(ByVal Value As Short)
      mAno = Value
    End Set
  End Property

  Public Property Cor() As String
    Get
      Cor = mCor
    End Get
    Set(ByVal Value As String)
      mCor = Value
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

  Public Property PlacaNumero() As Short
    Get
      PlacaNumero = mPlacaNumero
    End Get
    Set(ByVal Value As Short)
      mPlacaNumero = Value
    End Set
  End Property

  ''' <summary>
  ''' Finds the row with the exact key pair. Localizar has already read the first row, so
  ''' AtribuiValor copies it directly; when no row matches, the method returns False and the fields
  ''' are left unchanged.
  ''' </summary>
  Public Function LocalizarCodigo(ByVal pCodigoCliente As Integer, ByVal pCodigoVeiculo As Short) As Boolean

    Dim xWhere As String
    LocalizarCodigo = False

    xWhere = " WHERE [Codigo do Cliente] = " & pCodigoCliente
    xWhere = xWhere & " AND [Codigo do Veiculo] = " & pCodigoVeiculo

    gSQL = PreparaSQL(xWhere, "")
    Try
      If (Localizar(1, True)) Then
        LocalizarCodigo = True
        AtribuiValor()
      End If
    Finally
      If drTabela IsNot Nothing Then drTabela.Close()
      cmd.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' Finds the row just before the current key in (client, vehicle) order. The query takes up to 50
  ''' rows at or below the current key in descending order, scans until it meets the current row,
  ''' and returns the row after it: for current (10,3) and rows (10,3), (10,2), (9,7) the result is
  ''' (10,2).
  ''' </summary>
  Public Function LocalizarAnterior() As Boolean

    Dim xWhere As String
    Dim xCont As Boolean

    LocalizarAnterior = False
    xCont = False

    xWhere = " WHERE ([Codigo do Cliente] = " & mCodigoCliente & " AND [Codigo do Veiculo] <= " & mCodigoVeiculo & ") OR [Codigo do Cliente] < " & mCodigoCliente
    gSQL = PreparaSQL(xWhere, "ORDER BY [Codigo do Cliente] DESC, [Codigo do Veiculo] DESC")
    Try
      ' No row is read here, so the loop sees the first row and can compare it. If the current key
      ' is not among the rows returned, xCont never becomes True and the method returns False.
      If (Localizar(50, False)) Then
        Do While (drTabela.Read())
          If Not (xCont) Then
            If (drTabela("Codigo do Cliente") = mCodigoCliente) And (drTabela("Codigo do Veiculo") = mCodigoVeiculo) Then
              xCont = True
            End If
          Else
            LocalizarAnterior = True
            AtribuiValor()
            Exit Do
          End If
        Loop
      End If
    Finally
      If drTabela IsNot Nothing Then drTabela.Close()
      cmd.Dispose()
    End Try

  End Function

  Public Function LocalizarNome(ByVal pCodigoCliente As Integer, ByVal pNome As String) As Boolean

    Dim xWhere As String
    LocalizarNome = False

    xWhere = " WHERE [Codigo do Cliente] = " & pCodigoCliente
    xWhere = xWhere & " AND Nome = " & PreparaTexto(pNome)

    gSQL = PreparaSQL(xWhere, "")

    Try
      If (Localizar(1, True)) Then
        LocalizarNome = True
        AtribuiValor()
      End If
    Finally
      If drTabela IsNot Nothing Then drTabela.Close()
      cmd.Dispose()
    End Try

  End Function

  Public Function LocalizarPrimeiro() As Boolean

    LocalizarPrimeiro = False

    gSQL = PreparaSQL("", "ORDER BY [Codigo do Cliente] ASC, [Codigo do Veiculo] ASC")
    Try
      If (Localizar(1, True)) Then
        LocalizarPrimeiro = True
        AtribuiValor()
      End If
    Finally
      If drTabela IsNot Nothing Then drTabela.Close()
      cmd.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' Uses the same scan as LocalizarAnterior in ascending order: for current (10,3) and rows
  ''' (10,3), (10,5), (11,1) it returns (10,5).
  ''' </summary>
  Public Function LocalizarProximo() As Boolean

    Dim xWhere As String
    Dim xCont As Boolean

    LocalizarProximo = False
    xCont = False

    xWhere = " WHERE ([Codigo do Cliente] = " & mCodigoCliente & " AND [Codigo do Veiculo] >= " & mCodigoVeiculo & ") OR [Codigo do Cliente] > " & mCodigoCliente
    gSQL = PreparaSQL(xWhere, "ORDER BY [Codigo do Cliente] ASC, [Codigo do Veiculo] ASC")

    Try
      If (Localizar(50, False)) Then
        Do While (drTabela.Read())
          If Not (xCont) Then
            If (drTabela("Codigo do Cliente") = mCodigoCliente) And (drTabela("Codigo do Veiculo") = mCodigoVeiculo) Then
              xCont = True
            End If
          Else
            LocalizarProximo = True
            AtribuiValor()
            Exit Do
          End If
        Loop
      End If
    Finally
      If drTabela IsNot Nothing Then drTabela.Close()
      cmd.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' Returns one more than the highest vehicle code below 9999 for the client, or 1 when the client
  ''' has none; codes 1, 2 and 5 give 6. The fields are not changed, and unlike the other finders no
  ''' Try block surrounds the close.
  ''' </summary>
  Public Function LocalizarProximoCodigo(ByVal pCodigoCliente As Integer) As Integer

    Dim xWhere As String
    LocalizarProximoCodigo = 1

    xWhere = " WHERE [Codigo do Cliente] = " & pCodigoCliente
    xWhere = xWhere & " AND [Codigo do Veiculo] < " & 9999

    gSQL = PreparaSQL(xWhere, "ORDER BY [Codigo do Veiculo] DESC")
    If (Localizar(1, True)) Then
      LocalizarProximoCodigo = drTabela("Codigo do Veiculo") + 1
    End If

    If drTabela IsNot Nothing Then drTabela.Close()
    cmd.Dispose()

  End Function

  Public Function LocalizarUltimo() As Boolean

    LocalizarUltimo = False

    gSQL = PreparaSQL("", "ORDER BY [Codigo do Cliente] DESC, [Codigo do Veiculo] DESC")
    Try
      If (Localizar(1, True)) Then
        LocalizarUltimo = True
        AtribuiValor()
      End If
    Finally
      If drTabela IsNot Nothing Then drTabela.Close()
      cmd.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' Inserts the current fields as a new row and returns True only if a row was written. Errors
  ''' show a generic dialog and return False; the value calls must keep the column-list order.
  ''' </summary>
  Public Function Incluir() As Boolean

    Incluir = False
    Try
      gSQL = "INSERT INTO VeiculoCliente ( [Codigo do Cliente], [Codigo do Veiculo], Nome, Ano, Cor, "
      gSQL = gSQL & "[Placa Letra], [Placa Numero] ) VALUES ( "
      sqlNumero(1, mCodigoCliente, ", ")
      sqlNumero(1, mCodigoVeiculo, ", ")
      sqlTexto(1, mNome, ", ")
      sqlNumero(1, mAno, ", ")
      sqlTexto(1, mCor, ", ")
      sqlTexto(1, mPlacaLetra, ", ")
      sqlNumero(1, mPlacaNumero, " )")
      cmd = New oleDbCommand(gSQL, gConn)
      If cmd.ExecuteNonQuery > 0 Then
        Incluir = True
      End If
    Catch
      MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", _
        MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' Updates the row identified by the parameter pair. The SET list includes both key columns, so
  ''' properties holding a different key move the row to that key. Returns True only when a row was
  ''' affected.
  ''' </summary>
  Public Function Alterar(ByVal pCodigoCliente As Integer, ByVal pCodigoVeiculo As Short) As Boolean

    Alterar = False
    Try
      gSQL = "UPDATE VeiculoCliente SET "
      sqlNumero(2, "[Codigo do Cliente] = ", mCodigoCliente)
      sqlNumero(2, ", [Codigo do Veiculo] = ", mCodigoVeiculo)
      sqlTexto(2, ", Nome = ", mNome)
      sqlNumero(2, ", Ano = ", mAno)
      sqlTexto(2, ", Cor = ", mCor)
      sqlTexto(2, ", [Placa Letra] = ", mPlacaLetra)
      sqlNumero(2, ", [Placa Numero] = ", mPlacaNumero)
      gSQL = gSQL & " WHERE [Codigo do Cliente] = " & pCodigoCliente
      gSQL = gSQL & " AND [Codigo do Veiculo] = " & pCodigoVeiculo
      cmd = New oleDbCommand(gSQL, gConn)
      If cmd.ExecuteNonQuery > 0 Then
        Alterar = True
      End If
    Catch
      MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", _
        MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' Deletes by the key pair; no matching row returns False without a message, while an exception
  ''' shows a dialog.
  ''' </summary>
  Public Function Excluir(ByVal pCodigoCliente As Integer, ByVal pCodigoVeiculo As Short) As Boolean

    Excluir = False
    Try
      gSQL = "DELETE FROM VeiculoCliente"
      gSQL = gSQL & " WHERE [Codigo do Cliente] = " & pCodigoCliente
      gSQL = gSQL & " AND [Codigo do Veiculo] = " & pCodigoVeiculo
      cmd = New oleDbCommand(gSQL, gConn)
      If cmd.ExecuteNonQuery > 0 Then
        Excluir = True
      End If
    Catch
      MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", _
        MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' Fills a DataSet table named VeiculoCliente from any query; on error a dialog is shown and
  ''' Nothing is returned.
  ''' </summary>
  Public Function MontaDS(ByVal pSQL As String) As DataSet

    Dim ds As New DataSet

    Try
      daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
      daTabela.Fill(ds, "VeiculoCliente")
      MontaDS = ds
    Catch
      MessageBox.Show(Err.Description, "Erro: MontaDS", _
        MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally

    End Try

  End Function

    ''' <summary>
    ''' Builds the SELECT with the fixed column list; the result must start with SELECT because
    ''' AtualizaRecordset splices TOP in after its first six characters.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

    PreparaSQL = Trim("SELECT [Codigo do Cliente], [Codigo do Veiculo], Nome, Ano, Cor, [Placa Letra], [Placa Numero] FROM VeiculoCliente " & pCondicao & " " & pTipoOrdem)

  End Function
  ''' <summary>
  ''' Executes gSQL as a reader with TOP xQtdRegistro inserted, for example Top 50 for the neighbour
  ''' scans. With xLeRegistro it reads the first row and returns True only if one exists; otherwise
  ''' the reader is left before the first row. The reader stays open for the caller to use and
  ''' close, and errors show a dialog and return False.
  ''' </summary>
  Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

    Dim xLen As Short
    AtualizaRecordset = False

    xLen = Len(gSQL)
    If (xQtdRegistro > 0) Then
      gSQL = Mid(gSQL, 1, 6) & " Top " & xQtdRegistro & Mid(gSQL, 7, xLen - 6)
    End If

    Try
      cmd = New oleDbCommand(gSQL, gConn)
      drTabela = cmd.ExecuteReader
      If (xLeRegistro) Then
        If (drTabela.Read) Then
          AtualizaRecordset = True
        End If
      Else
        AtualizaRecordset = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", _
           MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Function

  ''' <summary>
  ''' Copies the current reader row into the properties without DBNull checks, so a null column
  ''' raises an exception that leaves the caller after its Finally closes the reader.
  ''' </summary>
  Private Sub AtribuiValor()

    CodigoCliente = drTabela("Codigo do Cliente")
    CodigoVeiculo = drTabela("Codigo do Veiculo")
    Nome = drTabela("Nome")
    Ano = drTabela("Ano")
    Cor = drTabela("Cor")
    PlacaLetra = drTabela("Placa Letra")
    PlacaNumero = drTabela("Placa Numero")

  End Sub

  ''' <summary>
  ''' Returns AtualizaRecordset's result unchanged; reading values and closing the reader stay with
  ''' the caller.
  ''' </summary>
  Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

    Localizar = False
    If (AtualizaRecordset(xQtdRegistro, xLeRegistro)) Then
      Localizar = True
    End If

  End Function

End Class
