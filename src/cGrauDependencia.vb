Imports System.Data
Imports System.Data.OleDb

Public Class cGrauDependencia

   ''' <summary>
   ''' Code of the current record; LocalizarAnterior and LocalizarProximo search relative to it, so
   ''' navigation starts from here.
   ''' </summary>
   Private mCodigo As Int16
   Private mNome As String

   Private daTabela As OleDbDataAdapter
   Private drTabela As OleDbDataReader
   ''' <summary>
   ''' Shared by every database method and recreated on each call; Localizar and the write methods
   ''' dispose it in their Finally blocks.
   ''' </summary>
   Private cmd As OleDbCommand

   Public Property Codigo() As Int16
      Get
         Return mCodigo
      End Get

      Set(ByVal value As Int16)
         mCodigo = value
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

   ''' <summary>
   ''' On a match Codigo and Nome are overwritten from the row; with no match both keep their
   ''' previous values and False is returned.
   ''' </summary>
   Public Function LocalizarCodigo(ByVal nCodigo As Int16) As Boolean

      Dim bRetorno As Boolean = False
      Dim strCondicao As String

      strCondicao = "WHERE Codigo = " & nCodigo
      gSQL = PreparaSQL(strCondicao, "")
      bRetorno = Localizar()

      Return bRetorno

   End Function

   ''' <summary>
   ''' With codes 3, 5 and 8 and Codigo = 5, WHERE Codigo &lt; 5 ORDER BY Codigo DESC under TOP 1
   ''' yields 3; on the lowest record it returns False.
   ''' </summary>
   Public Function LocalizarAnterior() As Boolean

      Dim bRetorno As Boolean = False
      Dim strCondicao As String

      strCondicao = "WHERE Codigo < " & mCodigo
      gSQL = PreparaSQL(strCondicao, "ORDER BY Codigo DESC")
      bRetorno = Localizar()

      Return bRetorno

   End Function

   ''' <summary>
   ''' No ORDER BY is given, so when several rows share the name, which one is loaded depends on the
   ''' database.
   ''' </summary>
   Public Function LocalizarNome(ByVal nNome As String) As Boolean

      Dim bRetorno As Boolean = False
      Dim strCondicao As String

      strCondicao = "WHERE Nome = " & PreparaTexto(nNome)
      gSQL = PreparaSQL(strCondicao, "")
      bRetorno = Localizar()

      Return bRetorno

   End Function

   Public Function LocalizarPrimeiro() As Boolean

      Dim bRetorno As Boolean = False
      Dim strCondicao As String

      ' Only positive codes qualify, so a row with code 0 or below is never reached through this
      ' method.
      strCondicao = "WHERE Codigo > " & 0
      gSQL = PreparaSQL(strCondicao, "ORDER BY Codigo ASC")
      bRetorno = Localizar()

      Return bRetorno

   End Function

   Public Function LocalizarProximo() As Boolean

      Dim bRetorno As Boolean = False
      Dim strCondicao As String

      strCondicao = "WHERE Codigo > " & mCodigo
      gSQL = PreparaSQL(strCondicao, "ORDER BY Codigo ASC")
      bRetorno = Localizar()

      Return bRetorno

   End Function

   Public Function LocalizarUltimo() As Boolean

      Dim bRetorno As Boolean = False
      Dim strCondicao As String

      ' Only codes below 9999 qualify; a row with code 9999 or higher is skipped when locating the
      ' last record.
      strCondicao = "WHERE Codigo < " & 9999
      gSQL = PreparaSQL(strCondicao, "ORDER BY Codigo DESC")
      bRetorno = Localizar()

      Return bRetorno

   End Function

   Public Function Incluir() As Boolean

      Dim Retorno As Boolean = False

      Try
         ' gSQL is built in steps: this prefix, then the fragments from sqlNumero and sqlTexto,
         ' the last closing the list with ' )'; columns and value calls must stay in the same
         ' order.
         gSQL = "INSERT INTO Grau_Dependencia ( Codigo, Nome ) " & _
            "VALUES ( "
         sqlNumero(1, CStr(mCodigo), ", ")
         sqlTexto(1, mNome, " )")
         cmd = New OleDbCommand(gSQL, gConn)
         If cmd.ExecuteNonQuery > 0 Then
            Retorno = True
         End If
      Catch
         MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Finally
         cmd.Dispose()
      End Try

      Return Retorno

   End Function

   ''' <summary>
   ''' nCodigo, not mCodigo, selects the row, so only Nome changes; zero affected rows returns False
   ''' without a message.
   ''' </summary>
   Public Function Alterar(ByVal nCodigo As Int16) As Boolean

      Dim bRetorno As Boolean = False

      Try
         gSQL = "UPDATE Grau_Dependencia SET "
         sqlTexto(2, "Nome = ", mNome)
         gSQL += " WHERE Codigo = " & nCodigo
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

   Public Function Excluir(ByVal nCodigo As Int16) As Boolean

      Dim bRetorno As Boolean = False

      Try
         gSQL = "DELETE FROM Grau_Dependencia"
         gSQL += " WHERE Codigo = " & nCodigo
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
   ''' Fills a table named Grau_Dependencia from any caller query; on failure no Return runs, so the
   ''' function yields Nothing.
   ''' </summary>
   Public Function MontaDS(ByVal pSQL As String) As DataSet

      Dim dsTabela As New DataSet

      Try
         daTabela = New OleDbDataAdapter(pSQL, gConn)
         daTabela.Fill(dsTabela, "Grau_Dependencia")
         Return dsTabela
      Catch
         MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      Finally
         'Não utilizado
      End Try

   End Function

   ''' <summary>
   ''' Trim drops the trailing space when no order is given: (WHERE Codigo = 4, empty) gives SELECT
   ''' Codigo, Nome FROM Grau_Dependencia WHERE Codigo = 4.
   ''' </summary>
   Private Function PreparaSQL(ByVal xCondicao As String, _
                               ByVal xTipoOrdem As String) As String

      Return Trim("SELECT Codigo, Nome FROM Grau_Dependencia " & xCondicao & " " & xTipoOrdem)

   End Function

   Private Function AtualizaRecordset(ByVal xQtdRegistro As Int16) As Boolean

      Dim Retorno As Boolean = False
      Dim iTamanho As Int16

      iTamanho = Len(gSQL)
      If xQtdRegistro > 0 Then
         ' Assumes gSQL begins with SELECT: SELECT Codigo, ... becomes SELECT TOP 1 Codigo, ...
         ' because the part from position 7 keeps its leading space.
         gSQL = Mid(gSQL, 1, 6) + " TOP " + CStr(xQtdRegistro) + Microsoft.VisualBasic.Mid(gSQL, 7, iTamanho - 6)
      End If

      Try
         cmd = New OleDbCommand(gSQL, gConn)
         drTabela = cmd.ExecuteReader()

         If drTabela.Read Then
            Retorno = True
         End If
      Catch
         MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      End Try

      Return Retorno

   End Function

   Private Sub AtribuiValor()

      Codigo = drTabela("Codigo")
      Nome = drTabela("Nome")

   End Sub

   ''' <summary>
   ''' TOP 1 query, first row read, values copied; with no Catch here, an exception from
   ''' AtribuiValor reaches the caller after cleanup.
   ''' </summary>
   Private Function Localizar() As Boolean

      Dim Retorno As Boolean = False

      Try
         If AtualizaRecordset(1) Then
            Retorno = True
            AtribuiValor()
         End If
      Finally
         ' Closing the reader frees gConn for the next command, since an open data reader occupies
         ' its connection.
         If drTabela IsNot Nothing Then drTabela.Close()
         cmd.Cancel()
         cmd.Dispose()
      End Try

      Return Retorno

   End Function

End Class
