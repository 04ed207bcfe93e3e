#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.ComponentModel
Imports CadastroDLL.FuncoesDiversas

#End Region

''' <summary>
''' Holds one row of EntradaProdutoCabecalho in its private fields and moves it to and from the
''' database through gConn. A row is picked by Empresa, Data da Entrada and Numero do Documento,
''' which every single-row WHERE in this class filters on. The navigation and update methods read
''' the current values of these fields, so a row must be loaded or filled in before they are called.
''' </summary>
Public Class cEntradaProdutoCabecalho


#Region " Campos da Tabela "

    Private mEmpresa As Int16
    Public Property Empresa() As Int16
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Int16)
            mEmpresa = Value
        End Set
    End Property

    Private mDataEntrada As Date
    Public Property DataEntrada() As Date
        Get
            Return mDataEntrada
        End Get
        Set(ByVal Value As Date)
            mDataEntrada = Value
        End Set
    End Property

    Private mNumeroDocumento As String
    Public Property NumeroDocumento() As String
        Get
            Return mNumeroDocumento
        End Get
        Set(ByVal Value As String)
            mNumeroDocumento = Value
        End Set
    End Property

    Private mCodigoFornecedor As Int16
    Public Property CodigoFornecedor() As Int16
        Get
            Return mCodigoFornecedor
        End Get
        Set(ByVal Value As Int16)
            mCodigoFornecedor = Value
        End Set
    End Property

    Private mTipoEntrada As String
    Public Property TipoEntrada() As String
        Get
            Return mTipoEntrada
        End Get
        Set(ByVal Value As String)
            mTipoEntrada = Value
        End Set
    End Property

    Private mSubEstoque As Int16
    Public Property SubEstoque() As Int16
        Get
            Return mSubEstoque
        End Get
        Set(ByVal Value As Int16)
            mSubEstoque = Value
        End Set
    End Property

    Private mTotalProduto As Decimal
    Public Property TotalProduto() As Decimal
        Get
            Return mTotalProduto
        End Get
        Set(ByVal Value As Decimal)
            mTotalProduto = Value
        End Set
    End Property

    Private mDesconto As Decimal
    Public Property Desconto() As Decimal
        Get
            Return mDesconto
        End Get
        Set(ByVal Value As Decimal)
            mDesconto = Value
        End Set
    End Property

    Private mSubstituicao As Decimal
    Public Property Substituicao() As Decimal
        Get
            Return mSubstituicao
        End Get
        Set(ByVal Value As Decimal)
            mSubstituicao = Value
        End Set
    End Property

    Private mOutros As Decimal
    Public Property Outros() As Decimal
        Get
            Return mOutros
        End Get
        Set(ByVal Value As Decimal)
            mOutros = Value
        End Set
    End Property

    Private mTotalNota As Decimal
    Public Property TotalNota() As Decimal
        Get
            Return mTotalNota
        End Get
        Set(ByVal Value As Decimal)
            mTotalNota = Value
        End Set
    End Property

    Private mDataDigitacao As Date
    Public Property DataDigitacao() As Date
        Get
            Return mDataDigitacao
        End Get
        Set(ByVal Value As Date)
            mDataDigitacao = Value
        End Set
    End Property

    Private mCodigoUsuario As Int16
    Public Property CodigoUsuario() As Int16
        Get
            Return mCodigoUsuario
        End Get
        Set(ByVal Value As Int16)
            mCodigoUsuario = Value
        End Set
    End Property

    Private mObservacao As String
    Public Property Observacao() As String
        Get
            Return mObservacao
        End Get
        Set(ByVal Value As String)
            mObservacao = Value
        End Set
    End Property

    Private mCFOP As String
    Public Property CFOP() As String
        Get
            Return mCFOP
        End Get
        Set(ByVal Value As String)
            mCFOP = Value
        End Set
    End Property

    Private mModelo As String
    Public Property Modelo() As String
        Get
            Return mModelo
        End Get
        Set(ByVal Value As String)
            mModelo = Value
        End Set
    End Property

    Private mSerie As String
    Public Property Serie() As String
        Get
            Return mSerie
        End Get
        Set(ByVal Value As String)
            mSerie = Value
        End Set
    End Property

    Private mChaveAcessoNFe As String
    Public Property ChaveAcessoNFe() As String
        Get
            Return mChaveAcessoNFe
        End Get
        Set(ByVal Value As String)
            mChaveAcessoNFe = Value
        End Set
    End Property

    Private mFormaPagamento As String
    Public Property FormaPagamento() As String
        Get
            Return mFormaPagamento
        End Get
        Set(ByVal Value As String)
            mFormaPagamento = Value
        End Set
    End Property

    Private mTipoFrete As String
    Public Property TipoFrete() As String
        Get
            Return mTipoFrete
        End Get
        Set(ByVal Value As String)
            mTipoFrete = Value
        End Set
    End Property

    Private mValorFrete As Decimal
    Public Property ValorFrete() As Decimal
        Get
            Return mValorFrete
        End Get
        Set(ByVal Value As Decimal)
            mValorFrete = Value
        End Set
    End Property

    Private mValorBCICMS As Decimal
    Public Property ValorBCICMS() As Decimal
        Get
            Return mValorBCICMS
        End Get
        Set(ByVal Value As Decimal)
            mValorBCICMS = Value
        End Set
    End Property

    Private mAliquotaICMS As Decimal
    Public Property AliquotaICMS() As Decimal
        Get
            Return mAliquotaICMS
        End Get
        Set(ByVal Value As Decimal)
            mAliquotaICMS = Value
        End Set
    End Property

    Private mValorICMS As Decimal
    Public Property ValorICMS() As Decimal
        Get
            Return mValorICMS
        End Get
        Set(ByVal Value As Decimal)
            mValorICMS = Value
        End Set
    End Property

    Private mValorBCICMSST As Decimal
    Public Property ValorBCICMSST() As Decimal
        Get
            Return mValorBCICMSST
        End Get
        Set(ByVal Value As Decimal)
            mValorBCICMSST = Value
        End Set
    End Property

    Private mValorICMSST As Decimal
    Public Property ValorICMSST() As Decimal
        Get
            Return mValorICMSST
        End Get
        Set(ByVal Value As Decimal)
            mValorICMSST = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing field is Decimal while the property is Boolean, so every read and write goes
    ''' through a conversion in the accessors below.
    ''' </summary>
    Private mIncidePisCofins As Decimal
    Public Property IncidePisCofins() As Boolean
        Get
            ' Any nonzero stored value reads as True: for example, -1 and 1 both give True, and 0
            ' gives False.
            Return CBool(mIncidePisCofins)
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning a Boolean to the Decimal field stores True as -1 and False as 0, following
            ' Visual Basic's Boolean-to-number conversion.
            mIncidePisCofins = Value
        End Set
    End Property

