Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cCliente

#Region "Declaração de Variáveis"
   ''' <summary>
   ''' Key of the loaded customer. The Localizar methods overwrite it through AtribuiValor.
   ''' LocalizarAnterior and LocalizarProximo read it as their starting point. Alterar writes it
   ''' into the Codigo column, and Incluir inserts it as the new row's key.
   ''' </summary>
   Private mCodigo As Integer
   Private mRazaoSocial As String
   Private mEndereco As String
   Private mBairro As String
   Private mCidade As String
   Private mUF As String
   Private mCEP As String
   Private mTelefone As String
   Private mCPF As String
   Private mCGC As String
   Private mIdentidade As String
   Private mOrgaoEmissor As String
   Private mInscricaoEstadual As String
   Private mCodigoVencimento As Short
   Private mCodigoConvenio As Short
   Private mEmpresa As Short
   Private mInativo As Boolean
   Private mImprimeDuplicata As Boolean
   Private mEmail As String
   Private mFormaPagamento As String
   Private mGeraNotaAbastecimento As Boolean
   Private mImprimeDadosECF As Boolean
   Private mCodigoGrupoCliente As Short
   Private mNomeConjuge As String
   Private mCPFConjuge As String
   Private mNomeMae As String
   Private mTelefone2 As String
   Private mFAX As String
   Private mCelular As String
   ''' <summary>
   ''' Set to midnight of the minimum Date value by AtribuiValor when the column comes back as
   ''' DBNull, so a zero date means "no date stored" after a load.
   ''' </summary>
   Private mDataAlteracao As Date
   Private mDescontoEspecial As Boolean

   ''' <summary>
   ''' Used only by MontaDS. A new adapter replaces it on every call.
   ''' </summary>
   Private daTabela As OleDbDataAdapter
   ''' <summary>
   ''' Reader shared between Localizar, AtribuiValor and ProximoCodigo. Localizar opens it,
   ''' AtribuiValor reads the current row from it, and whoever asked Localizar not to close it must
   ''' close it afterwards.
   ''' </summary>
   Private drTabela As OleDbDataReader
   ''' <summary>
   ''' Command shared by every method. Each call replaces it, and the method that created it
   ''' disposes it in its Finally block, except when Localizar runs with pFecha False.
   ''' </summary>
   Private cmd As OleDbCommand

#End Region

#Region "Métodos"
   ''' <summary>
   ''' Rewrites every column of the row whose key is pCodigo with the current field values. The
   ''' WHERE uses pCodigo but the SET list also writes mCodigo, so the key itself can change: with
   ''' pCodigo 5 and Codigo set to 8, row 5 becomes row 8. Returns True only when at least one row
   ''' was affected.
   ''' </summary>
   Public Function Alterar(ByVal pCodigo As Integer) As Boolean
      Alterar = False
      Try
         ' The SET fragments below are passed in the same order as the columns. Each starts with
         ' ", " except the first, and the statement executed afterwards is whatever text they
         ' leave in gSQL.
         gSQL = "UPDATE Cliente SET "

         sqlNumero(2, "Codigo = ", mCodigo.ToString)
         sqlTexto(2, ", [Razao Social] = ", mRazaoSocial)
         sqlTexto(2, ", Endereco = ", mEndereco)
         sqlTexto(2, ", Bairro = ", mBairro)
         sqlTexto(2, ", Cidade = ", mCidade)
         sqlTexto(2, ", UF = ", mUF)
         sqlTexto(2, ", CEP = ", mCEP)
         sqlTexto(2, ", Telefone = ", mTelefone)
         sqlTexto(2, ", CPF = ", mCPF)
         sqlTexto(2, ", CGC = ", mCGC)
         sqlTexto(2, ", Identidade = ", mIdentidade)
         sqlTexto(2, ", [Orgao Emissor] = ", mOrgaoEmissor)
         sqlTexto(2, ", [Inscricao Estadual] = ", mInscricaoEstadual)
         sqlNumero(2, ", [Codigo do Vencimento] = ", mCodigoVencimento.ToString)
         sqlNumero(2, ", [Codigo do Convenio] = ", mCodigoConvenio.ToString)
         sqlNumero(2, ", Empresa = ", mEmpresa.ToString)
         sqlBoolean(2, ", Inativo = ", mInativo.ToString)
         sqlBoolean(2, ", [Imprime Duplicata] = ", mImprimeDuplicata.ToString)
         sqlTexto(2, ", Email = ", mEmail)
         sqlTexto(2, ", [Forma de Pagamento] = ", mFormaPagamento)
         sqlBoolean(2, ", [Gera Nota de Abastecimento] = ", mGeraNotaAbastecimento.ToString)
         sqlBoolean(2, ", [Imprime Dados no ECF] = ", mImprimeDadosECF.ToString)
         sqlNumero(2, ", [Codigo do Grupo de Cliente] = ", mCodigoGrupoCliente.ToString)
         sqlTexto(2, ", [Nome Conjuge] = ", mNomeConjuge)
         sqlTexto(2, ", [CPF Conjuge] = ", mCPFConjuge)
         sqlTexto(2, ", [Nome da Mae] = ", mNomeMae)
         sqlTexto(2, ", [Telefone 2] = ", mTelefone2)
         sqlTexto(2, ", FAX = ", mFAX)
         sqlTexto(2, ", Celular = ", mCelular)
         sqlDataHora(2, ", [Data da Alteracao] = ", mDataAlteracao.ToString)
         sqlBoolean(2, ", [Desconto Especial] = ", mDescontoEspecial.ToString)

         ' Appended after all SET fragments so the filter closes the statement; pCodigo is the
         ' row's key before any change.
         gSQL &= " WHERE Codigo = " & pCodigo

         cmd = New OleDbCommand(gSQL, gConn)
         ' Zero affected rows means no customer has pCodigo. That is logged instead of raised, and
         ' the function stays False.
         If cmd.ExecuteNonQuery() > 0 Then
            Alterar = True
         Else
            CriaLogRN(Me.GetType().Name & ":Alterar - Não foi possível alterar", Err.Description, gSQL)
         End If

      Catch
         CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
      Finally
         cmd.Dispose()
      End Try
   End Function

   ''' <summary>
   ''' Deletes the customer whose key is pCodigo, independent of whatever record is loaded in the
   ''' fields. Returns True only when a row was actually removed.
   ''' </summary>
   Public Function Excluir(ByVal pCodigo As Integer) As Boolean
      Excluir = False
      Try
         gSQL = "DELETE FROM Cliente"

         gSQL &= " WHERE Codigo = " & pCodigo

         cmd = New OleDbCommand(gSQL, gConn)
         ' No matching key gives zero rows affected: the attempt is logged and False is returned.
         If cmd.ExecuteNonQuery() > 0 Then
            Excluir = True
         Else
            CriaLogRN(Me.GetType().Name & ":Excluir - Não foi possível excluir", Err.Description, gSQL)
         End If

      Catch
         CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
      Finally
         cmd.Dispose()
      End Try
   End Function

   ''' <summary>
   ''' Inserts a new row from the current field values. Codigo is not generated here, so callers
   ''' typically fill it first, for example from ProximoCodigo.
   ''' </summary>
   Public Function Incluir() As Boolean
      Incluir = False
      Try
         ' Column list order must match the order of the value calls below one to one. Adding a
         ' column means adding it at the same position in both places.
         gSQL = "INSERT INTO Cliente ( Codigo, [Razao Social], Endereco, Bairro, Cidade, "
         gSQL &= "UF, CEP, Telefone, CPF, CGC, "
         gSQL &= "Identidade, [Orgao Emissor], [Inscricao Estadual], [Codigo do Vencimento], [Codigo do Convenio], "
         gSQL &= "Empresa, Inativo, [Imprime Duplicata], Email, [Forma de Pagamento], [Gera Nota de Abastecimento], "
         gSQL &= "[Imprime Dados no ECF], [Codigo do Grupo de Cliente], [Nome Conjuge], [CPF Conjuge], "
         gSQL &= "[Nome da Mae], [Telefone 2], FAX, Celular, [Data da Alteracao], "
         gSQL &= "[Desconto Especial] ) VALUES ( "

         ' Each value call receives its trailing separator. Only the last one passes " )" to close
         ' the VALUES list.
         sqlNumero(1, mCodigo.ToString, ", ")
         sqlTexto(1, mRazaoSocial, ", ")
         sqlTexto(1, mEndereco, ", ")
         sqlTexto(1, mBairro, ", ")
         sqlTexto(1, mCidade, ", ")
         sqlTexto(1, mUF, ", ")
         sqlTexto(1, mCEP, ", ")
         sqlTexto(1, mTelefone, ", ")
         sqlTexto(1, mCPF, ", ")
         sqlTexto(1, mCGC, ", ")
         sqlTexto(1, mIdentidade, ", ")
         sqlTexto(1, mOrgaoEmissor, ", ")
         sqlTexto(1, mInscricaoEstadual, ", ")
         sqlNumero(1, mCodigoVencimento.ToString, ", ")
         sqlNumero(1, mCodigoConvenio.ToString, ", ")
         sqlNumero(1, mEmpresa.ToString, ", ")
         sqlBoolean(1, mInativo.ToString, ", ")
         sqlBoolean(1, mImprimeDuplicata.ToString, ", ")
         sqlTexto(1, mEmail, ", ")
         sqlTexto(1, mFormaPagamento, ", ")
         sqlBoolean(1, mGeraNotaAbastecimento.ToString, ", ")
         sqlBoolean(1, mImprimeDadosECF.ToString, ", ")
         sqlNumero(1, mCodigoGrupoCliente.ToString, ", ")
         sqlTexto(1, mNomeConjuge, ", ")
         sqlTexto(1, mCPFConjuge, ", ")
         sqlTexto(1, mNomeMae, ", ")
         sqlTexto(1, mTelefone2, ", ")
         sqlTexto(1, mFAX, ", ")
         sqlTexto(1, mCelular, ", ")
         sqlDataHora(1, mDataAlteracao.ToString, ", ")
         ' Reads through the DescontoEspecial property rather than the field; the property returns
         ' the same field, so the inserted value is identical.
         sqlBoolean(1, DescontoEspecial.ToString, " )")

         cmd = New OleDbCommand(gSQL, gConn)
         If cmd.ExecuteNonQuery() > 0 Then
            Incluir = True
         Else
            CriaLogRN(Me.GetType().Name & ":Incluir - Não foi possível incluir", Err.Description, gSQL)
         End If

      Catch
         CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
      Finally
         cmd.Dispose()
      End Try
   End Function

   ''' <summary>
   ''' Loads the customer with the largest key below the current Codigo. With keys 3, 7 and 12 and
   ''' Codigo 7, TOP 1 with descending order yields 3. If nothing is smaller, the read fails, False
   ''' is returned and the fields keep their values.
   ''' </summary>
   Public Function LocalizarAnterior() As Boolean
      Dim xCondicao As String = " WHERE Codigo < " & mCodigo

      LocalizarAnterior = False

      gSQL = PreparaSQL(xCondicao, "ORDER BY Codigo DESC")
      LocalizarAnterior = Localizar(1, True, True, True)
   End Function

   ''' <summary>
   ''' Loads the single row whose key equals pCodigo; True only if such a row exists.
   ''' </summary>
   Public Function LocalizarCodigo(ByVal pCodigo As Integer) As Boolean
      Dim xCondicao As String = " WHERE Codigo = " & pCodigo

      LocalizarCodigo = False

      gSQL = PreparaSQL(xCondicao, "")
      LocalizarCodigo = Localizar(1, True, True, True)
   End Function

   ''' <summary>
   ''' Exact match on the company name, after PreparaTexto formats pNome for the SQL text. When
   ''' several rows share the name, the TOP 1 added by Localizar returns only one, with no ORDER BY
   ''' to choose which.
   ''' </summary>
   Public Function LocalizarNome(ByVal pNome As String) As Boolean
      Dim xCondicao As String = " WHERE [Razao Social] = " & PreparaTexto(pNome)

      LocalizarNome = False

      gSQL = PreparaSQL(xCondicao, "")
      LocalizarNome = Localizar(1, True, True, True)
   End Function

   ''' <summary>
   ''' Ascending order plus TOP 1 loads the lowest key.
   ''' </summary>
   Public Function LocalizarPrimeiro() As Boolean
      LocalizarPrimeiro = False

      gSQL = PreparaSQL("", "ORDER BY Codigo ASC")
      LocalizarPrimeiro = Localizar(1, True, True, True)
   End Function

   ''' <summary>
   ''' Mirror of LocalizarAnterior: with keys 3, 7 and 12 and Codigo 7, ascending order with TOP 1
   ''' loads 12. On the last key it returns False and leaves the fields untouched.
   ''' </summary>
   Public Function LocalizarProximo() As Boolean
      Dim xCondicao As String = " WHERE Codigo > " & mCodigo

      LocalizarProximo = False

      gSQL = PreparaSQL(xCondicao, "ORDER BY Codigo ASC")
      LocalizarProximo = Localizar(1, True, True, True)
   End Function

   ''' <summary>
   ''' Descending order plus TOP 1 loads the highest key.
   ''' </summary>
   Public Function LocalizarUltimo() As Boolean
      LocalizarUltimo = False

      gSQL = PreparaSQL("", "ORDER BY Codigo DESC")
      LocalizarUltimo = Localizar(1, True, True, True)
   End Function

   ''' <summary>
   ''' Runs any SELECT given in pSQL and fills a table named "Cliente" in a fresh DataSet. On
   ''' failure a message box shows the error, and since the result is never assigned the caller
   ''' receives Nothing.
   ''' </summary>
   Public Function MontaDS(ByVal pSQL As String) As DataSet
      Dim xDS As DataSet = New DataSet

      Try

         daTabela = New OleDbDataAdapter(pSQL, gConn)
         daTabela.Fill(xDS, "Cliente")
         MontaDS = xDS

      Catch
         MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Finally

      End Try
   End Function

   ''' <summary>
   ''' Suggests the next key as the highest existing key below 50000 plus one. With keys 10, 42 and
   ''' 50001 it returns 43, and with no rows below the limit it returns 1.
   ''' </summary>
   Public Function ProximoCodigo() As Integer
      Dim xCondicao As String = " WHERE Codigo < " & 50000

      ProximoCodigo = 1
      gSQL = PreparaSQL(xCondicao, "ORDER BY Codigo DESC")

      ' Reads the row but skips AtribuiValor so the loaded fields stay intact. pFecha is False so
      ' drTabela is still open here for reading Codigo; this method closes it and disposes the
      ' command itself.
      If Localizar(1, True, False, False) Then
         ProximoCodigo = CInt(drTabela("Codigo") + 1)
      End If

      If Not drTabela Is Nothing Then drTabela.Close()
      cmd.Dispose()
   End Function

   ''' <summary>
   ''' Copies every column of the current drTabela row into the properties, in SELECT order. Only
   ''' Data da Alteracao is checked for DBNull. A null in any other column makes its conversion
   ''' throw, which ends the copy at that column: earlier fields hold the new row, later ones keep
   ''' their old values.
   ''' </summary>
   Private Sub AtribuiValor()
      Dim xLocal As Short

      Try
         ' xLocal records which column is being copied so the log entry in the Catch identifies
         ' the failing column by its position; 1 is Codigo and 31 is Desconto Especial.
         xLocal = 1
         Me.Codigo = CInt(drTabela("Codigo"))

         xLocal = 2
         Me.RazaoSocial = CStr(drTabela("Razao Social"))

         xLocal = 3
         Me.Endereco = CStr(drTabela("Endereco"))

         xLocal = 4
         Me.Bairro = CStr(drTabela("Bairro"))

         xLocal = 5
         Me.Cidade = CStr(drTabela("Cidade"))

         xLocal = 6
         Me.UF = CStr(drTabela("UF"))

         xLocal = 7
         Me.CEP = CStr(drTabela("CEP"))

         xLocal = 8
         Me.Telefone = CStr(drTabela("Telefone"))

         xLocal = 9
         Me.CPF = CStr(drTabela("CPF"))

         xLocal = 10
         Me.CGC = CStr(drTabela("CGC"))

         xLocal = 11
         Me.Identidade = CStr(drTabela("Identidade"))

         xLocal = 12
         Me.OrgaoEmissor = CStr(drTabela("Orgao Emissor"))

         xLocal = 13
         Me.InscricaoEstadual = CStr(drTabela("Inscricao Estadual"))

         xLocal = 14
         Me.CodigoVencimento = CShort(drTabela("Codigo do Vencimento"))

         xLocal = 15
         Me.CodigoConvenio = CShort(drTabela("Codigo do Convenio"))

         xLocal = 16
         Me.Empresa = CShort(drTabela("Empresa"))

         xLocal = 17
         Me.Inativo = CBool(drTabela("Inativo"))

         xLocal = 18
         Me.ImprimeDuplicata = CBool(drTabela("Imprime Duplicata"))

         xLocal = 19
         Me.Email = CStr(drTabela("Email"))

         xLocal = 20
         Me.FormaPagamento = CStr(drTabela("Forma de Pagamento"))

         xLocal = 21
         Me.GeraNotaAbastecimento = CBool(drTabela("Gera Nota de Abastecimento"))

         xLocal = 22
         Me.ImprimeDadosECF = CBool(drTabela("Imprime Dados no ECF"))

         xLocal = 23
         Me.CodigoGrupoCliente = CShort(drTabela("Codigo do Grupo de Cliente"))

         xLocal = 24
         Me.NomeConjuge = CStr(drTabela("Nome Conjuge"))

         xLocal = 25
         Me.CPFConjuge = CStr(drTabela("CPF Conjuge"))

         xLocal = 26
         Me.NomeMae = CStr(drTabela("Nome da Mae"))

         xLocal = 27
         Me.Telefone2 = CStr(drTabela("Telefone 2"))

         xLocal = 28
         Me.FAX = CStr(drTabela("FAX"))

         xLocal = 29
         Me.Celular = CStr(drTabela("Celular"))

         xLocal = 30
         If IsDBNull(drTabela("Data da Alteracao")) Then
            ' CDate of a bare time gives that time on the minimum Date value, so a missing
            ' alteration date loads as 00:00 of that day.
            Me.DataAlteracao = CDate("00:00:00")
         Else
            Me.DataAlteracao = CDate(drTabela("Data da Alteracao"))
         End If

         xLocal = 31
         Me.DescontoEspecial = CBool(drTabela("Desconto Especial"))

      Catch ex As Exception
         ' Errors are logged, not rethrown, so Localizar still returns True for the row even if
         ' some fields were not copied.
         CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)

      End Try
   End Sub

   ''' <summary>
   ''' Runs the SELECT already in gSQL. pQtdRegistro limits the row count with TOP, and pLeRegistro
   ''' reads the first row. pAtribuiValor copies that row into the fields, and pFecha closes the
   ''' reader and command before returning. Returns True when a row was read, or when reading was
   ''' not asked for and the query ran.
   ''' </summary>
   Private Function Localizar(ByVal pQtdRegistro As Short, _
                              ByVal pLeRegistro As Boolean, _
                              ByVal pAtribuiValor As Boolean, _
                              ByVal pFecha As Boolean) As Boolean
      Dim xQtdCarac As Short

      Localizar = False
      xQtdCarac = CShort(Len(gSQL))

      If pQtdRegistro > 0 Then
         ' Splices TOP after the first six characters, which assumes gSQL starts with SELECT.
         ' "SELECT Codigo, ..." becomes "SELECT Top 1 Codigo, ...".
         gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, xQtdCarac - 6)
      End If

      Try
         cmd = New OleDbCommand(gSQL, gConn)
         drTabela = cmd.ExecuteReader()

         If pLeRegistro Then
            If drTabela.Read() Then
               Localizar = True

               If pAtribuiValor Then
                  AtribuiValor()
               End If
            End If
         Else
            ' Without reading, success only means the query executed; the caller reads drTabela
            ' itself.
            Localizar = True
         End If


      Catch
         ' Any failure, including a bad SQL text, is logged and leaves the function False.
         CriaLogRN(Me.GetType().Name & ":Localizar - Erro inesperado", Err.Description, gSQL)
      Finally
         ' When pFecha is False the reader and command stay open for the caller, who must close
         ' them before another query uses the shared fields.
         If pFecha Then
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
         End If
      End Try

   End Function

   ''' <summary>
   ''' Builds the SELECT over all 31 columns in the order AtribuiValor reads them. pCondicao is
   ''' expected to begin with " WHERE"; pTipoOrdem is an ORDER BY clause or empty.
   ''' </summary>
   Private Function PreparaSQL(ByVal pCondicao As String, _
                               ByVal pTipoOrdem As String) As String
      Dim xSTR As String

      ' Trim removes the trailing spaces left when both arguments are empty, so the text ends at
      ' "FROM Cliente". The leading SELECT stays at position 1, which Localizar relies on.
      xSTR = Trim("SELECT Codigo, [Razao Social], Endereco, Bairro, Cidade, UF, CEP, Telefone, CPF, CGC, " & _
                  "Identidade, [Orgao Emissor], [Inscricao Estadual], [Codigo do Vencimento], [Codigo do Convenio], " & _
                  "Empresa, Inativo, [Imprime Duplicata], Email, [Forma de Pagamento], [Gera Nota de Abastecimento], " & _
                  "[Imprime Dados no ECF], [Codigo do Grupo de Cliente], [Nome Conjuge], [CPF Conjuge], " & _
                  "[Nome da Mae], [Telefone 2], FAX, Celular, [Data da Alteracao], " & _
                  "[Desconto Especial] " & _
                  "FROM Cliente " & _
                  pCondicao & " " & pTipoOrdem)

      PreparaSQL = xSTR

   End Function

#End Region

#Region "Propriedades"
   ''' <summary>
   ''' Changing Codigo before LocalizarAnterior or LocalizarProximo moves the navigation anchor, and
   ''' before Alterar it changes the key written to the row.
   ''' </summary>
   Public Property Codigo() As Integer
      Get
         Return mCodigo
      End Get
      Set(ByVal Value As Integer)
         mCodigo = Value
      End Set
   End Property

   Public Property RazaoSocial() As String
      Get
         Return mRazaoSocial
      End Get
      Set(ByVal Value As String)
         mRazaoSocial = Value
      End Set
   End Property

   Public Property Endereco() As String
      Get
         Return mEndereco
      End Get
      Set(ByVal Value As String)
         mEndereco = Value
      End Set
   End Property

   Public Property Bairro() As String
      Get
         Return mBairro
      End Get
      Set(ByVal Value As String)
         mBairro = Value
      End Set
   End Property

   Public Property Cidade() As String
      Get
         Return mCidade
      End Get
      Set(ByVal Value As String)
         mCidade = Value
      End Set
   End Property

   Public Property UF() As String
      Get
         Return mUF
      End Get
      Set(ByVal Value As String)
         mUF = Value
      End Set
   End Property

   Public Property CEP() As String
      Get
         Return mCEP
      End Get
      Set(ByVal Value As String)
         mCEP = Value
      End Set
   End Property

   Public Property Telefone() As String
      Get
         Return mTelefone
      End Get
      Set(ByVal Value As String)
         mTelefone = Value
      End Set
   End Property

   Public Property CPF() As String
      Get
         Return mCPF
      End Get
      Set(ByVal Value As String)
         mCPF = Value
      End Set
   End Property

   Public Property CGC() As String
      Get
         Return mCGC
      End Get
      Set(ByVal Value As String)
         mCGC = Value
      End Set
   End Property

   Public Property Identidade() As String
      Get
         Return mIdentidade
      End Get
      Set(ByVal Value As String)
         mIdentidade = Value
      End Set
   End Property

   Public Property OrgaoEmissor() As String
      Get
         Return mOrgaoEmissor
      End Get
      Set(ByVal Value As String)
         mOrgaoEmissor = Value
      End Set
   End Property

   Public Property InscricaoEstadual() As String
      Get
         Return mInscricaoEstadual
      End Get
      Set(ByVal Value As String)
         mInscricaoEstadual = Value
      End Set
   End Property

   Public Property CodigoVencimento() As Short
      Get
         Return mCodigoVencimento
      End Get
      Set(ByVal Value As Short)
         mCodigoVencimento = Value
      End Set
   End Property

   Public Property CodigoConvenio() As Short
      Get
         Return mCodigoConvenio
      End Get
      Set(ByVal Value As Short)
         mCodigoConvenio = Value
      End Set
   End Property

   Public Property Empresa() As Short
      Get
         Return mEmpresa
      End Get
      Set(ByVal Value As Short)
         mEmpresa = Value
      End Set
   End Property

   Public Property Inativo() As Boolean
      Get
         Return mInativo
      End Get
      Set(ByVal Value As Boolean)
         mInativo = Value
      End Set
   End Property

   Public Property ImprimeDuplicata() As Boolean
      Get
         Return mImprimeDuplicata
      End Get
      Set(ByVal Value As Boolean)
         mImprimeDuplicata = Value
      End Set
   End Property

   Public Property Email() As String
      Get
         Return mEmail
      End Get
      Set(ByVal Value As String)
         mEmail = Value
      End Set
   End Property

   Public Property FormaPagamento() As String
      Get
         Return mFormaPagamento
      End Get
      Set(ByVal Value As String)
         mFormaPagamento = Value
      End Set
   End Property

   Public Property GeraNotaAbastecimento() As Boolean
      Get
         Return mGeraNotaAbastecimento
      End Get
      Set(ByVal Value As Boolean)
         mGeraNotaAbastecimento = Value
      End Set
   End Property

   Public Property ImprimeDadosECF() As Boolean
      Get
         Return mImprimeDadosECF
      End Get
      Set(ByVal Value As Boolean)
         mImprimeDadosECF = Value
      End Set
   End Property

   Public Property CodigoGrupoCliente() As Short
      Get
         Return mCodigoGrupoCliente
      End Get
      Set(ByVal Value As Short)
         mCodigoGrupoCliente = Value
      End Set
   End Property

   Public Property NomeConjuge() As String
      Get
         Return mNomeConjuge
      End Get
      Set(ByVal Value As String)
         mNomeConjuge = Value
      End Set
   End Property

   Public Property CPFConjuge() As String
      Get
         Return mCPFConjuge
      End Get
      Set(ByVal Value As String)
         mCPFConjuge = Value
      End Set
   End Property

   Public Property NomeMae() As String
      Get
         Return mNomeMae
      End Get
      Set(ByVal Value As String)
         mNomeMae = Value
      End Set
   End Property

   Public Property Telefone2() As String
      Get
         Return mTelefone2
      End Get
      Set(ByVal Value As String)
         mTelefone2 = Value
      End Set
   End Property

   Public Property FAX() As String
      Get
         Return mFAX
      End Get
      Set(ByVal Value As String)
         mFAX = Value
      End Set
   End Property

   Public Property Celular() As String
      Get
         Return mCelular
      End Get
      Set(ByVal Value As String)
         mCelular = Value
      End Set
   End Property

   ''' <summary>
   ''' Holds 00:00 of the minimum Date value after loading a row whose alteration date is null;
   ''' Alterar and Incluir write that value back as is.
   ''' </summary>
   Public Property DataAlteracao() As Date
      Get
         Return mDataAlteracao
      End Get
      Set(ByVal Value As Date)
         mDataAlteracao = Value
      End Set
   End Property

   ''' <summary>
   ''' Read by Incluir through this property and by Alterar through its field; both see the same
   ''' value.
   ''' </summary>
   Public Property DescontoEspecial() As Boolean
      Get
         Return mDescontoEspecial
      End Get
      Set(ByVal Value As Boolean)
         mDescontoEspecial = Value
      End Set
   End Property
#End Region

End Class
