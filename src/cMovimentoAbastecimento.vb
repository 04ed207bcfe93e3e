Option Strict Off
Option Explicit On

Imports System.Data.OleDb
''' <summary>
''' Holds one Movimento_Abastecimento row in private fields exposed as properties, and moves it to
''' and from the table through SQL text built in the shared gSQL variable and run on gConn. A row is
''' identified by Empresa, Bico, Data and Hora together. The Localizar methods load a found row into
''' the fields, while Incluir, Alterar and Excluir write or remove rows. Most methods log failures
''' through CriaLogRN and report them as False rather than throwing.
''' </summary>
Public Class cMovimentoAbastecimento
    
    
    ''' <summary>
    ''' Empresa is the first key column. LocalizarPrimeiro, LocalizarAnterior and LocalizarProximo
    ''' filter on this field, so it must be set before those calls.
    ''' </summary>
    Private mEmpresa As Short
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    
    Private mBico As Short
    Public Property Bico() As Short
        Get
            Bico = mBico
        End Get
        Set(ByVal Value As Short)
            mBico = Value
        End Set
    End Property
    
    ''' <summary>
    ''' Data and Hora are kept as separate values and written through separate helpers. Together
    ''' with Empresa and Bico they form the row key that Alterar, Excluir and LocalizarCodigo match
    ''' on.
    ''' </summary>
    Private mData As Date
    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property
    
    Private mHora As Date
    Public Property Hora() As Date
        Get
            Hora = mHora
        End Get
        Set(ByVal Value As Date)
            mHora = Value
        End Set
    End Property
    
    ''' <summary>
    ''' The navigation methods only visit rows whose Tempo de Abastecimento column equals the text
    ''' 11111. LocalizarPrimeiro, LocalizarUltimo, LocalizarAnterior and LocalizarProximo skip a row
    ''' holding any other value.
    ''' </summary>
    Private mTempoAbastecimento As String
    Public Property TempoAbastecimento() As String
        Get
            TempoAbastecimento = mTempoAbastecimento
        End Get
        Set(ByVal Value As String)
            mTempoAbastecimento = Value
        End Set
    End Property
    
    Private mCodigoProduto As Short
    Public Property CodigoProduto() As Short
        Get
            CodigoProduto = mCodigoProduto
        End Get
        Set(ByVal Value As Short)
            mCodigoProduto = Value
        End Set
    End Property
    
    Private mValorUnitario As Decimal
    Public Property ValorUnitario() As Decimal
        Get
            ValorUnitario = mValorUnitario
        End Get
        Set(ByVal Value As Decimal)
            mValorUnitario = Value
        End Set
    End Property
    
    Private mQuantidade As Decimal
    Public Property Quantidade() As Decimal
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal Value As Decimal)
            mQuantidade = Value
        End Set
    End Property
    
    Private mValorTotal As Decimal
    Public Property ValorTotal() As Decimal
        Get
            ValorTotal = mValorTotal
        End Get
        Set(ByVal Value As Decimal)
            mValorTotal = Value
        End Set
    End Property
    
    Private mAcerto As Boolean
    Public Property Acerto() As Boolean
        Get
            Acerto = mAcerto
        End Get
        Set(ByVal Value As Boolean)
            mAcerto = Value
        End Set
    End Property
    
    Private mNumeroCupom As Integer
    Public Property NumeroCupom() As Integer
        Get
            NumeroCupom = mNumeroCupom
        End Get
        Set(ByVal Value As Integer)
            mNumeroCupom = Value
        End Set
    End Property
    
    Private mCodigoECF As Short
    Public Property CodigoECF() As Short
        Get
            CodigoECF = mCodigoECF
        End Get
        Set(ByVal Value As Short)
            mCodigoECF = Value
        End Set
    End Property
    
    Private mNumeroAbastecimento As String
    Public Property NumeroAbastecimento() As String
        Get
            NumeroAbastecimento = mNumeroAbastecimento
        End Get
        Set(ByVal Value As String)
            mNumeroAbastecimento = Value
        End Set
    End Property
    
    Private mEncerrante As Decimal
    Public Property Encerrante() As Decimal
        Get
            Encerrante = mEncerrante
        End Get
        Set(ByVal Value As Decimal)
            mEncerrante = Value
        End Set
    End Property
    
    Private mStringAutomacao As String
    Public Property StringAutomacao() As String
        Get
            StringAutomacao = mStringAutomacao
        End Get
        Set(ByVal Value As String)
            mStringAutomacao = Value
        End Set
    End Property
    
    Private mDocumentoGerado As String
    Public Property DocumentoGerado() As String
        Get
            DocumentoGerado = mDocumentoGerado
        End Get
        Set(ByVal Value As String)
            mDocumentoGerado = Value
        End Set
    End Property
    
    Private mComplementoDocumentoGerado As String
    Public Property ComplementoDocumentoGerado() As String
        Get
            ComplementoDocumentoGerado = mComplementoDocumentoGerado
        End Get
        Set(ByVal Value As String)
            mComplementoDocumentoGerado = Value
        End Set
    End Property
    
    Private mValorDesconto As Decimal
    Public Property ValorDesconto() As Decimal
        Get
            ValorDesconto = mValorDesconto
        End Get
        Set(ByVal Value As Decimal)
            mValorDesconto = Value
        End Set
    End Property
    
    Private mEncerranteInicial As Decimal
    Public Property EncerranteInicial() As Decimal
        Get
            EncerranteInicial = mEncerranteInicial
        End Get
        Set(ByVal Value As Decimal)
            mEncerranteInicial = Value
        End Set
    End Property
    
    Private mTipoCombustivel As String
    Public Property TipoCombustivel() As String
        Get
            TipoCombustivel = mTipoCombustivel
        End Get
        Set(ByVal Value As String)
            mTipoCombustivel = Value
        End Set
    End Property
    
    Private mCodigoFuncionario As Short
    Public Property CodigoFuncionario() As Short
        Get
            CodigoFuncionario = mCodigoFuncionario
        End Get
        Set(ByVal Value As Short)
            mCodigoFuncionario = Value
        End Set
    End Property
    
    Private mPeriodo As Short
    Public Property Periodo() As Short
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
        End Set
    End Property
    
    ''' <summary>
    ''' Holds the adapter created by the latest MontaDS call.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared by the query methods: Localizar stores its command and reader here. LocalizarAnterior
    ''' and LocalizarProximo keep reading drTabela after Localizar returns, so a second query
    ''' started in between would replace the reader they are scanning.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
    
    ''' <summary>
    ''' Rewrites the row found by the pEmpresa, pBico, pData and pHora key with the values currently
    ''' in the fields, so the key columns themselves can be moved to new values by setting the
    ''' fields before the call. Returns True when at least one row was changed; zero affected rows
    ''' or an exception are logged and give False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pBico As Short, ByVal pData As Date, ByVal pHora As Date) As Boolean
        Dim Ret As Boolean = False
        Try
            ' Each helper call below is given mode 2, with the column text first and the value
            ' second. The SET list relies on them adding to gSQL in this order, and only the first
            ' item carries no leading comma.
            gSQL = "UPDATE Movimento_Abastecimento SET "
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", Bico = ", CStr(mBico))
            sqlData(2, ", Data = ", CStr(mData))
            sqlHora(2, ", Hora = ", CStr(mHora))
            sqlTexto(2, ", [Tempo de Abastecimento] = ", mTempoAbastecimento)
            sqlNumero(2, ", [Codigo do Produto] = ", CStr(mCodigoProduto))
            sqlValor(2, ", [Valor Unitario] = ", CStr(mValorUnitario))
            sqlValor(2, ", Quantidade = ", CStr(mQuantidade))
            sqlValor(2, ", [Valor Total] = ", CStr(mValorTotal))
            sqlBoolean(2, ", Acerto = ", CStr(mAcerto))
            sqlNumero(2, ", [Numero do Cupom] = ", CStr(mNumeroCupom))
            sqlNumero(2, ", [Codigo da ECF] = ", CStr(mCodigoECF))
            sqlTexto(2, ", [Numero do Abastecimento] = ", mNumeroAbastecimento)
            sqlValor(2, ", Encerrante = ", CStr(mEncerrante))
            sqlTexto(2, ", [String da Automacao] = ", mStringAutomacao)
            sqlTexto(2, ", [Documento Gerado] = ", mDocumentoGerado)
            sqlTexto(2, ", [Complemento Documento Gerado] = ", mComplementoDocumentoGerado)
            sqlValor(2, ", [Valor do Desconto] = ", CStr(mValorDesconto))
            sqlValor(2, ", [Encerrante Inicial] = ", mEncerranteInicial.ToString)
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlNumero(2, ", [Codigo do Funcionario] = ", mCodigoFuncionario.ToString)
            sqlNumero(2, ", Periodo = ", mPeriodo.ToString)
            ' The WHERE clause uses the parameters, not the fields, so the old key is matched even
            ' after the fields carry the new one.
            gSQL += " WHERE Empresa = " & pEmpresa
            gSQL += " AND Bico = " & pBico
            gSQL += " AND Data = " & PreparaData(pData)
            gSQL += " AND Hora = " & PreparaHora(pHora)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Ret = True
            Else
                ' Exit Try still passes through Finally, so the command is disposed and False is
                ' returned.
                CriaLogRN(Me.GetType.Name & ":Alterar - condição inconsistente", "", gSQL)
                Exit Try
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro Inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Deletes the row matching the full four-part key given by the parameters; the fields are
    ''' neither read nor cleared. Returns True if any row was removed, and logs and returns False
    ''' when nothing matched or the command failed.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pBico As Short, ByVal pData As Date, ByVal pHora As Date) As Boolean
        Dim Ret As Boolean = False
        Try
            gSQL = "DELETE FROM Movimento_Abastecimento"
            gSQL += " WHERE Empresa = " & pEmpresa
            gSQL += " AND Bico = " & pBico
            gSQL += " AND Data = " & PreparaData(pData)
            gSQL += " AND Hora = " & PreparaHora(pHora)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Ret = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - condição inconsistente", "", gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro Inesperado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Inserts the field values as a new row and returns True when the insert affects a row. An
    ''' exception is logged and gives False.
    ''' </summary>
    Public Function Incluir() As Boolean
        Dim Ret As Boolean = False
        Try
            ' The column list and the 22 helper calls that follow must stay in the same order,
            ' because values are matched to columns by position only.
            gSQL = "INSERT INTO Movimento_Abastecimento ( Empresa, Bico, Data, Hora, [Tempo de Abastecimento], "
            gSQL &= "[Codigo do Produto], [Valor Unitario], Quantidade, [Valor Total], Acerto, "
            gSQL &= "[Numero do Cupom], [Codigo da ECF], [Numero do Abastecimento], Encerrante, [String da Automacao], "
            gSQL &= "[Documento Gerado], [Complemento Documento Gerado], [Valor do Desconto], "
            gSQL &= "[Encerrante Inicial], [Tipo de Combustivel], [Codigo do Funcionario], Periodo ) VALUES ( "
            ' In mode 1 the value comes first and the separator second. Every call is given a
            ' comma except the last, which closes the VALUES list with a parenthesis.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mBico), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlHora(1, CStr(mHora), ", ")
            sqlTexto(1, mTempoAbastecimento, ", ")
            sqlNumero(1, CStr(mCodigoProduto), ", ")
            sqlValor(1, CStr(mValorUnitario), ", ")
            sqlValor(1, CStr(mQuantidade), ", ")
            sqlValor(1, CStr(mValorTotal), ", ")
            sqlBoolean(1, CStr(mAcerto), ", ")
            sqlNumero(1, CStr(mNumeroCupom), ", ")
            sqlNumero(1, CStr(mCodigoECF), ", ")
            sqlTexto(1, mNumeroAbastecimento, ", ")
            sqlValor(1, CStr(mEncerrante), ", ")
            sqlTexto(1, mStringAutomacao, ", ")
            sqlTexto(1, mDocumentoGerado, ", ")
            sqlTexto(1, mComplementoDocumentoGerado, ", ")
            sqlValor(1, CStr(mValorDesconto), ", ")
            sqlValor(1, mEncerranteInicial.ToString, ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlNumero(1, mCodigoFuncionario.ToString, ", ")
            sqlNumero(1, mPeriodo.ToString, " )")
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Ret = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "", gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro Inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Moves to the row just before the current one in Data, Bico, Hora order, among this Empresa's
    ''' rows filtered on 11111. The query is sorted descending and limited to Data up to mData; the
    ''' rows are scanned until the current key is met, and the row after it is loaded. Example with
    ''' equal Hora: rows read as (day 2, bico 1), (day 1, bico 3), (day 1, bico 2) and a current
    ''' record of day 1 bico 3 load day 1 bico 2. If the current key is absent, or is the last row
    ''' read, the fields stay unchanged and False is returned.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim Achou As Boolean = False
        Dim Ret As Boolean = False
        Dim wCondicao As String
        wCondicao = " WHERE Empresa = " & mEmpresa
        wCondicao += " AND [Tempo de Abastecimento] = " & PreparaTexto("11111")
        wCondicao += " AND Data <= " & PreparaData(mData)
        gSQL = PreparaSQL(wCondicao, "ORDER BY Data DESC, Bico DESC, Hora DESC")
        Try
            ' Zero rows and False flags ask Localizar for no TOP clause, no read and no close,
            ' leaving drTabela open for the loop below. The Finally here closes it instead.
            If Localizar(0, False, False, False) Then
                Do While drTabela.Read
                    If Not Achou Then
                        ' All three key parts are compared with And, so each one is evaluated.
                        ' Empresa is not compared because the query already filters on it.
                        If drTabela.Item("Data") = mData And drTabela.Item("Bico") = mBico And drTabela.Item("Hora") = mHora Then
                            Achou = True
                        End If
                    Else
                        ' Reached only on the row after the match, which AtribuiValor loads into
                        ' the fields.
                        Ret = True
                        Call AtribuiValor()
                        Exit Do
                    End If
                Loop
            End If
        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Reads at most one row for the exact key through a TOP 1 query and loads it into the fields.
    ''' Returns False and leaves the fields alone when no row matches.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pBico As Short, ByVal pData As Date, ByVal pHora As Date) As Boolean
        Dim Ret As Boolean = False
        Dim wCondicao As String
        wCondicao = " WHERE Empresa = " & pEmpresa
        wCondicao += " AND Bico = " & pBico
        wCondicao += " AND Data = " & PreparaData(pData)
        wCondicao += " AND Hora = " & PreparaHora(pHora)
        gSQL = PreparaSQL(wCondicao, "")
        Ret = Localizar(1, True, True, True)
        Return Ret
    End Function

    ''' <summary>
    ''' Loads the earliest row by Data, Bico and Hora for the Empresa already in the field, among
    ''' rows filtered on 11111. Unlike LocalizarUltimo, it takes the company from mEmpresa rather
    ''' than from a parameter.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim Ret As Boolean = False
        Dim wCondicao As String
        wCondicao = " WHERE Empresa = " & mEmpresa
        wCondicao += " AND [Tempo de Abastecimento] = " & PreparaTexto("11111")
        gSQL = PreparaSQL(wCondicao, "ORDER BY Data ASC, Bico ASC, Hora ASC")
        Ret = Localizar(1, True, True, True)
        Return Ret
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior, with ascending order and Data from mData onward. The row after
    ''' the current key is loaded, and False is returned when the current key is last or absent.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim Achou As Boolean = False
        Dim Ret As Boolean = False
        Dim wCondicao As String
        wCondicao = " WHERE Empresa = " & mEmpresa
        wCondicao += " AND [Tempo de Abastecimento] = " & PreparaTexto("11111")
        ' Data >= mData keeps rows of the current day that come before the current record, which
        ' is why the loop must skip forward to the matching key instead of taking the first row.
        wCondicao += " AND Data >= " & PreparaData(mData)
        gSQL = PreparaSQL(wCondicao, "ORDER BY Data ASC, Bico ASC, Hora ASC")
        Try
            If Localizar(0, False, False, False) Then
                Do While drTabela.Read
                    If Not Achou Then
                        If drTabela.Item("Data") = mData And drTabela.Item("Bico") = mBico And drTabela.Item("Hora") = mHora Then
                            Achou = True
                        End If
                    Else
                        Ret = True
                        Call AtribuiValor()
                        Exit Do
                    End If
                Loop
            End If
        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Loads the latest row by Data, Bico and Hora for pEmpresa, using the same descending order as
    ''' LocalizarAnterior with TOP 1.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        Dim Ret As Boolean = False
        Dim wCondicao As String
        wCondicao = " WHERE Empresa = " & pEmpresa
        wCondicao += " AND [Tempo de Abastecimento] = " & PreparaTexto("11111")
        gSQL = PreparaSQL(wCondicao, "ORDER BY Data DESC, Bico DESC, Hora DESC")
        Ret = Localizar(1, True, True, True)
        Return Ret
    End Function

    ''' <summary>
    ''' Fills a DataSet table named Movimento_Abastecimento from any query text passed in, leaving
    ''' the fields untouched. When Fill throws, the error is logged and the caller receives Nothing,
    ''' because the function ends without a Return.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Movimento_Abastecimento")
            Return ds
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro inesperado", Err.Description, pSQL)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Copies the current drTabela row into the fields through the property setters. The four key
    ''' columns are read directly, and the rest go through Campo, which turns a database null into
    ''' Nothing. With Option Strict Off, that Nothing becomes 0 for numeric fields, False for Acerto
    ''' and Nothing for the text fields.
    ''' </summary>
    Private Sub AtribuiValor()
        Dim xLocal As Short
        Try
            ' xLocal counts the step reached, so the log names the failing column. On an error,
            ' the fields set before it keep the new row's values while the remaining ones keep the
            ' old ones.
            xLocal = 1
            Empresa = drTabela.Item("Empresa")
            xLocal = 2
            Bico = drTabela.Item("Bico")
            xLocal = 3
            Data = drTabela.Item("Data")
            xLocal = 4
            Hora = drTabela.Item("Hora")
            xLocal = 5
            TempoAbastecimento = Campo("Tempo de Abastecimento")
            xLocal = 6
            CodigoProduto = Campo("Codigo do Produto")
            xLocal = 7
            ValorUnitario = Campo("Valor Unitario")
            xLocal = 8
            Quantidade = Campo("Quantidade")
            xLocal = 9
            ValorTotal = Campo("Valor Total")
            xLocal = 10
            Acerto = Campo("Acerto")
            xLocal = 11
            NumeroCupom = Campo("Numero do Cupom")
            xLocal = 12
            CodigoECF = Campo("Codigo da ECF")
            xLocal = 13
            NumeroAbastecimento = Campo("Numero do Abastecimento")
            xLocal = 14
            Encerrante = Campo("Encerrante")
            xLocal = 15
            StringAutomacao = Campo("String da Automacao")
            xLocal = 16
            DocumentoGerado = Campo("Documento Gerado")
            xLocal = 17
            ComplementoDocumentoGerado = Campo("Complemento Documento Gerado")
            xLocal = 18
            ValorDesconto = Campo("Valor do Desconto")
            xLocal = 19
            EncerranteInicial = Campo("Encerrante Inicial")
            xLocal = 20
            TipoCombustivel = Campo("Tipo de Combustivel")
            xLocal = 21
            CodigoFuncionario = Campo("Codigo do Funcionario")
            xLocal = 22
            Periodo = Campo("Periodo")
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the column value, or Nothing for a database null, so callers need no IsDBNull check.
    ''' An unknown column name raises from the reader.
    ''' </summary>
    Private Function Campo(ByVal pNome As String) As Object
        If IsDBNull(drTabela.Item(pNome)) Then Return Nothing
        Return drTabela.Item(pNome)
    End Function

    ''' <summary>
    ''' Runs the query already in gSQL. A pQtdRegistro above zero adds a TOP clause, pLeRegistro
    ''' reads the first row and returns True only if it exists, pAtribuiValor loads that row into
    ''' the fields, and pFecha closes the reader and command. With pFecha False, they stay open in
    ''' drTabela and cmd for the caller to read and close. With pLeRegistro False, True only means
    ''' the query ran.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim Ret As Boolean = False
        Dim xTam As Short
        xTam = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Splits after the first six characters, the SELECT that PreparaSQL puts at the start.
            ' With 1, SELECT Empresa, ... becomes SELECT Top 1 Empresa, ..., since the seventh
            ' character is the space kept in the second part. gSQL itself is changed, so the
            ' logged text shows the TOP.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, xTam - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then
                    Ret = True
                    If pAtribuiValor Then
                        Call AtribuiValor()
                    End If
                End If
            Else
                Ret = True
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro ao localizar", Err.Description, gSQL)
        Finally
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Builds the SELECT with the same 22 columns that AtribuiValor reads, followed by the
    ''' condition and the order clause. Trim drops the trailing space left when pTipoOrdem is empty,
    ''' as in LocalizarCodigo. The condition text must begin with its own space and WHERE keyword,
    ''' as the callers' strings do.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim x As String = Trim("SELECT Empresa, Bico, Data, Hora, [Tempo de Abastecimento], [Codigo do Produto], [Valor Unitario], Quantidade, [Valor Total], Acerto, [Numero do Cupom], [Codigo da ECF], [Numero do Abastecimento], Encerrante, [String da Automacao], [Documento Gerado], [Complemento Documento Gerado], [Valor do Desconto], [Encerrante Inicial], [Tipo de Combustivel], [Codigo do Funcionario], Periodo FROM Movimento_Abastecimento " & pCondicao & " " & pTipoOrdem)
        Return x
    End Function
End Class