#End Region

#Region " Variaveis de trabalho "

    ''' <summary>
    ''' All methods share these three working objects. Localizar leaves drTabela positioned on a row
    ''' for AtribuiValor and LeCampo to read, so one instance can serve only one open reader at a
    ''' time.
    ''' </summary>
    Dim daTabela As OleDbDataAdapter
    Dim drTabela As OleDbDataReader
    Dim cmd As OleDbCommand

#End Region

#Region " Manutenção "

    ''' <summary>
    ''' Writes every field of this object over the row found by the three parameters. Returns True
    ''' when at least one row was changed. Returns False when no row matched or the command failed.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Int16, _
                            ByVal pDataEntrada As Date, _
                            ByVal pNumeroDocumento As String) As Boolean

        Dim lRetorno As Boolean = False

        Try
            ' gSQL is a global that every query method here overwrites. It must be rebuilt in full
            ' before each command runs.
            gSQL = "UPDATE EntradaProdutoCabecalho SET "

            ' The SET list also rewrites the three identifying columns from the fields. To change
            ' the key, load the row, change the fields, and pass the old key values as parameters.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", [Data da Entrada] = ", mDataEntrada)
            sqlTexto(2, ", [Numero do Documento] = ", mNumeroDocumento)
            sqlNumero(2, ", [Codigo do Fornecedor] = ", mCodigoFornecedor)
            sqlTexto(2, ", [Tipo da Entrada] = ", mTipoEntrada)
            sqlNumero(2, ", SubEstoque = ", mSubEstoque)
            sqlValor(2, ", [Total do Produto] = ", mTotalProduto)
            sqlValor(2, ", Desconto = ", mDesconto)
            sqlValor(2, ", Substituicao = ", mSubstituicao)
            sqlValor(2, ", Outros = ", mOutros)
            sqlValor(2, ", [Total da Nota] = ", mTotalNota)
            sqlData(2, ", [Data da Digitacao] = ", mDataDigitacao)
            sqlNumero(2, ", [Codigo do Usuario] = ", mCodigoUsuario)
            sqlTexto(2, ", Observacao = ", mObservacao)
            sqlTexto(2, ", CFOP = ", mCFOP)
            sqlTexto(2, ", Modelo = ", mModelo)
            sqlTexto(2, ", Serie = ", mSerie)
            sqlTexto(2, ", [Chave de Acesso NFe] = ", mChaveAcessoNFe)
            sqlTexto(2, ", [Forma de Pagamento] = ", mFormaPagamento)
            sqlTexto(2, ", [Tipo do Frete] = ", mTipoFrete)
            ' From here on, the Decimal amounts are passed to sqlValor as their ToString text
            ' rather than as Decimal values.
            sqlValor(2, ", [Valor do Frete] = ", mValorFrete.ToString)
            sqlValor(2, ", [Valor BC ICMS] = ", mValorBCICMS.ToString)
            sqlValor(2, ", [Aliquota ICMS] = ", mAliquotaICMS.ToString)
            sqlValor(2, ", [Valor ICMS] = ", mValorICMS.ToString)
            sqlValor(2, ", [Valor BC ICMS ST] = ", mValorBCICMSST.ToString)
            sqlValor(2, ", [Valor ICMS ST] = ", mValorICMSST.ToString)
            sqlBoolean(2, ", [Incide Pis Cofins] = ", IncidePisCofins)

            ' The WHERE uses the parameters, not the fields, so the row is matched by its stored
            ' key even when the fields hold new key values.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa.ToString
            gSQL = gSQL & " AND [Data da Entrada]= " & PreparaData(pDataEntrada)
            gSQL = gSQL & " AND [Numero do Documento] = " & PreparaTexto(pNumeroDocumento)

            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the affected row count; a count of 0 leaves lRetorno False
            ' without raising an error.
            If cmd.ExecuteNonQuery > 0 Then lRetorno = True

        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Return lRetorno

    End Function

    ''' <summary>
    ''' Deletes the header rows whose Empresa, Data da Entrada and Numero do Documento equal the
    ''' parameters. Returns True only when at least one row was removed. It does not touch the
    ''' object's fields.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Int16, _
                            ByVal pDataEntrada As Date, _
                            ByVal pNumeroDocumento As String) As Boolean

        Dim lRetorno As Boolean = False

        Try
            gSQL = "DELETE FROM EntradaProdutoCabecalho"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data da Entrada]= " & PreparaData(pDataEntrada)
            gSQL = gSQL & " AND [Numero do Documento] = " & PreparaTexto(pNumeroDocumento)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then lRetorno = True

        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Return lRetorno

    End Function

    ''' <summary>
    ''' Counts the header rows for a company and supplier and returns that count, not a yes/no flag.
    ''' It returns 0 when no rows match or the query cannot be run.
    ''' </summary>
    Public Function ExisteNfFornecedor(ByVal pEmpresa As Int16, _
                                        ByVal pCodigoFornecedor As Int16) As Int16

        Dim lRetorno As Int16 = 0

        gSQL = "SELECT COUNT(1) AS Qtd"
        gSQL += "  FROM EntradaProdutoCabecalho"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa.ToString
        gSQL = gSQL & "   AND [Codigo do Fornecedor] = " & pCodigoFornecedor.ToString

        ' A count of 0 skips the Top insertion, and the False flags make Localizar return as soon
        ' as the reader opens. That leaves drTabela open for the Read below.
        If Me.Localizar(0, False, False, False) Then
            If drTabela.Read Then
                If Not IsDBNull(drTabela("Qtd")) Then lRetorno = CType(drTabela("Qtd"), Int16)
            End If
            drTabela.Close()
        End If

        ' Localizar was told not to close, so the command is disposed here after the reader has
        ' been closed.
        cmd.Dispose()
        Return lRetorno

    End Function

    ''' <summary>
    ''' Inserts a new row built from the current fields. The VALUES items must stay in the same
    ''' order as the column list above, because the pairing is purely positional. Returns True when
    ''' the insert affected a row.
    ''' </summary>
    Public Function Incluir() As Boolean

        Dim lRetorno As Boolean = False

        Try

            gSQL = "INSERT INTO EntradaProdutoCabecalho ( Empresa, [Data da Entrada], [Numero do Documento], [Codigo do Fornecedor], [Tipo da Entrada], "
            gSQL += "SubEstoque, [Total do Produto], Desconto, Substituicao, Outros, "
            gSQL += "[Total da Nota], [Data da Digitacao], [Codigo do Usuario], Observacao, CFOP, "
            gSQL += "Modelo, Serie, [Chave de Acesso NFe], [Forma de Pagamento], [Tipo do Frete], "
            gSQL += "[Valor do Frete], [Valor BC ICMS], [Aliquota ICMS], [Valor ICMS], [Valor BC ICMS ST], "
            gSQL += "[Valor ICMS ST], [Incide Pis Cofins] ) VALUES ( "
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mDataEntrada, ", ")
            sqlTexto(1, mNumeroDocumento, ", ")
            sqlNumero(1, mCodigoFornecedor, ", ")
            sqlTexto(1, mTipoEntrada, ", ")
            sqlNumero(1, mSubEstoque, ", ")
            sqlValor(1, mTotalProduto, ", ")
            sqlValor(1, mDesconto, ", ")
            sqlValor(1, mSubstituicao, ", ")
            sqlValor(1, mOutros, ", ")
            sqlValor(1, mTotalNota, ", ")
            sqlData(1, mDataDigitacao, ", ")
            sqlNumero(1, mCodigoUsuario, ", ")
            sqlTexto(1, mObservacao, ", ")
            sqlTexto(1, mCFOP, ", ")
            sqlTexto(1, mModelo, ", ")
            sqlTexto(1, mSerie, ", ")
            sqlTexto(1, ChaveAcessoNFe, ", ")
            sqlTexto(1, FormaPagamento, ", ")
            sqlTexto(1, TipoFrete, ", ")
            sqlValor(1, ValorFrete.ToString, ", ")
            sqlValor(1, ValorBCICMS.ToString, ", ")
            sqlValor(1, AliquotaICMS.ToString, ", ")
            sqlValor(1, ValorICMS.ToString, ", ")
            sqlValor(1, ValorBCICMSST.ToString, ", ")
            sqlValor(1, ValorICMSST.ToString, ", ")
            ' The last value passes " )" instead of ", " so that the VALUES list is closed.
            sqlBoolean(1, IncidePisCofins, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then lRetorno = True

        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Return lRetorno

    End Function

#End Region

#Region " Localizar "

    ''' <summary>
    ''' Loads the row that comes just before the current one in ascending (Data da Entrada, Numero
    ''' do Documento) order within the same Empresa. It scans the descending list until it passes
    ''' the current row. Example: rows C(09/01), A(10/01) and B(10/01) with current A read as B, A,
    ''' C; B is skipped, A matches, and C is loaded. It returns False when the current row is first
    ''' or is no longer in the table.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim lAchouAtual As Boolean = False
        Dim lRetorno As Boolean = False

        ' The precondition is that mEmpresa, mDataEntrada and mNumeroDocumento already describe a
        ' row, usually one loaded by another Localizar method.
        Dim lWhere As String = " WHERE Empresa = " & mEmpresa
        ' Rows with a later date are left out, but rows with the same date are kept because the
        ' current row and its same-day neighbours must be scanned.
        lWhere = lWhere & " AND [Data da Entrada] <= " & PreparaData(mDataEntrada)

        gSQL = PreparaSQL(lWhere, "ORDER BY [Data da Entrada] DESC, [Numero do Documento] DESC")

        If Me.Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If Not lAchouAtual Then
                    ' Both the date and the document number must match; the date alone would stop
                    ' on the wrong row when a day has several documents.
                    If CBool(drTabela("Data da Entrada") = mDataEntrada And drTabela("Numero do Documento") = mNumeroDocumento) Then
                        lAchouAtual = True
                    End If
                Else
                    ' The first row read after the match is the neighbour; its values replace the
                    ' current fields.
                    lRetorno = True
                    Me.AtribuiValor()
                    Exit Do
                End If
            Loop
            ' Closing the reader on every path matters because Localizar was called with pFecha
            ' False and left it open.
            drTabela.Close()
        End If

        cmd.Dispose()
        Return lRetorno

    End Function

    ''' <summary>
    ''' Reads the single row with the given key into the fields and closes the reader. Returns False
    ''' when no row matches, leaving the fields unchanged.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Int16, _
                                    ByVal pDataEntrada As Date, _
                                    ByVal pNumeroDocumento As String) As Boolean

        Dim lRetorno As Boolean = False
        Dim lWhere As String = " WHERE Empresa = " & pEmpresa
        lWhere = lWhere & " AND [Data da Entrada]= " & PreparaData(pDataEntrada)
        lWhere = lWhere & " AND [Numero do Documento] = " & PreparaTexto(pNumeroDocumento)

        gSQL = PreparaSQL(lWhere, "")
        ' Top 1, read, assign and close: one row at most is fetched and copied into the fields.
        If Me.Localizar(1, True, True, True) Then lRetorno = True
        Return lRetorno

    End Function

    ''' <summary>
    ''' Loads the row with the earliest date, and the lowest document number within that date, for
    ''' the company currently in mEmpresa.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim lRetorno As Boolean = False
        Dim lWhere As String = " WHERE Empresa = " & mEmpresa

        gSQL = PreparaSQL(lWhere, "ORDER BY [Data da Entrada] ASC, [Numero do Documento] ASC")
        If Me.Localizar(1, True, True, True) Then lRetorno = True
        Return lRetorno

    End Function

    ''' <summary>
    ''' Mirrors LocalizarAnterior in ascending order. It loads the row just after the current one
    ''' and returns False when the current row is last or missing. Example: ascending rows C(09/01),
    ''' A(10/01), B(10/01) with current A skip C, match A, and load B.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim lAchouAtual As Boolean = False
        Dim lRetorno As Boolean = False

        Dim lWhere As String = " WHERE Empresa = " & mEmpresa
        lWhere = lWhere & " AND [Data da Entrada] >= " & PreparaData(mDataEntrada)

        gSQL = PreparaSQL(lWhere, "ORDER BY [Data da Entrada] ASC, [Numero do Documento] ASC")

        If Me.Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If Not lAchouAtual Then
                    If CBool(drTabela("Data da Entrada") = mDataEntrada And drTabela("Numero do Documento") = mNumeroDocumento) Then
                        lAchouAtual = True
                    End If
                Else
                    lRetorno = True
                    Me.AtribuiValor()
                    Exit Do
                End If
            Loop
            drTabela.Close()
        End If

        cmd.Dispose()
        Return lRetorno

    End Function

    ''' <summary>
    ''' Loads the newest row for the company passed in, not the one in mEmpresa, so it works before
    ''' any row has been loaded.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Int16) As Boolean

        Dim lRetorno As Boolean = False
        Dim lWhere As String = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(lWhere, "ORDER BY [Data da Entrada] DESC, [Numero do Documento] DESC")
        If Me.Localizar(1, True, True, True) Then lRetorno = True
        Return lRetorno

    End Function

