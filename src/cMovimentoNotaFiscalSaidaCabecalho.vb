' Maps one row of the MovimentoNotaFiscalSaidaCabecalho table to private fields and reads and
' writes it through OLE DB SQL built as text in gSQL and run on gConn. Incluir and Alterar write
' the fields to the table. LocalizarCodigo, LocalizarPrimeiro, LocalizarUltimo, LocalizarAnterior
' and LocalizarProximo fill the fields from a row through Localizar, AtribuiValor and ValorCampo.
' The shared drTabela and cmd carry state between those calls. The Localizar methods rely on the
' fields already holding the current row, and the caller must close the reader when Localizar is
' asked not to. Failures are logged with CriaLogRN and reported as False, 0, 1 or an empty DataSet
' rather than thrown.
#Region "Imports"
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility.Data
#End Region

''' <summary>
''' One instance holds one header row at a time, and every Localizar method that succeeds overwrites
''' all of its fields with the row it finds.
''' </summary>
Public Class cMovimentoNotaFiscalSaidaCabecalho

#Region "Properties de MovimentoNotaFiscalSaidaCabecalho"

    ''' <summary>
    ''' Empresa, Data, Codigo do Documento, Serie and Numero together are the key that Alterar,
    ''' Excluir and LocalizarCodigo put in their WHERE clauses, so all five must match for a row to
    ''' be found or changed.
    ''' </summary>
    Private mEmpresa As Int16
    Private mData As Date
    Private mSerie As String
    Private mNumero As Int32
    Private mDataEmissao As Date
    ''' <summary>
    ''' Although it is a Date, it is written with sqlHora in Incluir and Alterar, while the
    ''' date-only fields use sqlData and the two typing and change dates use sqlDataHora.
    ''' </summary>
    Private mHoraSaida As Date
    Private mCodigoCliente As Int32
    Private mCFOP As String
    Private mCancelada As Boolean
    Private mSubEstoque As Int16
    Private mFormaPagamento As String
    Private mTotalProduto As Decimal
    Private mDesconto As Decimal
    Private mAcrescimo As Decimal
    Private mTotalNota As Decimal
    Private mBaseCalculoICMS As Decimal
    Private mValorICMS As Decimal
    Private mBaseCalculoSubstituicao As Decimal
    Private mValorSubstituicao As Decimal
    Private mValorFrete As Decimal
    Private mValorSeguro As Decimal
    Private mValorIPI As Decimal
    Private mSubstituicao As Decimal
    Private mOutros As Decimal
    Private mInformacaoComplementar1 As String
    Private mInformacaoComplementar2 As String
    Private mInformacaoComplementar3 As String
    Private mInformacaoComplementar4 As String
    Private mInformacaoComplementar5 As String
    Private mInformacaoComplementar6 As String
    Private mDataDigitacao As Date
    Private mDataAlteracao As Date
    Private mCodigoUsuario As Int16
    Private mObservacao As String
    Private mCodigoClienteTemporario As Int32
    ''' <summary>
    ''' Besides being part of the key, it is compared with the code "55" by LocalizarPrimeiro,
    ''' LocalizarUltimo, LocalizarAnterior and LocalizarProximo to split the rows into two groups.
    ''' </summary>
    Private mCodigoDocumento As String
    Private mCnpjCpf As String

    ''' <summary>
    ''' Every property in this region only stores or returns its field, with no check, so whatever a
    ''' caller sets reaches the SQL of Incluir and Alterar as it is.
    ''' </summary>
    Public Property Empresa() As Int16
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Int16)
            mEmpresa = Value
        End Set
    End Property

    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    Public Property Serie() As String
        Get
            Serie = mSerie
        End Get
        Set(ByVal Value As String)
            mSerie = Value
        End Set
    End Property

    Public Property Numero() As Int32
        Get
            Numero = mNumero
        End Get
        Set(ByVal Value As Int32)
            mNumero = Value
        End Set
    End Property

    Public Property DataEmissao() As Date
        Get
            DataEmissao = mDataEmissao
        End Get
        Set(ByVal Value As Date)
            mDataEmissao = Value
        End Set
    End Property

    Public Property HoraSaida() As Date
        Get
            HoraSaida = mHoraSaida
        End Get
        Set(ByVal Value As Date)
            mHoraSaida = Value
        End Set
    End Property

    Public Property CodigoCliente() As Int32
        Get
            CodigoCliente = mCodigoCliente
        End Get
        Set(ByVal Value As Int32)
            mCodigoCliente = Value
        End Set
    End Property

    Public Property CFOP() As String
        Get
            CFOP = mCFOP
        End Get
        Set(ByVal Value As String)
            mCFOP = Value
        End Set
    End Property

    Public Property Cancelada() As Boolean
        Get
            Cancelada = mCancelada
        End Get
        Set(ByVal Value As Boolean)
            mCancelada = Value
        End Set
    End Property

    Public Property SubEstoque() As Int16
        Get
            SubEstoque = mSubEstoque
        End Get
        Set(ByVal Value As Int16)
            mSubEstoque = Value
        End Set
    End Property

    Public Property FormaPagamento() As String
        Get
            FormaPagamento = mFormaPagamento
        End Get
        Set(ByVal Value As String)
            mFormaPagamento = Value
        End Set
    End Property

    Public Property TotalProduto() As Decimal
        Get
            TotalProduto = mTotalProduto
        End Get
        Set(ByVal Value As Decimal)
            mTotalProduto = Value
        End Set
    End Property

    Public Property Desconto() As Decimal
        Get
            Desconto = mDesconto
        End Get
        Set(ByVal Value As Decimal)
            mDesconto = Value
        End Set
    End Property

    Public Property Acrescimo() As Decimal
        Get
            Acrescimo = mAcrescimo
        End Get
        Set(ByVal Value As Decimal)
            mAcrescimo = Value
        End Set
    End Property

    Public Property TotalNota() As Decimal
        Get
            TotalNota = mTotalNota
        End Get
        Set(ByVal Value As Decimal)
            mTotalNota = Value
        End Set
    End Property

    Public Property BaseCalculoICMS() As Decimal
        Get
            BaseCalculoICMS = mBaseCalculoICMS
        End Get
        Set(ByVal Value As Decimal)
            mBaseCalculoICMS = Value
        End Set
    End Property

    Public Property ValorICMS() As Decimal
        Get
            ValorICMS = mValorICMS
        End Get
        Set(ByVal Value As Decimal)
            mValorICMS = Value
        End Set
    End Property

    Public Property BaseCalculoSubstituicao() As Decimal
        Get
            Return mBaseCalculoSubstituicao
        End Get
        Set(ByVal Value As Decimal)
            mBaseCalculoSubstituicao = Value
        End Set
    End Property

    Public Property ValorSubstituicao() As Decimal
        Get
            ValorSubstituicao = mValorSubstituicao
        End Get
        Set(ByVal Value As Decimal)
            mValorSubstituicao = Value
        End Set
    End Property

    Public Property ValorFrete() As Decimal
        Get
            ValorFrete = mValorFrete
        End Get
        Set(ByVal Value As Decimal)
            mValorFrete = Value
        End Set
    End Property

    Public Property ValorSeguro() As Decimal
        Get
            ValorSeguro = mValorSeguro
        End Get
        Set(ByVal Value As Decimal)
            mValorSeguro = Value
        End Set
    End Property

    Public Property ValorIPI() As Decimal
        Get
            Return mValorIPI
        End Get
        Set(ByVal Value As Decimal)
            mValorIPI = Value
        End Set
    End Property

    Public Property Substituicao() As Decimal
        Get
            Substituicao = mSubstituicao
        End Get
        Set(ByVal Value As Decimal)
            mSubstituicao = Value
        End Set
    End Property

    Public Property Outros() As Decimal
        Get
            Outros = mOutros
        End Get
        Set(ByVal Value As Decimal)
            mOutros = Value
        End Set
    End Property

    Public Property InformacaoComplementar1() As String
        Get
            InformacaoComplementar1 = mInformacaoComplementar1
        End Get
        Set(ByVal Value As String)
            mInformacaoComplementar1 = Value
        End Set
    End Property

    Public Property InformacaoComplementar2() As String
        Get
            InformacaoComplementar2 = mInformacaoComplementar2
        End Get
        Set(ByVal Value As String)
            mInformacaoComplementar2 = Value
        End Set
    End Property

    Public Property InformacaoComplementar3() As String
        Get
            InformacaoComplementar3 = mInformacaoComplementar3
        End Get
        Set(ByVal Value As String)
            mInformacaoComplementar3 = Value
        End Set
    End Property

    Public Property InformacaoComplementar4() As String
        Get
            InformacaoComplementar4 = mInformacaoComplementar4
        End Get
        Set(ByVal Value As String)
            mInformacaoComplementar4 = Value
        End Set
    End Property

    Public Property InformacaoComplementar5() As String
        Get
            InformacaoComplementar5 = mInformacaoComplementar5
        End Get
        Set(ByVal Value As String)
            mInformacaoComplementar5 = Value
        End Set
    End Property

    Public Property InformacaoComplementar6() As String
        Get
            InformacaoComplementar6 = mInformacaoComplementar6
        End Get
        Set(ByVal Value As String)
            mInformacaoComplementar6 = Value
        End Set
    End Property

    Public Property DataDigitacao() As Date
        Get
            DataDigitacao = mDataDigitacao
        End Get
        Set(ByVal Value As Date)
            mDataDigitacao = Value
        End Set
    End Property

    Public Property DataAlteracao() As Date
        Get
            DataAlteracao = mDataAlteracao
        End Get
        Set(ByVal Value As Date)
            mDataAlteracao = Value
        End Set
    End Property

    Public Property CodigoUsuario() As Int16
        Get
            CodigoUsuario = mCodigoUsuario
        End Get
        Set(ByVal Value As Int16)
            mCodigoUsuario = Value
        End Set
    End Property

    Public Property Observacao() As String
        Get
            Observacao = mObservacao
        End Get
        Set(ByVal Value As String)
            mObservacao = Value
        End Set
    End Property
    Public Property CodigoClienteTemporario() As Int32
        Get
            CodigoClienteTemporario = mCodigoClienteTemporario
        End Get
        Set(ByVal Value As Int32)
            mCodigoClienteTemporario = Value
        End Set
    End Property
    Public Property CodigoDocumento() As String
        Get
            Return mCodigoDocumento
        End Get
        Set(ByVal Value As String)
            mCodigoDocumento = Value
        End Set
    End Property
    Public Property CnpjCpf() As String
        Get
            Return mCnpjCpf
        End Get
        Set(ByVal Value As String)
            mCnpjCpf = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Keeps the adapter made by MontaDS; it is replaced on each call.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared reader: Localizar opens it, and AtribuiValor, ValorCampo and the navigation loops
    ''' read its current row. It stays open after any Localizar call made with pFecha False until
    ''' the caller closes it.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Shared command, created anew by each method that runs SQL and disposed by that same method,
    ''' or by Localizar when pFecha is True.
    ''' </summary>
    Private cmd As OleDbCommand

#Region "Métodos Principais da Classe"

    ''' <summary>
    ''' The SET list comes from the fields, while the WHERE comes from the parameters. A row's key
    ''' can therefore be changed by passing the old key as parameters with the new values already in
    ''' the fields. For example, passing Numero 10 while mNumero holds 11 renumbers row 10 as 11.
    ''' Returns True only when at least one row was updated.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Int16, ByVal pData As Date, ByVal pCodigoDocumento As String, ByVal pSerie As String, ByVal pNumero As Int32) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE MovimentoNotaFiscalSaidaCabecalho " & "SET "
            ' With 2 as the first argument, the column text comes before the value. Every call
            ' after this one starts its text with a comma, so this call must stay first in the SET
            ' list.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlTexto(2, ", Serie = ", mSerie)
            sqlNumero(2, ", Numero = ", mNumero)
            sqlData(2, ", [Data de Emissao] = ", mDataEmissao)
            sqlHora(2, ", [Hora de Saida] = ", mHoraSaida)
            sqlNumero(2, ", [Codigo de Cliente] = ", mCodigoCliente)
            sqlTexto(2, ", CFOP = ", mCFOP)
            sqlBoolean(2, ", Cancelada = ", mCancelada)
            sqlNumero(2, ", SubEstoque = ", mSubEstoque)
            sqlTexto(2, ", [Forma de Pagamento] = ", mFormaPagamento)
            sqlValor(2, ", [Total de Produto] = ", mTotalProduto)
            sqlValor(2, ", Desconto = ", mDesconto)
            sqlValor(2, ", Acrescimo = ", mAcrescimo)
            sqlValor(2, ", [Total da Nota] = ", mTotalNota)
            sqlValor(2, ", [Base de Calculo de ICMS] = ", mBaseCalculoICMS)
            sqlValor(2, ", [Valor de ICMS] = ", mValorICMS)
            sqlValor(2, ", [Base de Calculo de Substituicao] = ", mBaseCalculoSubstituicao)
            sqlValor(2, ", [Valor de Substituicao] = ", mValorSubstituicao)
            sqlValor(2, ", [Valor de Frete] = ", mValorFrete)
            sqlValor(2, ", [Valor de Seguro] = ", mValorSeguro)
            sqlValor(2, ", [Valor de IPI] = ", mValorIPI)
            sqlValor(2, ", Substituicao = ", mSubstituicao)
            sqlValor(2, ", Outros = ", mOutros)
            sqlTexto(2, ", [Informacao Complementar 1] = ", mInformacaoComplementar1)
            sqlTexto(2, ", [Informacao Complementar 2] = ", mInformacaoComplementar2)
            sqlTexto(2, ", [Informacao Complementar 3] = ", mInformacaoComplementar3)
            sqlTexto(2, ", [Informacao Complementar 4] = ", mInformacaoComplementar4)
            sqlTexto(2, ", [Informacao Complementar 5] = ", mInformacaoComplementar5)
            sqlTexto(2, ", [Informacao Complementar 6] = ", mInformacaoComplementar6)
            sqlDataHora(2, ", [Data de Digitacao] = ", mDataDigitacao)
            sqlDataHora(2, ", [Data de Alteracao] = ", mDataAlteracao)
            sqlNumero(2, ", [Codigo de Usuario] = ", mCodigoUsuario)
            sqlTexto(2, ", Observacao = ", mObservacao)
            sqlNumero(2, ", [Codigo de Cliente Temporario] = ", mCodigoClienteTemporario)
            sqlTexto(2, ", [Codigo do Documento] = ", mCodigoDocumento)
            sqlTexto(2, ", [CNPJ CPF] = ", mCnpjCpf)
            ' The key values are put into the text through PreparaData and PreparaTexto for the
            ' date and strings, and appended directly for the two numbers.
            gSQL &= " WHERE Empresa = " & pEmpresa
            gSQL &= "   AND Data = " & PreparaData(pData)
            gSQL &= "   AND [Codigo do Documento] = " & PreparaTexto(pCodigoDocumento)
            gSQL &= "   AND Serie = " & PreparaTexto(pSerie)
            gSQL &= "   AND Numero = " & pNumero

            cmd = New OleDbCommand(gSQL, gConn)
            ' A statement that ran but matched no row is not an exception, so that case is logged
            ' and returns False separately from the Catch.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", "Err.Description", gSQL)
            End If
        Catch e As Exception
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the same five-column key as Alterar and LocalizarCodigo. Returns False and logs
    ''' when no row matched, and also when the command throws.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Int16, ByVal pData As Date, ByVal pCodigoDocumento As String, ByVal pSerie As String, ByVal pNumero As Int32) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM MovimentoNotaFiscalSaidaCabecalho"
            gSQL &= " WHERE Empresa = " & pEmpresa
            gSQL &= "   AND Data = " & PreparaData(pData)
            gSQL &= "   AND [Codigo do Documento] = " & PreparaTexto(pCodigoDocumento)
            gSQL &= "   AND Serie = " & PreparaTexto(pSerie)
            gSQL &= "   AND Numero = " & pNumero
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", "Err.Description", gSQL)
            End If
        Catch e As Exception
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Counts the headers of one client within one Empresa, so callers can test the result against
    ''' zero. It returns 0 when the query fails, when no row is read or when the count is NULL.
    ''' </summary>
    Public Function ExisteNfCliente(ByVal pEmpresa As Int16, ByVal pCodigoCliente As Int32) As Int16

        ExisteNfCliente = 0

        ' COUNT always returns a single row, so Localizar is called with 0 and adds no Top clause.
        gSQL = "SELECT" & " COUNT(1) AS Qtd"
        gSQL &= "  FROM MovimentoNotaFiscalSaidaCabecalho"
        gSQL &= " WHERE Empresa = " & pEmpresa.ToString
        gSQL &= "   AND [Codigo de Cliente] = " & pCodigoCliente.ToString

        ' Localizar is called with pLeRegistro False, so it only opens the reader and returns
        ' True. The Read below is this method's own, and the reader stays open for it.
        If Localizar(0, False, False, False) Then
            If drTabela.Read Then
                If Not IsDBNull(drTabela("Qtd")) Then
                    ExisteNfCliente = drTabela("Qtd")
                End If
            End If
        End If

        ' Localizar was called with pFecha False, so closing the reader and disposing the command
        ' falls to this method.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Inserts a new row from the current field values. The order of the sql calls below must match
    ''' the column list one for one, because the values are placed by position.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO MovimentoNotaFiscalSaidaCabecalho ( Empresa, Data, Serie, Numero, [Data de Emissao], " _
                & "[Hora de Saida], [Codigo de Cliente], CFOP, Cancelada, SubEstoque, " _
                & "[Forma de Pagamento], [Total de Produto], Desconto, Acrescimo, [Total da Nota], " _
                & "[Base de Calculo de ICMS], [Valor de ICMS], [Base de Calculo de Substituicao], [Valor de Substituicao], [Valor de Frete], " _
                & "[Valor de Seguro], [Valor de IPI], Substituicao, Outros, [Informacao Complementar 1], " _
                & "[Informacao Complementar 2], [Informacao Complementar 3], [Informacao Complementar 4], [Informacao Complementar 5], [Informacao Complementar 6], " _
                & "[Data de Digitacao], [Data de Alteracao], [Codigo de Usuario], Observacao, [Codigo de Cliente Temporario], " _
                & "[Codigo do Documento], [CNPJ CPF] ) VALUES ( "

            ' With 1 as the first argument, the value comes first and the separator after it.
            ' Every call passes ", " except the last one, which closes the VALUES list with " )".
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlTexto(1, mSerie, ", ")
            sqlNumero(1, mNumero, ", ")
            sqlData(1, mDataEmissao, ", ")
            sqlHora(1, mHoraSaida, ", ")
            sqlNumero(1, mCodigoCliente, ", ")
            sqlTexto(1, mCFOP, ", ")
            sqlBoolean(1, mCancelada, ", ")
            sqlNumero(1, mSubEstoque, ", ")
            sqlTexto(1, mFormaPagamento, ", ")
            sqlValor(1, mTotalProduto, ", ")
            sqlValor(1, mDesconto, ", ")
            sqlValor(1, mAcrescimo, ", ")
            sqlValor(1, mTotalNota, ", ")
            sqlValor(1, mBaseCalculoICMS, ", ")
            sqlValor(1, mValorICMS, ", ")
            sqlValor(1, mBaseCalculoSubstituicao, ", ")
            sqlValor(1, mValorSubstituicao, ", ")
            sqlValor(1, mValorFrete, ", ")
            sqlValor(1, mValorSeguro, ", ")
            sqlValor(1, mValorIPI, ", ")
            sqlValor(1, mSubstituicao, ", ")
            sqlValor(1, mOutros, ", ")
            sqlTexto(1, mInformacaoComplementar1, ", ")
            sqlTexto(1, mInformacaoComplementar2, ", ")
            sqlTexto(1, mInformacaoComplementar3, ", ")
            sqlTexto(1, mInformacaoComplementar4, ", ")
            sqlTexto(1, mInformacaoComplementar5, ", ")
            sqlTexto(1, mInformacaoComplementar6, ", ")
            sqlDataHora(1, mDataDigitacao, ", ")
            sqlDataHora(1, mDataAlteracao, ", ")
            sqlNumero(1, mCodigoUsuario, ", ")
            sqlTexto(1, mObservacao, ", ")
            sqlNumero(1, mCodigoClienteTemporario, ", ")
            sqlTexto(1, mCodigoDocumento, ", ")
            sqlTexto(1, mCnpjCpf, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "Err.Description", gSQL)
            End If
        Catch e As Exception
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Moves to the row just before the current one in date, Serie and Numero order, within the
    ''' current Empresa and the document group chosen by pNFe. mEmpresa, mData, mSerie and mNumero
    ''' must already hold the current row. If that row is not found among the results, or it is the
    ''' oldest, the method returns False and the fields are left unchanged.
    ''' </summary>
    Public Function LocalizarAnterior(ByVal pNFe As Boolean) As Boolean
        Dim vAchou As Boolean = False
        Dim vCondicao As String = ""

        LocalizarAnterior = False

        vCondicao &= " WHERE Empresa = " & mEmpresa
        ' With pNFe True only rows whose document code is "55" are searched; with False, all other
        ' codes are searched.
        If pNFe Then
            vCondicao &= "   AND [Codigo do Documento] = " & PreparaTexto("55")
        Else
            vCondicao &= "   AND [Codigo do Documento] <> " & PreparaTexto("55")
        End If
        vCondicao &= "   AND Data <= " & PreparaData(mData)
        gSQL = PreparaSQL(vCondicao, "ORDER BY Data DESC, Serie DESC, Numero DESC")
        ' All rows are read, newest first, from the current date back. Rows of the same date with
        ' a higher Serie or Numero come before the current record, so no row limit is set.
        If Localizar(0, False, False, False) Then
            ' Walks the rows until it meets the current one; the next row read is the answer. For
            ' example, with rows on the same Data ordered (Serie 1, Numero 12), (1, 10), (1, 9)
            ' and the current row at (1, 10), row 12 is skipped, row 10 sets vAchou, and row 9 is
            ' loaded.
            Do While drTabela.Read
                If Not vAchou Then
                    ' The match uses only Data, Serie and Numero. The document group is already
                    ' limited by the WHERE clause, and Empresa by the same clause.
                    If drTabela("Data") = mData And drTabela("Serie") = mSerie And drTabela("Numero") = mNumero Then
                        vAchou = True
                    End If
                Else
                    LocalizarAnterior = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If

        ' The reader was opened with pFecha False, so it is closed here whether or not a row was
        ' found.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Exact lookup by the five-column key. Localizar adds Top 1, reads the row, copies it into the
    ''' fields and closes the reader, so True means the fields now hold that row.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Int16, ByVal pData As Date, ByVal pCodigoDocumento As String, ByVal pSerie As String, ByVal pNumero As Int32) As Boolean
        Dim vCondicao As String = ""

        LocalizarCodigo = False

        vCondicao &= " WHERE Empresa = " & pEmpresa
        vCondicao &= "   AND Data = " & PreparaData(pData)
        vCondicao &= "   AND [Codigo do Documento] = " & PreparaTexto(pCodigoDocumento)
        vCondicao &= "   AND Serie = " & PreparaTexto(pSerie)
        vCondicao &= "   AND Numero = " & pNumero
        gSQL = PreparaSQL(vCondicao, "")
        LocalizarCodigo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Loads the oldest row of the chosen document group. The Empresa comes from the field and not
    ''' from a parameter, so mEmpresa must be set before the call.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal pNFe As Boolean) As Boolean
        LocalizarPrimeiro = False

        Dim vCondicao As String
        vCondicao = " WHERE Empresa = " & mEmpresa
        If pNFe Then
            vCondicao &= "   AND [Codigo do Documento] = " & PreparaTexto("55")
        Else
            vCondicao &= "   AND [Codigo do Documento] <> " & PreparaTexto("55")
        End If
        gSQL = PreparaSQL(vCondicao, "ORDER BY Data ASC, Serie ASC, Numero ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: it needs the same current fields and returns False under the
    ''' same conditions, but it loads the row just after the current one in ascending order.
    ''' </summary>
    Public Function LocalizarProximo(ByVal pNFe As Boolean) As Boolean
        Dim vAchou As Boolean = False
        Dim vCondicao As String = ""

        LocalizarProximo = False

        vCondicao &= " WHERE Empresa = " & mEmpresa
        ' Rows before the current date cannot follow the current row, so they are left out. Rows
        ' on the same date are kept and skipped in the loop until the current row is met.
        vCondicao &= "   AND Data >= " & PreparaData(mData)
        If pNFe Then
            vCondicao &= "   AND [Codigo do Documento] = " & PreparaTexto("55")
        Else
            vCondicao &= "   AND [Codigo do Documento] <> " & PreparaTexto("55")
        End If
        gSQL = PreparaSQL(vCondicao, "ORDER BY Data ASC, Serie ASC, Numero ASC")
        ' Same as LocalizarAnterior, in ascending order: every row dated from mData on is read.
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If Not vAchou Then
                    ' Once the current row sets vAchou, the next row read is loaded by
                    ' AtribuiValor and the loop ends.
                    If drTabela("Data") = mData And drTabela("Serie") = mSerie And drTabela("Numero") = mNumero Then
                        vAchou = True
                    End If
                Else
                    LocalizarProximo = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Returns the highest Numero for the Empresa, document code and Serie, plus one, over all
    ''' dates. For example, if the highest Numero is 41, it returns 42. It returns 1 when there is
    ''' no such row or the query fails.
    ''' </summary>
    Public Function LocalizarProximoNumero(ByVal pEmpresa As Int16, ByVal pCodigoDocumento As String, ByVal pSerie As String) As Int32

        Dim vCondicao As String = ""
        LocalizarProximoNumero = 1

        gSQL = "SELECT" & " Numero"
        gSQL &= "  FROM MovimentoNotaFiscalSaidaCabecalho"
        gSQL &= " WHERE Empresa = " & pEmpresa
        gSQL &= "   AND [Codigo do Documento] = " & PreparaTexto(pCodigoDocumento)
        gSQL &= "   AND Serie = " & PreparaTexto(pSerie)
        ' Sorting descending and asking Localizar for Top 1 leaves only the highest Numero to
        ' read.
        gSQL &= " ORDER BY Numero DESC"

        ' The reader is left open (pFecha False) so the row can be read below, and it is closed
        ' after the If.
        If Localizar(1, False, False, False) Then
            If drTabela.Read Then
                LocalizarProximoNumero = drTabela("Numero") + 1
            End If
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the newest row of the chosen document group. Unlike LocalizarPrimeiro, it takes the
    ''' Empresa as a parameter rather than from mEmpresa.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Int16, ByVal pNFe As Boolean) As Boolean
        LocalizarUltimo = False

        Dim vCondicao As String
        vCondicao = " WHERE Empresa = " & pEmpresa
        If pNFe Then
            vCondicao &= "   AND [Codigo do Documento] = " & PreparaTexto("55")
        Else
            vCondicao &= "   AND [Codigo do Documento] <> " & PreparaTexto("55")
        End If
        gSQL = PreparaSQL(vCondicao, "ORDER BY Data DESC, Serie DESC, Numero DESC")
        LocalizarUltimo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Runs any SELECT the caller supplies and returns its rows in a DataSet table named
    ''' MovimentoNotaFiscalSaidaCabecalho. On failure it logs and returns an empty DataSet, so
    ''' callers should check the table and not expect an exception.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet()

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "MovimentoNotaFiscalSaidaCabecalho")
            MontaDS = ds
        Catch e As Exception
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
            ' The DataSet returned on error has no tables at all, not an empty table with that
            ' name.
            MontaDS = New DataSet()
        End Try
    End Function

    ''' <summary>
    ''' Copies the current reader row into the fields, one column at a time. x records the last
    ''' field attempted so the log shows where the copy stopped. Fields before that point are
    ''' already overwritten and the rest keep their old values. A NULL column is read through
    ''' ValorCampo and gives the default value of its field.
    ''' </summary>
    Private Sub AtribuiValor()
        ' Each step sets xLocal before its assignment, so the value logged by the Catch is the
        ' number of the assignment that failed, counted from 1 for Empresa.
        Dim xLocal As Int16
        Try
            xLocal = 1
            mEmpresa = ValorCampo("Empresa")
            xLocal = 2
            mData = ValorCampo("Data")
            xLocal = 3
            mSerie = ValorCampo("Serie")
            xLocal = 4
            mNumero = ValorCampo("Numero")
            xLocal = 5
            mDataEmissao = ValorCampo("Data de Emissao")
            xLocal = 6
            mHoraSaida = ValorCampo("Hora de Saida")
            xLocal = 7
            mCodigoCliente = ValorCampo("Codigo de Cliente")
            xLocal = 8
            mCFOP = ValorCampo("CFOP")
            xLocal = 9
            mCancelada = ValorCampo("Cancelada")
            xLocal = 10
            mSubEstoque = ValorCampo("SubEstoque")
            xLocal = 11
            mFormaPagamento = ValorCampo("Forma de Pagamento")
            xLocal = 12
            mTotalProduto = ValorCampo("Total de Produto")
            xLocal = 13
            mDesconto = ValorCampo("Desconto")
            xLocal = 14
            mAcrescimo = ValorCampo("Acrescimo")
            xLocal = 15
            mTotalNota = ValorCampo("Total da Nota")
            xLocal = 16
            mBaseCalculoICMS = ValorCampo("Base de Calculo de ICMS")
            xLocal = 17
            mValorICMS = ValorCampo("Valor de ICMS")
            xLocal = 18
            mBaseCalculoSubstituicao = ValorCampo("Base de Calculo de Substituicao")
            xLocal = 19
            mValorSubstituicao = ValorCampo("Valor de Substituicao")
            xLocal = 20
            mValorFrete = ValorCampo("Valor de Frete")
            xLocal = 21
            mValorSeguro = ValorCampo("Valor de Seguro")
            xLocal = 22
            mValorIPI = ValorCampo("Valor de IPI")
            xLocal = 23
            mSubstituicao = ValorCampo("Substituicao")
            xLocal = 24
            mOutros = ValorCampo("Outros")
            xLocal = 25
            mInformacaoComplementar1 = ValorCampo("Informacao Complementar 1")
            xLocal = 26
            mInformacaoComplementar2 = ValorCampo("Informacao Complementar 2")
            xLocal = 27
            mInformacaoComplementar3 = ValorCampo("Informacao Complementar 3")
            xLocal = 28
            mInformacaoComplementar4 = ValorCampo("Informacao Complementar 4")
            xLocal = 29
            mInformacaoComplementar5 = ValorCampo("Informacao Complementar 5")
            xLocal = 30
            mInformacaoComplementar6 = ValorCampo("Informacao Complementar 6")
            xLocal = 31
            mDataDigitacao = ValorCampo("Data de Digitacao")
            xLocal = 32
            mDataAlteracao = ValorCampo("Data de Alteracao")
            xLocal = 33
            mCodigoUsuario = ValorCampo("Codigo de Usuario")
            xLocal = 34
            mObservacao = ValorCampo("Observacao")
            xLocal = 35
            mCodigoClienteTemporario = ValorCampo("Codigo de Cliente Temporario")
            xLocal = 36
            mCodigoDocumento = ValorCampo("Codigo do Documento")
            xLocal = 37
            mCnpjCpf = ValorCampo("CNPJ CPF")
        Catch e As Exception
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a NULL column into Nothing, which VB converts to the default of the target field on
    ''' assignment. For example, a NULL Desconto becomes 0, a NULL Cancelada becomes False, and a
    ''' NULL date becomes the minimum Date. Any other value is returned as it is and converted on
    ''' assignment.
    ''' </summary>
    Private Function ValorCampo(ByVal pCampo As String) As Object
        If IsDBNull(drTabela(pCampo)) Then
            Return Nothing
        End If
        Return drTabela(pCampo)
    End Function

    ''' <summary>
    ''' Runs the SELECT in gSQL and opens drTabela on it. With pLeRegistro it reads the first row
    ''' and returns True only if one exists. With pAtribuiValor it also copies that row into the
    ''' fields. With pFecha it closes the reader and disposes the command at the end. Without
    ''' pLeRegistro it returns True as soon as the query runs, and the caller does the reading.
    ''' Errors are logged and return False.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim vTamSQL As Int16
        Localizar = False
        vTamSQL = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Inserts the row limit right after the first six characters, so gSQL must begin with
            ' SELECT. For example, "SELECT Numero FROM ..." with pQtdRegistro 1 becomes "SELECT
            ' Top 1 Numero FROM ...". With 0 the text is left as it is.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, vTamSQL - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
        Catch e As Exception
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' With pFecha False, the reader and the command stay open even when the query failed,
            ' so callers close them after checking drTabela for Nothing.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the full SELECT of every column that AtribuiValor reads, followed by the given WHERE
    ''' text and ORDER BY text. Each column name here must match the name AtribuiValor asks
    ''' ValorCampo for, or the copy stops at that column.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim vSQL As String

        vSQL = "SELECT" & " Empresa, Data, Serie, Numero, [Data de Emissao], [Hora de Saida], [Codigo de Cliente], CFOP, Cancelada, SubEstoque, [Forma de Pagamento], [Total de Produto], Desconto, Acrescimo, [Total da Nota], [Base de Calculo de ICMS], [Valor de ICMS], [Base de Calculo de Substituicao], [Valor de Substituicao], [Valor de Frete], [Valor de Seguro], [Valor de IPI], Substituicao, Outros, [Informacao Complementar 1], [Informacao Complementar 2], [Informacao Complementar 3], [Informacao Complementar 4], [Informacao Complementar 5], [Informacao Complementar 6], [Data de Digitacao], [Data de Alteracao], [Codigo de Usuario], Observacao, [Codigo de Cliente Temporario], [Codigo do Documento], [CNPJ CPF]" _
                & " FROM MovimentoNotaFiscalSaidaCabecalho" _
                & " " & pCondicao _
                & " " & pTipoOrdem
        ' Trim removes the trailing space left when pTipoOrdem is empty, as in LocalizarCodigo.
        ' The result still starts with SELECT, as Localizar needs for its Top insertion.
        PreparaSQL = Trim(vSQL)
    End Function

#End Region

End Class
