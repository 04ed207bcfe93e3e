Imports System.Data
Imports System.Data.OleDb

Public Class cGrupo

   ''' <summary>
   ''' Current record's code; LocalizarAnterior and LocalizarProximo search relative to it.
   ''' </summary>
   Private mCodigo As Short
   Private mNome As String
   Private mCstEntrada As String
   Private mCfopEntrada As String
   Private mCstSaida As String
   Private mCfopSaida As String
   Private mCstCofinsEntrada As String
   ''' <summary>
   ''' Read back as 0 when the column is NULL, as is AliquotaPis.
   ''' </summary>
   Private mAliquotaCofins As Decimal
   Private mCstPisEntrada As String
   Private mAliquotaPis As Decimal
   Private mCstCofinsSaida As String
   Private mCstPisSaida As String

   Private daTabela As OleDbDataAdapter
   Private drTabela As OleDbDataReader
   Private cmd As OleDbCommand

   Public Property Codigo() As Short
      Get
         Return mCodigo
      End Get
      Set(ByVal Value As Short)
         mCodigo = Value
      End Set
   End Property

   Public Property Nome() As String
      Get
         Return mNome
      End Get
      Set(ByVal Value As String)
         mNome = Value
      End Set
   End Property

   Public Property CstEntrada() As String
      Get
         Return mCstEntrada
      End Get
      Set(ByVal Value As String)
         mCstEntrada = Value
      End Set
   End Property

   Public Property CfopEntrada() As String
      Get
         Return mCfopEntrada
      End Get
      Set(ByVal Value As String)
         mCfopEntrada = Value
      End Set
   End Property

   Public Property CstSaida() As String
      Get
         Return mCstSaida
      End Get
      Set(ByVal Value As String)
         mCstSaida = Value
      End Set
   End Property

   Public Property CfopSaida() As String
      Get
         Return mCfopSaida
      End Get
      Set(ByVal Value As String)
         mCfopSaida = Value
      End Set
   End Property

   Public Property CstCofinsEntrada() As String
      Get
         Return mCstCofinsEntrada
      End Get
      Set(ByVal Value As String)
         mCstCofinsEntrada = Value
      End Set
   End Property

   Public Property AliquotaCofins() As Decimal
      Get
         Return mAliquotaCofins
      End Get
      Set(ByVal Value As Decimal)
         mAliquotaCofins = Value
      End Set
   End Property

   Public Property CstPisEntrada() As String
      Get
         Return mCstPisEntrada
      End Get
      Set(ByVal Value As String)
         mCstPisEntrada = Value
      End Set
   End Property

   Public Property AliquotaPis() As Decimal
      Get
         Return mAliquotaPis
      End Get
      Set(ByVal Value As Decimal)
         mAliquotaPis = Value
      End Set
   End Property

   Public Property CstCofinsSaida() As String
      Get
         Return mCstCofinsSaida
      End Get
      Set(ByVal Value As String)
         mCstCofinsSaida = Value
      End Set
   End Property

   Public Property CstPisSaida() As String
      Get
         Return mCstPisSaida
      End Get
      Set(ByVal Value As String)
         mCstPisSaida = Value
      End Set
   End Property

   ''' <summary>
   ''' Writes every non-key column of the row pCodigo; the key itself is not changed. Brackets are
   ''' needed because the column names contain spaces. Zero affected rows returns False without a
   ''' message.
   ''' </summary>
   Public Function Alterar(ByVal pCodigo As Short) As Boolean

      Dim bRetorno As Boolean = False

      Try
         gSQL = "UPDATE Grupo SET "
         ' Each mode 2 call adds a column prefix and its value; the separating comma sits at the
         ' start of every later prefix, so Nome must stay first or the SET list gets a leading
         ' comma.
         sqlTexto(2, "Nome = ", mNome)
         sqlTexto(2, ", [CST de Entrada] = ", mCstEntrada)
         sqlTexto(2, ", [CFOP de Entrada] = ", mCfopEntrada)
         sqlTexto(2, ", [CST de Saida] = ", mCstSaida)
         sqlTexto(2, ", [CFOP de Saida] = ", mCfopSaida)
         sqlTexto(2, ", [CST COFINS Entrada] = ", mCstCofinsEntrada)
         ' Decimal.ToString follows the current culture, so the text handed to sqlValor depends on
         ' the machine's decimal separator: 7.6 becomes 7,6 under a Brazilian culture.
         sqlValor(2, ", [Aliquota COFINS] = ", mAliquotaCofins.ToString)
         sqlTexto(2, ", [CST PIS Entrada] = ", mCstPisEntrada)
         sqlValor(2, ", [Aliquota PIS] = ", mAliquotaPis.ToString)
         sqlTexto(2, ", [CST COFINS Saida] = ", mCstCofinsSaida)
         sqlTexto(2, ", [CST PIS Saida] = ", mCstPisSaida)
         gSQL += " WHERE Codigo = " & pCodigo

         cmd = New OleDbCommand(gSQL, gConn)

         If cmd.ExecuteNonQuery > 0 Then
            bRetorno = True
         End If
      Catch
         MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Finally
         cmd.Dispose()
      End Try

      Return bRetorno

   End Function

   ''' <summary>
   ''' Deletes by pCodigo; returns False without a message when no row matches, and shows the error
   ''' text on failure.
   ''' </summary>
   Public Function Excluir(ByVal pCodigo As Short) As Boolean

      Dim bRetorno As Boolean = False

      Try
         gSQL = "DELETE FROM Grupo"
         gSQL += " WHERE Codigo = " & pCodigo
         cmd = New OleDbCommand(gSQL, gConn)

         If cmd.ExecuteNonQuery > 0 Then
            bRetorno = True
         End If
      Catch
         MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Finally
         cmd.Dispose()
      End Try

      Return bRetorno

   End Function

   ''' <summary>
   ''' Twelve columns are listed and twelve value calls follow in the same order; adding a column
   ''' means adding both, with only the last call closing the list with ' )'.
   ''' </summary>
   Public Function Incluir() As Boolean

      Dim bRetorno As Boolean = False

      Try
         gSQL = "INSERT INTO Grupo ( Codigo, Nome, [CST de Entrada], [CFOP de Entrada], [CST de Saida], "
         gSQL = gSQL & "[CFOP de Saida], [CST COFINS Entrada], [Aliquota COFINS], [CST PIS Entrada], [Aliquota PIS], "
         gSQL = gSQL & "[CST COFINS Saida], [CST PIS Saida] ) VALUES ( "
         sqlNumero(1, CStr(mCodigo), ", ")
         sqlTexto(1, mNome, ", ")
         sqlTexto(1, mCstEntrada, ", ")
         sqlTexto(1, mCfopEntrada, ", ")
         sqlTexto(1, mCstSaida, ", ")
         sqlTexto(1, mCfopSaida, ", ")
         ' The properties used from here on return the same backing fields as the m-prefixed calls
         ' above.
         sqlTexto(1, CstCofinsEntrada, ", ")
         sqlValor(1, AliquotaCofins.ToString, ", ")
         sqlTexto(1, CstPisEntrada, ", ")
         sqlValor(1, AliquotaPis.ToString, ", ")
         sqlTexto(1, CstCofinsSaida, ", ")
         sqlTexto(1, CstPisSaida, " )")

         cmd = New OleDbCommand(gSQL, gConn)
         If cmd.ExecuteNonQuery > 0 Then
            bRetorno = True
         End If
      Catch
         MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Finally
         cmd.Dispose()
      End Try

      Return bRetorno

   End Function

   Public Function LocalizarAnterior() As Boolean

      Dim bRetorno As Boolean = False
      Dim strCondicao As String

      strCondicao = "WHERE Codigo < " & mCodigo
      gSQL = PreparaSQL(strCondicao, "ORDER BY Codigo DESC")
      ' (1, True, True, True) means TOP 1, read the first row, copy it into the properties, then
      ' close reader and command; every locate method here passes these same arguments.
      bRetorno = Localizar(1, True, True, True)

      Return bRetorno

   End Function

   Public Function LocalizarCodigo(ByVal pCodigo As Short) As Boolean

      Dim bRetorno As Boolean = False
      Dim strCondicao As String

      strCondicao = "WHERE Codigo = " & pCodigo
      gSQL = PreparaSQL(strCondicao, "")
      bRetorno = Localizar(1, True, True, True)

      Return bRetorno

   End Function

   Public Function LocalizarNome(ByVal pNome As String) As Boolean

      Dim bRetorno As Boolean = False
      Dim strCondicao As String

      ' Without ORDER BY, the row chosen among duplicate names depends on the database.
      strCondicao = "WHERE Nome = " & PreparaTexto(pNome)
      gSQL = PreparaSQL(strCondicao, "")
      bRetorno = Localizar(1, True, True, True)

      Return bRetorno

   End Function

   Public Function LocalizarPrimeiro() As Boolean

      Dim bRetorno As Boolean = False

      ' With no condition the whole table is ordered, so any code, including 0 or negatives, can
      ' be returned as first.
      gSQL = PreparaSQL("", "ORDER BY Codigo ASC")
      bRetorno = Localizar(1, True, True, True)

      Return bRetorno

   End Function

   Public Function LocalizarProximo() As Boolean

      Dim bRetorno As Boolean = False
      Dim strCondicao As String

      strCondicao = "WHERE Codigo > " & mCodigo
      gSQL = PreparaSQL(strCondicao, "ORDER BY Codigo ASC")
      bRetorno = Localizar(1, True, True, True)

      Return bRetorno

   End Function

   Public Function LocalizarUltimo() As Boolean

      Dim bRetorno As Boolean = False

      ' No upper bound on the code: the highest code in the table is returned.
      gSQL = PreparaSQL("", "ORDER BY Codigo DESC")
      bRetorno = Localizar(1, True, True, True)

      Return bRetorno

   End Function

   ''' <summary>
   ''' Fills a table named Grupo from any caller query; on failure the message is shown and Nothing
   ''' is returned because no Return runs.
   ''' </summary>
   Public Function MontaDS(ByVal pSQL As String) As DataSet

      Dim dsTabela As New DataSet

      Try
         daTabela = New OleDbDataAdapter(pSQL, gConn)
         daTabela.Fill(dsTabela, "Grupo")
         Return dsTabela
      Catch
         MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Finally
      End Try

   End Function

   Private Sub AtribuiValor()

      ' Step number of the column being read, so the log entry shows where conversion failed:
      ' xLocal=8 points at Aliquota COFINS.
      Dim xLocal As Short

      Try

         xLocal = 1
         ' Codigo and Nome have no DBNull handling, unlike the columns below, whose
         ' Convert.ToString turns NULL into an empty string.
         Codigo = drTabela("Codigo")
         xLocal = 2
         Nome = drTabela("Nome")
         xLocal = 3
         CstEntrada = Convert.ToString(drTabela("CST de Entrada"))
         xLocal = 4
         CfopEntrada = Convert.ToString(drTabela("CFOP de Entrada"))
         xLocal = 5
         CstSaida = Convert.ToString(drTabela("CST de Saida"))
         xLocal = 6
         CfopSaida = Convert.ToString(drTabela("CFOP de Saida"))
         xLocal = 7
         CstCofinsEntrada = Convert.ToString(drTabela("CST COFINS Entrada"))
         xLocal = 8
         ' NULL becomes 0D; any other value is converted to Decimal on assignment.
         AliquotaCofins = If(IsDBNull(drTabela("Aliquota COFINS")), 0D, drTabela("Aliquota COFINS"))
         xLocal = 9
         CstPisEntrada = Convert.ToString(drTabela("CST PIS Entrada"))
         xLocal = 10
         AliquotaPis = If(IsDBNull(drTabela("Aliquota PIS")), 0D, drTabela("Aliquota PIS"))
         xLocal = 11
         CstCofinsSaida = Convert.ToString(drTabela("CST COFINS Saida"))
         xLocal = 12
         CstPisSaida = Convert.ToString(drTabela("CST PIS Saida"))
      Catch ex As Exception
         ' Passes the step to CriaLogRN and rethrows; Localizar's Catch then shows the message and
         ' returns False, because Retorno is only set after AtribuiValor completes.
         CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", _
                   Err.Description, "xLocal=" & CStr(xLocal))
         Throw
      End Try

   End Sub

   ''' <summary>
   ''' pQtdRegistro above 0 splices TOP n into gSQL; pLeRegistro False returns True as soon as the
   ''' reader opens, without reading; pAtribuiValor controls copying the row; pFecha False leaves
   ''' the reader and command open for the caller.
   ''' </summary>
   Private Function Localizar(ByVal pQtdRegistro As Short, _
                              ByVal pLeRegistro As Boolean, _
                              ByVal pAtribuiValor As Boolean, _
                              ByVal pFecha As Boolean) As Boolean

      Dim Retorno As Boolean = False
      Dim iTamanho As Short

      iTamanho = Len(gSQL)
      If pQtdRegistro > 0 Then
         ' Assumes gSQL starts with SELECT: SELECT Codigo, Nome, ... becomes SELECT Top 1 Codigo,
         ' Nome, ..., because the part from position 7 keeps its leading space.
         gSQL = Mid(gSQL, 1, 6) + " Top " + CStr(pQtdRegistro) + Microsoft.VisualBasic.Mid(gSQL, 7, iTamanho - 6)
      End If

      Try
         cmd = New OleDbCommand(gSQL, gConn)
         drTabela = cmd.ExecuteReader()

         If pLeRegistro Then
            If drTabela.Read Then
               If pAtribuiValor Then
                  AtribuiValor()
               End If
               Retorno = True
            End If
         Else
            Retorno = True
         End If
      Catch
         MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Finally
         ' Closing the reader frees gConn for the next command; with pFecha False this duty passes
         ' to the caller.
         If pFecha Then
            If Not drTabela Is Nothing Then
               drTabela.Close()
            End If
            cmd.Dispose()
         End If
      End Try

      Return Retorno

   End Function

   ''' <summary>
   ''' Brackets are required for names with spaces, and the column names must match those
   ''' AtribuiValor reads.
   ''' </summary>
   Private Function PreparaSQL(ByVal pCondicao As String, _
                              ByVal pTipoOrdem As String) As String

      Return Trim("SELECT Codigo, Nome, [CST de Entrada], [CFOP de Entrada], [CST de Saida], [CFOP de Saida], " & _
         "[CST COFINS Entrada], [Aliquota COFINS], [CST PIS Entrada], [Aliquota PIS], " & _
         "[CST COFINS Saida], [CST PIS Saida] " & _
         "FROM Grupo " & pCondicao & " " & pTipoOrdem)

   End Function

End Class