#End Region

#Region " Range "

    ''' <summary>
    ''' Fills a new DataSet from whatever SQL text the caller supplies, naming the table
    ''' EntradaProdutoCabecalho. It does not use gSQL.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim lDs As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(lDs, "EntradaProdutoCabecalho")
            Return lDs
        Catch
            MessageBox.Show(Information.Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try

    End Function

#End Region

#Region " Funções Auxiliares "

    ''' <summary>
    ''' Copies every column of drTabela's current row into the properties. The reader must already
    ''' be positioned on a row by Read.
    ''' </summary>
    Private Sub AtribuiValor()

        Dim lLocal As Int16

        Try
            ' lLocal records which field was being assigned so that the log entry shows where a
            ' conversion failed. For example, xLocal=12 points at Data da Digitacao.
            lLocal = 1
            ' The first three columns are read directly, so a null there makes the conversion
            ' throw and the catch below logs it.
            Empresa = drTabela("Empresa")
            lLocal = 2
            DataEntrada = drTabela("Data da Entrada")
            lLocal = 3
            NumeroDocumento = drTabela("Numero do Documento")
            lLocal = 4
            ' Through LeCampo a null column becomes Nothing. That gives 0 for numeric properties,
            ' the default Date for dates, and Nothing for strings.
            CodigoFornecedor = LeCampo("Codigo do Fornecedor")
            lLocal = 5
            TipoEntrada = LeCampo("Tipo da Entrada")
            lLocal = 6
            SubEstoque = LeCampo("SubEstoque")
            lLocal = 7
            TotalProduto = LeCampo("Total do Produto")
            lLocal = 8
            Desconto = LeCampo("Desconto")
            lLocal = 9
            Substituicao = LeCampo("Substituicao")
            lLocal = 10
            Outros = LeCampo("Outros")
            lLocal = 11
            TotalNota = LeCampo("Total da Nota")
            lLocal = 12
            DataDigitacao = LeCampo("Data da Digitacao")
            lLocal = 13
            CodigoUsuario = LeCampo("Codigo do Usuario")
            lLocal = 14
            Observacao = LeCampo("Observacao")
            lLocal = 15
            CFOP = LeCampo("CFOP")
            lLocal = 16
            Modelo = LeCampo("Modelo")
            lLocal = 17
            Serie = LeCampo("Serie")
            lLocal = 18
            ChaveAcessoNFe = LeCampo("Chave de Acesso NFe")
            lLocal = 19
            FormaPagamento = LeCampo("Forma de Pagamento")
            lLocal = 20
            TipoFrete = LeCampo("Tipo do Frete")
            lLocal = 21
            ValorFrete = LeCampo("Valor do Frete")
            lLocal = 22
            ValorBCICMS = LeCampo("Valor BC ICMS")
            lLocal = 23
            AliquotaICMS = LeCampo("Aliquota ICMS")
            lLocal = 24
            ValorICMS = LeCampo("Valor ICMS")
            lLocal = 25
            ValorBCICMSST = LeCampo("Valor BC ICMS ST")
            lLocal = 26
            ValorICMSST = LeCampo("Valor ICMS ST")
            lLocal = 27
            IncidePisCofins = LeCampo("Incide Pis Cofins")
        Catch ex As Exception
            ' The exception is only logged. Fields assigned before the failure keep their new
            ' values, later ones keep their old values, and the caller is not told.
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Information.Err.Description, "xLocal=" & lLocal)
        End Try

    End Sub

    ''' <summary>
    ''' Reads a column of the current drTabela row by name and returns Nothing in place of DBNull.
    ''' </summary>
    Private Function LeCampo(ByVal pCampo As String) As Object
        If IsDBNull(drTabela(pCampo)) Then Return Nothing
        Return drTabela(pCampo)
    End Function

    ''' <summary>
    ''' Runs gSQL as a reader and reports whether it succeeded. pQtdRegistro adds a Top clause,
    ''' pLeRegistro reads the first row, and pAtribuiValor copies it into the fields. pFecha closes
    ''' the reader and command; when it is False the caller owns both and must close and dispose
    ''' them.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Dim lRetorno As Boolean = False
        Dim lTam As Int16 = CType(Len(gSQL), Int16)

        If pQtdRegistro > 0 Then
            ' The text after the first six characters is kept and " Top n" is placed between,
            ' which assumes gSQL begins with SELECT. For example, "SELECT Empresa, ..." with 1
            ' becomes "SELECT Top 1 Empresa, ...".
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, lTam - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            ' When reading is requested, the result is True only if a row exists. A query with no
            ' rows returns False without any error.
            If pLeRegistro Then
                If drTabela.Read Then
                    lRetorno = True
                    If pAtribuiValor Then Me.AtribuiValor()
                End If
            Else
                ' Without reading, success means only that the reader opened; an empty result
                ' still returns True.
                lRetorno = True
            End If
        Catch
            ' Query failures show the provider's message and return False.
            MessageBox.Show(Information.Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The null check covers a failure in ExecuteReader, when no new reader was assigned.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

        Return lRetorno

    End Function

    ''' <summary>
    ''' Builds a SELECT of every column in the same order Incluir writes them, followed by the
    ''' caller's WHERE and ORDER BY text. The result always starts with SELECT, which Localizar's
    ''' Top insertion relies on.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        ' Trim drops the trailing space left when pTipoOrdem is empty. For example, (" WHERE
        ' Empresa = 1", "") ends in "...EntradaProdutoCabecalho  WHERE Empresa = 1" with no space
        ' after it.
        Dim lRetorno As String = Trim("SELECT Empresa, [Data da Entrada], [Numero do Documento], [Codigo do Fornecedor], [Tipo da Entrada], SubEstoque, [Total do Produto], Desconto, Substituicao, Outros, [Total da Nota], [Data da Digitacao], [Codigo do Usuario], " _
                          & "Observacao, CFOP, Modelo, Serie, [Chave de Acesso NFe], [Forma de Pagamento], [Tipo do Frete], [Valor do Frete], [Valor BC ICMS], [Aliquota ICMS], [Valor ICMS], [Valor BC ICMS ST], [Valor ICMS ST], [Incide Pis Cofins] " _
                          & "FROM EntradaProdutoCabecalho " & pCondicao & " " & pTipoOrdem)

        Return lRetorno

    End Function

#End Region

End Class
