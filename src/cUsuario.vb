Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cUsuario

   ''' <summary>
   ''' Fields back the public properties one to one; AtribuiValor fills them from the current reader
   ''' row, and Incluir and Alterar write them back out.
   ''' </summary>
   Private mCodigo As Short
   Private mNome As String
   Private mHoraEntrada As DateTime
   Private mHoraSaida As DateTime
   Private mSituacao As String
   Private mSenha As String
   Private mTipoAcesso As Short
   Private mDataAlteracaoSenha As DateTime

   ''' <summary>
   ''' The command, reader and adapter are shared by every method, so each call replaces the
   ''' previous object; Localizar opens drTabela and, when pFecha is True, closes it before
   ''' returning.
   ''' </summary>
   Private daTabela As OleDb.OleDbDataAdapter
   Private drTabela As OleDb.OleDbDataReader
   Private cmd As OleDb.OleDbCommand

   Public Property Codigo() As Short
     Get
       Codigo = mCodigo
     End Get
     Set(ByVal Value As Short)
       mCodigo = Value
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

   Public Property HoraEntrada() As DateTime
     Get
       HoraEntrada = mHoraEntrada
     End Get
     Set(ByVal Value As DateTime)
       mHoraEntrada = Value
     End Set
   End Property

   Public Property HoraSaida() As DateTime
     Get
       HoraSaida = mHoraSaida
     End Get
     Set(ByVal Value As DateTime)
       mHoraSaida = Value
     End Set
   End Property

   Public Property Situacao() As String
     Get
       Situacao = mSituacao
     End Get
     Set(ByVal Value As String)
       mSituacao = Value
     End Set
   End Property

   Public Property Senha() As String
     Get
       Senha = mSenha
     End Get
     Set(ByVal Value As String)
       mSenha = Value
     End Set
   End Property

   Public Property TipoAcesso() As Short
     Get
       TipoAcesso = mTipoAcesso
     End Get
     Set(ByVal Value As Short)
       mTipoAcesso = Value
     End Set
   End Property

   Public Property DataAlteracaoSenha() As DateTime
     Get
       DataAlteracaoSenha = mDataAlteracaoSenha
     End Get
     Set(ByVal Value As DateTime)
       mDataAlteracaoSenha = Value
     End Set
   End Property

   ''' <summary>
   ''' Updates the row whose Codigo equals pCodigo with the current field values. Codigo is not in
   ''' the SET list, so the key cannot change here. Returns True only when at least one row was
   ''' affected; zero affected rows and exceptions are both logged through CriaLogRN and give False.
   ''' </summary>
   Public Function Alterar(ByVal pCodigo As Short) As Boolean

     Alterar = False

     Try

       ' The helper calls follow the order of the SET clause, and every entry after the first
       ' carries its leading comma, so a new column needs its call added in sequence with that
       ' comma.
       gSQL = "UPDATE Usuario SET "
       sqlTexto(2, "Nome = ", mNome)
       sqlHora(2, ", [Hora de Entrada] = ", mHoraEntrada)
       sqlHora(2, ", [Hora de Saida] = ", mHoraSaida)
       sqlTexto(2, ", Situacao = ", mSituacao)
       sqlTexto(2, ", Senha = ", mSenha)
       sqlNumero(2, ", [Tipo de Acesso] = ", mTipoAcesso)
       sqlData(2, ", [Data da Alteracao da Senha] = ", mDataAlteracaoSenha)
       gSQL = gSQL & " WHERE Codigo = " & pCodigo

       cmd = New oleDbCommand(gSQL, gConn)
       If cmd.ExecuteNonQuery > 0 Then
         Alterar = True
       Else
         CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", "", gSQL)
       End If

     Catch
       CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
     Finally
       cmd.Dispose()
     End Try

   End Function

   ''' <summary>
   ''' Deletes by Codigo and returns True only when a row was removed; a missing Codigo is logged,
   ''' while an exception is shown to the user in a dialog instead.
   ''' </summary>
   Public Function Excluir(ByVal pCodigo As Short) As Boolean

     Excluir = False

     Try

       gSQL = "DELETE FROM Usuario"
       gSQL = gSQL & " WHERE Codigo = " & pCodigo

       cmd = New oleDbCommand(gSQL, gConn)
       If cmd.ExecuteNonQuery > 0 Then
         Excluir = True
       Else
         CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", "", gSQL)
       End If

     Catch
       MessageBox.Show(Err.Description, "Erro: Excluir", _
       MessageBoxButtons.OK, MessageBoxIcon.Error)
     Finally
       cmd.Dispose()
     End Try

   End Function

   ''' <summary>
   ''' Inserts a row from the current fields, Codigo included, so every property must be set first;
   ''' the eight value calls keep the column-list order, and the last one closes the parenthesis.
   ''' </summary>
   Public Function Incluir() As Boolean

     Incluir = False

     Try

       gSQL = "INSERT INTO Usuario ( Codigo, Nome, [Hora de Entrada], [Hora de Saida], Situacao, Senha, [Tipo de Acesso], "
       gSQL = gSQL & "[Data da Alteracao da Senha] ) VALUES ( "
       sqlNumero(1, mCodigo, ", ")
       sqlTexto(1, mNome, ", ")
       sqlHora(1, mHoraEntrada, ", ")
       sqlHora(1, mHoraSaida, ", ")
       sqlTexto(1, mSituacao, ", ")
       sqlTexto(1, mSenha, ", ")
       sqlNumero(1, mTipoAcesso, ", ")
       sqlData(1, mDataAlteracaoSenha, " )")

       cmd = New oleDbCommand(gSQL, gConn)
       If cmd.ExecuteNonQuery > 0 Then
         Incluir = True
       Else
         CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "", gSQL)
       End If

     Catch
       CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
     Finally
       cmd.Dispose()
     End Try

   End Function


   ''' <summary>
   ''' Moves to the row with the largest Codigo below the current one: for codes 3, 5 and 8 with
   ''' mCodigo 5, descending order plus Top 1 yields 3. When no such row exists it returns False and
   ''' the fields keep their values.
   ''' </summary>
   Public Function LocalizarAnterior() As Boolean

     LocalizarAnterior = False

     gSQL = PreparaSQL("WHERE Codigo < " & mCodigo, "ORDER BY Codigo DESC")

     LocalizarAnterior = Localizar(1, True, True, True)

   End Function

   Public Function LocalizarCodigo(ByVal pCodigo As Short) As Boolean

     LocalizarCodigo = False

     gSQL = PreparaSQL("WHERE Codigo = " & pCodigo, "")

     LocalizarCodigo = Localizar(1, True, True, True)

   End Function

   Public Function LocalizarNome(ByVal pNome As String) As Boolean

     LocalizarNome = False

     gSQL = PreparaSQL("WHERE Nome = " & PreparaTexto(pNome), "")

     LocalizarNome = Localizar(1, True, True, True)

   End Function

   Public Function LocalizarPrimeiro() As Boolean

     LocalizarPrimeiro = False

     gSQL = PreparaSQL("", "ORDER BY Codigo ASC")

     LocalizarPrimeiro = Localizar(1, True, True, True)

   End Function

   ''' <summary>
   ''' Mirror of LocalizarAnterior that takes the smallest Codigo above the current one, so 5 moves
   ''' to 8 in the same example.
   ''' </summary>
   Public Function LocalizarProximo() As Boolean

     LocalizarProximo = False

     gSQL = PreparaSQL("WHERE Codigo > " & mCodigo, "ORDER BY Codigo ASC")

     LocalizarProximo = Localizar(1, True, True, True)

   End Function

   Public Function LocalizarUltimo() As Boolean

     LocalizarUltimo = False

     gSQL = PreparaSQL("", "ORDER BY Codigo DESC")

     LocalizarUltimo = Localizar(1, True, True, True)

   End Function

   ''' <summary>
   ''' Fills a DataSet table named Usuario from any query; on failure the error is logged and the
   ''' function returns Nothing, since MontaDS is never assigned.
   ''' </summary>
   Public Function MontaDS(ByVal pSQL As String) As DataSet

     Dim Ds As New DataSet

     Try

       daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
       daTabela.Fill(Ds, "Usuario")
       MontaDS = Ds

     Catch
       CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
     Finally

     End Try

   End Function
   ''' <summary>
   ''' Copies the current reader row into the properties, so it is valid only after a successful
   ''' Read. xLocal records which column was being read, so the log shows where a conversion or
   ''' DBNull failed before the exception is rethrown to Localizar.
   ''' </summary>
   Private Sub AtribuiValor()

     Dim xLocal As Short

     Try
       xLocal = 1
       Codigo = drTabela("Codigo")

       xLocal = 2
       Nome = drTabela("Nome")

       xLocal = 3
       ' A null time becomes a zero time of day instead of raising an error; the text columns
       ' below have no such check.
       If IsDBNull(drTabela("Hora de Entrada")) Then
         HoraEntrada = "00:00:00"
       Else
         HoraEntrada = drTabela("Hora de Entrada")
       End If

       xLocal = 4
       If IsDBNull(drTabela("Hora de Saida")) Then
         HoraSaida = "00:00:00"
       Else
         HoraSaida = drTabela("Hora de Saida")
       End If

       xLocal = 5
       Situacao = drTabela("Situacao")

       xLocal = 6
       Senha = drTabela("Senha")

       xLocal = 7
       TipoAcesso = drTabela("Tipo de Acesso")

       xLocal = 8
       If IsDBNull(drTabela("Data da Alteracao da Senha")) Then
         DataAlteracaoSenha = "00:00:00"
       Else
         DataAlteracaoSenha = drTabela("Data da Alteracao da Senha")
       End If

     Catch ex As Exception
       CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
       Throw
     End Try

   End Sub

   ''' <summary>
   ''' Runs gSQL as a reader limited to pQtdRegistro rows. With pLeRegistro it reads the first row
   ''' and returns True only if one exists, optionally filling the fields. With pFecha it closes the
   ''' reader and disposes the command on every path. Errors, including those rethrown by
   ''' AtribuiValor, are logged and give False.
   ''' </summary>
   Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

     Const ROTINA As String = "Localizar"
     Dim xLen As Short

     Localizar = False

     xLen = Len(gSQL)
     If (pQtdRegistro > 0) Then
       ' Splices TOP in after the first six characters, so gSQL must begin with SELECT: "SELECT
       ' Codigo, ..." with 1 becomes "SELECT Top 1 Codigo, ...", keeping the space that followed
       ' SELECT.
       gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, xLen - 6)
     End If

     Try

       cmd = New oleDbCommand(gSQL, gConn)
       drTabela = cmd.ExecuteReader
       If (pLeRegistro) Then
         If (drTabela.Read) Then
           If (pAtribuiValor) Then
             AtribuiValor()
           End If
           Localizar = True
         End If
       Else
         Localizar = True
       End If

     Catch
       CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
     Finally
       If (pFecha) Then
         If Not drTabela Is Nothing Then drTabela.Close()
         cmd.Dispose()
       End If
     End Try

   End Function

   ''' <summary>
   ''' Builds the fixed Usuario column list and appends an optional WHERE and ORDER BY; Trim drops
   ''' the trailing blanks when either part is empty.
   ''' </summary>
   Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
     PreparaSQL = Trim("SELECT Codigo, Nome, [Hora de Entrada], [Hora de Saida], Situacao, Senha, [Tipo de Acesso], " & _
              "[Data da Alteracao da Senha] FROM Usuario " & xCondicao & " " & xTipoOrdem)

   End Function

 End Class
