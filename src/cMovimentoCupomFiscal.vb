Option Strict Off
Option Explicit On

Imports System.Data.OleDb

''' <summary>
''' Holds one row of the Movimento_Cupom_Fiscal table in its private fields and moves it to and from
''' the database over the shared connection gConn, building the SQL text in the shared gSQL. A row
''' is identified by Empresa, Codigo da Ecf, Numero do Cupom, Data and Ordem. The Localizar* methods
''' load a matching row into the fields, while Incluir, Alterar and AlterarFormaPagamento write the
''' fields back.
''' </summary>
Public Class cMovimentoCupomFiscal
    ''' <summary>
    ''' Each field backs the property of the same name and maps to one column. Empresa, CodigoEcf,
    ''' NumeroCupom, Data and Ordem together form the key that the lookup, update and delete methods
    ''' filter on.
    ''' </summary>
    Private mEmpresa As Short
    Private mNumeroCupom As Integer
    Private mData As Date
    Private mDataCupom As Date
    Private mOrdem As Short
    ''' <summary>
    ''' AtribuiValor sets this to CDate("00:00:00"), a midnight time value, when the Hora column is
    ''' null.
    ''' </summary>
    Private mHora As Date
    Private mPeriodo As String
    Private mTipoMovimento As String
    Private mCodigoCliente As Integer
    Private mCodigoConveniado As Integer
    Private mCodigoProduto As Integer
    Private mValorUnitario As Decimal
    Private mQuantidade As Decimal
    Private mValorTotal As Decimal
    Private mFormaPagamento As Short
    Private mValorRecebido As Decimal
    Private mNumeroCheque As String
    Private mTelefone As String
    ''' <summary>
    ''' Both cancel flags must be False in the table for an item to count in TotalQtdCodigoData.
    ''' </summary>
    Private mCupomCancelado As Boolean
    Private mItemCancelado As Boolean
    Private mOperador As Short
    Private mCodigoAliquota As Short
    Private mValorDesconto As Decimal
    Private mNome As String
    Private mCPFCNPJ As String
    Private mTipoCombustivel As String
    Private mCodigoEcf As Short
    ''' <summary>
    ''' AtribuiValor loads Codigo do Grupo, Tipo do SubEstoque and Valor Desconto Embutido as 0 when
    ''' the column is null, so 0 can mean either a stored zero or no value.
    ''' </summary>
    Private mCodigoGrupo As Short
    Private mTipoSubEstoque As Short
    Private mValorDescontoEmbutido As Decimal

    'Acesso à Tabela Movimento_Cupom_Fiscal
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Localizar opens this reader. It stays open after Localizar returns only when pFecha is
    ''' False, and then the caller must close it and dispose cmd, as TotalQtdCodigoData does.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Every method that runs SQL replaces this command. It is disposed when that method finishes,
    ''' or by the caller when the reader was left open.
    ''' </summary>
    Private cmd As OleDbCommand


    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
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

    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    Public Property DataCupom() As Date
        Get
            DataCupom = mDataCupom
        End Get
        Set(ByVal Value As Date)
            mDataCupom = Value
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

    Public Property Hora() As Date
        Get
            Hora = mHora
        End Get
        Set(ByVal Value As Date)
            mHora = Value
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

    Public Property TipoMovimento() As String
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As String)
            mTipoMovimento = Value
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

    Public Property CodigoConveniado() As Integer
        Get
            CodigoConveniado = mCodigoConveniado
        End Get
        Set(ByVal Value As Integer)
            mCodigoConveniado = Value
        End Set
    End Property

    Public Property CodigoProduto() As Integer
        Get
            CodigoProduto = mCodigoProduto
        End Get
        Set(ByVal Value As Integer)
            mCodigoProduto = Value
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

    Public Property Quantidade() As Decimal
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal Value As Decimal)
            mQuantidade = Value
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

    Public Property FormaPagamento() As Short
        Get
            FormaPagamento = mFormaPagamento
        End Get
        Set(ByVal Value As Short)
            mFormaPagamento = Value
        End Set
    End Property

    Public Property ValorRecebido() As Decimal
        Get
            ValorRecebido = mValorRecebido
        End Get
        Set(ByVal Value As Decimal)
            mValorRecebido = Value
        End Set
    End Property

    Public Property NumeroCheque() As String
        Get
            NumeroCheque = mNumeroCheque
        End Get
        Set(ByVal Value As String)
            mNumeroCheque = Value
        End Set
    End Property

    Public Property Telefone() As String
        Get
            Telefone = mTelefone
        End Get
        Set(ByVal Value As String)
            mTelefone = Value
        End Set
    End Property

    Public Property CupomCancelado() As Boolean
        Get
            CupomCancelado = mCupomCancelado
        End Get
        Set(ByVal Value As Boolean)
            mCupomCancelado = Value
        End Set
    End Property

    Public Property ItemCancelado() As Boolean
        Get
            ItemCancelado = mItemCancelado
        End Get
        Set(ByVal Value As Boolean)
            mItemCancelado = Value
        End Set
    End Property

    Public Property Operador() As Short
        Get
            Operador = mOperador
        End Get
        Set(ByVal Value As Short)
            mOperador = Value
        End Set
    End Property

    Public Property CodigoAliquota() As Short
        Get
            CodigoAliquota = mCodigoAliquota
        End Get
        Set(ByVal Value As Short)
            mCodigoAliquota = Value
        End Set
    End Property

    Public Property ValorDesconto() As Decimal
        Get
            ValorDesconto = mValorDesconto
        End Get
        Set(ByVal Value As Decimal)
            mValorDesconto = Value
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

    Public Property CPFCNPJ() As String
        Get
            CPFCNPJ = mCPFCNPJ
        End Get
        Set(ByVal Value As String)
            mCPFCNPJ = Value
        End Set
    End Property

    Public Property TipoCombustivel() As String
        Get
            TipoCombustivel = mTipoCombustivel
        End Get
        Set(ByVal Value As String)
            mTipoCombustivel = Value
        End Set
    End Property

    Public Property CodigoEcf() As Short
        Get
            CodigoEcf = mCodigoEcf
        End Get
        Set(ByVal Value As Short)
            mCodigoEcf = Value
        End Set
    End Property

    Public Property CodigoGrupo() As Short
        Get
            CodigoGrupo = mCodigoGrupo
        End Get
        Set(ByVal Value As Short)
            mCodigoGrupo = Value
        End Set
    End Property

    Public Property TipoSubEstoque() As Short
        Get
            TipoSubEstoque = mTipoSubEstoque
        End Get
        Set(ByVal Value As Short)
            mTipoSubEstoque = Value
        End Set
    End Property

    Public Property ValorDescontoEmbutido() As Decimal
        Get
            ValorDescontoEmbutido = mValorDescontoEmbutido
        End Get
        Set(ByVal Value As Decimal)
            mValorDescontoEmbutido = Value
        End Set
    End Property

    ''' <summary>
    ''' Updates one row. The SET list comes from the current fields, while the WHERE clause uses the
    ''' parameters, so passing the row's old key lets the key columns themselves be changed. Returns
    ''' True when at least one row was affected. Zero rows or an exception is logged through
    ''' CriaLogRN with the SQL text, and the function returns False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigoEcf As Short, ByVal pNumeroCupom As Integer, ByVal pData As Date, ByVal pOrdem As Short) As Boolean
        '--------------------------------------------------------------
        'Alterar registro Movimento_Cupom_Fiscal e retornar True
        'ou False se o registro não foi alterado
        '--------------------------------------------------------------

        Alterar = False

        'Monta SQL
        Try
            gSQL = "UPDATE Movimento_Cupom_Fiscal SET "
            ' With first argument 2, each sql* call receives the column text before the value.
            ' Every call after the first carries its own leading comma, so the first must not.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", [Numero do Cupom] = ", CStr(mNumeroCupom))
            sqlData(2, ", Data = ", CStr(mData))
            sqlData(2, ", [Data do Cupom] = ", CStr(mDataCupom))
            sqlNumero(2, ", Ordem = ", CStr(mOrdem))
            sqlHora(2, ", Hora = ", CStr(mHora))
            sqlTexto(2, ", Periodo = ", mPeriodo)
            sqlTexto(2, ", [Tipo do Movimento] = ", mTipoMovimento)
            sqlNumero(2, ", [Codigo do Cliente] = ", CStr(mCodigoCliente))
            sqlNumero(2, ", [Codigo do Conveniado] = ", CStr(mCodigoConveniado))
            sqlNumero(2, ", [Codigo do Produto] = ", CStr(mCodigoProduto))
            sqlValor(2, ", [Valor Unitario] = ", CStr(mValorUnitario))
            sqlValor(2, ", Quantidade = ", CStr(mQuantidade))
            sqlValor(2, ", [Valor Total] = ", CStr(mValorTotal))
            sqlNumero(2, ", [Forma de Pagamento] = ", CStr(mFormaPagamento))
            sqlValor(2, ", [Valor Recebido] = ", CStr(mValorRecebido))
            sqlTexto(2, ", [Numero do Cheque] = ", mNumeroCheque)
            sqlTexto(2, ", Telefone = ", mTelefone)
            sqlBoolean(2, ", [Cupom Cancelado] = ", CStr(mCupomCancelado))
            sqlBoolean(2, ", [Item Cancelado] = ", CStr(mItemCancelado))
            sqlNumero(2, ", Operador = ", CStr(mOperador))
            sqlNumero(2, ", [Codigo da Aliquota] = ", CStr(mCodigoAliquota))
            sqlValor(2, ", [Valor do Desconto] = ", CStr(mValorDesconto))
            sqlTexto(2, ", Nome = ", mNome)
            sqlTexto(2, ", [CPF CNPJ] = ", mCPFCNPJ)
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlNumero(2, ", [Codigo da Ecf] = ", CStr(mCodigoEcf))
            sqlNumero(2, ", [Codigo do Grupo] = ", CStr(mCodigoGrupo))
            sqlNumero(2, ", [Tipo do SubEstoque] = ", CStr(mTipoSubEstoque))
            sqlValor(2, ", [Valor Desconto Embutido] = ", CStr(mValorDescontoEmbutido))

            'SQL para WHERE
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            ' These key tests come from the parameters, not the fields. The date goes through
            ' PreparaData, while the numbers are concatenated with CStr.
            gSQL = gSQL & " AND [Codigo da Ecf] = " & CStr(pCodigoEcf)
            gSQL = gSQL & " AND [Numero do Cupom] = " & CStr(pNumeroCupom)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Ordem = " & CStr(pOrdem)

            ' ExecuteNonQuery needs gConn to be open already; this class never opens it.
            cmd = New OleDbCommand(gSQL, gConn)

            ' ExecuteNonQuery returns the affected row count. A key that matches nothing gives 0
            ' and takes the logging branch instead of raising an error.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar", Err.Description, gSQL)
            End If

        Catch ex As System.Exception
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Copies the payment-related fields onto every item of one cupom. Customer, conveniado,
    ''' payment form, amount received, cheque, phone, operator, discount, name and CPF CNPJ are
    ''' written, and product, quantity and value columns are left alone. Returns True when any row
    ''' was updated, otherwise logs and returns False.
    ''' </summary>
    Public Function AlterarFormaPagamento(ByVal pEmpresa As Short, ByVal pCodigoEcf As Short, ByVal pNumeroCupom As Integer, ByVal pData As Date) As Boolean
        '------------------------------------------------------------------------------------------------------------------------
        'Alterar os items do mesmo cupom quando qualquer campo da forma de pagamento for alterado no primeiro item do cupom
        '------------------------------------------------------------------------------------------------------------------------

        AlterarFormaPagamento = False

        'Monta SQL
        Try
            gSQL = "UPDATE Movimento_Cupom_Fiscal SET "
            ' The first SET item has no leading comma; each later one supplies its own.
            sqlNumero(2, "[Codigo do Cliente] = ", CStr(mCodigoCliente))
            sqlNumero(2, ", [Codigo do Conveniado] = ", CStr(mCodigoConveniado))
            sqlNumero(2, ", [Forma de Pagamento] = ", CStr(mFormaPagamento))
            sqlValor(2, ", [Valor Recebido] = ", CStr(mValorRecebido))
            sqlTexto(2, ", [Numero do Cheque] = ", mNumeroCheque)
            sqlTexto(2, ", Telefone = ", mTelefone)
            sqlNumero(2, ", Operador = ", CStr(mOperador))
            sqlValor(2, ", [Valor do Desconto] = ", CStr(mValorDesconto))
            sqlTexto(2, ", Nome = ", mNome)
            sqlTexto(2, ", [CPF CNPJ] = ", mCPFCNPJ)

            'SQL para WHERE
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            ' There is no Ordem test, so the WHERE matches every item of the cupom identified by
            ' Empresa, Ecf, number and Data. For example, a cupom with items Ordem 1, 2 and 3 gets
            ' all three rows updated, and ExecuteNonQuery returns 3.
            gSQL = gSQL & " AND [Codigo da Ecf] = " & CStr(pCodigoEcf)
            gSQL = gSQL & " AND [Numero do Cupom] = " & CStr(pNumeroCupom)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                AlterarFormaPagamento = True
            Else
                CriaLogRN(Me.GetType.Name & ":AlterarFormaPagamento - Não foi possível alterar", Err.Description, gSQL)
            End If

        Catch ex As System.Exception
            CriaLogRN(Me.GetType.Name & ":AlterarFormaPagamento - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes one row by its full key. Unlike Alterar, a key matching no row returns False without
    ''' logging. An exception is both logged and shown to the user in a message box.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigoEcf As Short, ByVal pNumeroCupom As Integer, ByVal pData As Date, ByVal pOrdem As Short) As Boolean
        '--------------------------------------------------------------
        'Excluir registro Movimento_Cupom_Fiscal e retornar True
        'ou False se o registro não foi excluido
        '--------------------------------------------------------------

        Excluir = False

        'Monta SQL
        Try
            gSQL = "DELETE FROM Movimento_Cupom_Fiscal"

            'SQL para WHERE
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND [Codigo da Ecf] = " & CStr(pCodigoEcf)
            gSQL = gSQL & " AND [Numero do Cupom] = " & CStr(pNumeroCupom)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Ordem = " & CStr(pOrdem)

            cmd = New OleDbCommand(gSQL, gConn)

            ' True only when the database reports a deleted row.
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If

        Catch ex As System.Exception
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any row of the company uses the product. It uses Top 1 and reads the first
    ''' row, but passes pAtribuiValor False, so the loaded fields stay untouched. The result is True
    ''' exactly when such a row exists.
    ''' </summary>
    Public Function ExisteProduto(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        '---------------------------------------------------------------------------------------------------
        'Verificar se existe o produto em Movimento Cupom Fiscal
        '---------------------------------------------------------------------------------------------------

        ExisteProduto = False
        Dim pSQLTemp As String

        ' pSQLTemp starts as Nothing, which the & operator treats as an empty string, so the
        ' condition begins with WHERE.
        pSQLTemp = pSQLTemp & " WHERE Empresa = " & CStr(pEmpresa)
        pSQLTemp = pSQLTemp & "   AND [Codigo do Produto] = " & CStr(pCodigoProduto)

        gSQL = PreparaSQL(pSQLTemp)

        ExisteProduto = Localizar(1, True, False)
    End Function

    ''' <summary>
    ''' Inserts the current fields as a new row, with no lookup made first. Returns True when the
    ''' insert affected a row. Otherwise, or on an exception, it logs through CriaLogRN and returns
    ''' False.
    ''' </summary>
    Public Function Incluir() As Boolean
        '--------------------------------------------------------------------
        'Inclui registro Movimento_Cupom_Fiscal e retorna True se
        'o registro foi incluido
        '--------------------------------------------------------------------

        Incluir = False

        'Monta SQL
        Try
            ' The column list here and the value calls below must stay in the same order: 30
            ' columns matched by 30 values. Moving one without the other shifts every later value
            ' into the wrong column.
            gSQL = "INSERT INTO Movimento_Cupom_Fiscal ( Empresa, [Numero do Cupom], Data, [Data do Cupom], Ordem, "
            gSQL = gSQL & "Hora, Periodo, [Tipo do Movimento], [Codigo do Cliente], [Codigo do Conveniado], "
            gSQL = gSQL & "[Codigo do Produto], [Valor Unitario], Quantidade, [Valor Total], [Forma de Pagamento], "
            gSQL = gSQL & "[Valor Recebido], [Numero do Cheque], Telefone, [Cupom Cancelado], [Item Cancelado], "
            gSQL = gSQL & "Operador, [Codigo da Aliquota], [Valor do Desconto], Nome, [CPF CNPJ], "
            gSQL = gSQL & "[Tipo de Combustivel], [Codigo da Ecf], [Codigo do Grupo], [Tipo do SubEstoque], "
            gSQL = gSQL & "[Valor Desconto Embutido] ) VALUES ( "
            ' With first argument 1, the value comes first and the separator second. The last call
            ' passes " )" to close the VALUES list.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mNumeroCupom), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlData(1, CStr(mDataCupom), ", ")
            sqlNumero(1, CStr(mOrdem), ", ")
            sqlHora(1, CStr(mHora), ", ")
            sqlTexto(1, mPeriodo, ", ")
            sqlTexto(1, mTipoMovimento, ", ")
            sqlNumero(1, CStr(mCodigoCliente), ", ")
            sqlNumero(1, CStr(mCodigoConveniado), ", ")
            sqlNumero(1, CStr(mCodigoProduto), ", ")
            sqlValor(1, CStr(mValorUnitario), ", ")
            sqlValor(1, CStr(mQuantidade), ", ")
            sqlValor(1, CStr(mValorTotal), ", ")
            sqlNumero(1, CStr(mFormaPagamento), ", ")
            sqlValor(1, CStr(mValorRecebido), ", ")
            sqlTexto(1, mNumeroCheque, ", ")
            sqlTexto(1, mTelefone, ", ")
            sqlBoolean(1, CStr(mCupomCancelado), ", ")
            sqlBoolean(1, CStr(mItemCancelado), ", ")
            sqlNumero(1, CStr(mOperador), ", ")
            sqlNumero(1, CStr(mCodigoAliquota), ", ")
            sqlValor(1, CStr(mValorDesconto), ", ")
            sqlTexto(1, mNome, ", ")
            sqlTexto(1, mCPFCNPJ, ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlNumero(1, CStr(mCodigoEcf), ", ")
            sqlNumero(1, CStr(mCodigoGrupo), ", ")
            sqlNumero(1, CStr(mTipoSubEstoque), ", ")
            sqlValor(1, CStr(mValorDescontoEmbutido), " )")

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir", Err.Description, gSQL)
            End If

        Catch ex As System.Exception
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Finds the row immediately before the loaded one in key order, starting from the current
    ''' fields. A row must already be loaded, or the key fields set, before the call.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        '-------------------------------------------------------------------------------------
        'Montar sql para localizar o cupom anterior pela chave primária
        '-------------------------------------------------------------------------------------

        LocalizarAnterior = False
        Dim pSQLTemp As String

        pSQLTemp = " WHERE Empresa = " & CStr(mEmpresa)
        ' The nested OR/AND tests compare the key as a tuple. With Ecf 2, cupom 100, Data D and
        ' Ordem 3 loaded, a row qualifies if Ecf < 2, or Ecf = 2 and cupom < 100, or cupom 100
        ' with Data before D, or Data D with Ordem below 3.
        pSQLTemp = pSQLTemp & " AND ([Codigo da Ecf] < " & CStr(mCodigoEcf) & " OR ([Codigo da Ecf] = " & CStr(mCodigoEcf)
        pSQLTemp = pSQLTemp & " AND ([Numero do Cupom] < " & CStr(mNumeroCupom) & " OR ([Numero do Cupom] = " & CStr(mNumeroCupom)
        pSQLTemp = pSQLTemp & " AND (Data < " & PreparaData(mData) & " OR (Data = " & PreparaData(mData) & " AND Ordem < " & CStr(mOrdem) & "))))))"

        ' The descending sort follows the same column order as the comparison above, so Top 1
        ' returns the nearest qualifying row rather than an arbitrary earlier one.
        gSQL = PreparaSQL(pSQLTemp, "ORDER BY Empresa DESC, [Codigo da Ecf] DESC, [Numero do Cupom] DESC, Data DESC, Ordem DESC")
        ' On success Localizar loads the row into the fields, so calling again steps one more row
        ' back. On failure the fields keep the previous row.
        If Localizar(1) Then LocalizarAnterior = True
    End Function

    ''' <summary>
    ''' Loads the one row with the given full key into the fields. Returns False and leaves the
    ''' fields unchanged when no row matches.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigoEcf As Short, ByVal pNumeroCupom As Integer, ByVal pData As Date, ByVal pOrdem As Short) As Boolean
        '--------------------------------------------------------------------
        'Localizar pela chave primária
        '--------------------------------------------------------------------

        LocalizarCodigo = False
        Dim pSQLTemp As String

        pSQLTemp = " WHERE Empresa = " & CStr(pEmpresa)
        pSQLTemp = pSQLTemp & " AND [Codigo da Ecf] = " & CStr(pCodigoEcf)
        pSQLTemp = pSQLTemp & " AND [Numero do Cupom] = " & CStr(pNumeroCupom)
        pSQLTemp = pSQLTemp & " AND Data = " & PreparaData(pData)
        pSQLTemp = pSQLTemp & " AND Ordem = " & CStr(pOrdem)

        gSQL = PreparaSQL(pSQLTemp)
        If Localizar(1) Then LocalizarCodigo = True
    End Function

    ''' <summary>
    ''' Uses the Empresa field, not a parameter, so Empresa must be set before the call. The lowest
    ''' key of that company is loaded into the fields.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        '-------------------------------------------------------------------------------------
        'Montar sql para localizar o primeiro cupom
        '-------------------------------------------------------------------------------------

        LocalizarPrimeiro = False
        Dim pSQLTemp As String

        pSQLTemp = " WHERE Empresa = " & CStr(mEmpresa)

        ' Ascending key order plus Top 1 gives the company's first row.
        gSQL = PreparaSQL(pSQLTemp, "ORDER BY [Codigo da Ecf] ASC, [Numero do Cupom] ASC, Data ASC, Ordem ASC")
        If Localizar(1) Then LocalizarPrimeiro = True
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior, using &gt; comparisons and ascending order. With Ecf 2, cupom
    ''' 100, Data D and Ordem 3 loaded, the next row is the smallest key among those with a higher
    ''' Ecf, or a higher cupom under Ecf 2, or a later Data under cupom 100, or an Ordem above 3
    ''' under the same Data.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        '-------------------------------------------------------------------------------------
        'Montar sql para localizar o cupom seguinte pela chave primária
        '-------------------------------------------------------------------------------------

        LocalizarProximo = False
        Dim pSQLTemp As String

        pSQLTemp = " WHERE Empresa = " & CStr(mEmpresa)
        ' Each nested level only applies when all earlier key columns are equal to the loaded
        ' values.
        pSQLTemp = pSQLTemp & " AND ([Codigo da Ecf] > " & CStr(mCodigoEcf) & " OR ([Codigo da Ecf] = " & CStr(mCodigoEcf)
        pSQLTemp = pSQLTemp & " AND ([Numero do Cupom] > " & CStr(mNumeroCupom) & " OR ([Numero do Cupom] = " & CStr(mNumeroCupom)
        pSQLTemp = pSQLTemp & " AND (Data > " & PreparaData(mData) & " OR (Data = " & PreparaData(mData) & " AND Ordem > " & CStr(mOrdem) & "))))))"

        gSQL = PreparaSQL(pSQLTemp, "ORDER BY [Codigo da Ecf] ASC, [Numero do Cupom] ASC, Data ASC, Ordem ASC")
        ' Repeated calls walk forward one row at a time, because each success overwrites the
        ' fields used as the starting point.
        If Localizar(1) Then LocalizarProximo = True
    End Function

    ''' <summary>
    ''' Same as LocalizarPrimeiro but with descending order, and the company code is taken as a
    ''' parameter instead of from the field.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        '-------------------------------------------------------------------------------------
        'Montar sql para localizar o ultimo cupom
        '-------------------------------------------------------------------------------------

        LocalizarUltimo = False
        Dim pSQLTemp As String

        pSQLTemp = " WHERE Empresa = " & CStr(pEmpresa)

        gSQL = PreparaSQL(pSQLTemp, "ORDER BY [Codigo da Ecf] DESC, [Numero do Cupom] DESC, Data DESC, Ordem DESC")
        If Localizar(1) Then LocalizarUltimo = True
    End Function

    ''' <summary>
    ''' Runs any caller-supplied SELECT and returns the result as a DataSet whose table is named
    ''' Movimento_Cupom_Fiscal. On an exception it shows the message and returns Nothing, since
    ''' MontaDS is never assigned on that path.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        '---------------------------------------------------------------------------------
        'Monta um ds com o pSQL e retorna
        '---------------------------------------------------------------------------------

        Dim pDataset As New DataSet

        Try
            ' daTabela is used only here. Fill opens gConn itself if it is closed and closes it
            ' again afterwards.
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            'Preenchendo o DataSet
            daTabela.Fill(pDataset, "Movimento_Cupom_Fiscal")
            MontaDS = pDataset
        Catch ex As System.Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            pDataset.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sums Quantidade for one product of a company over an inclusive date range, leaving out
    ''' cancelled cupons and cancelled items. Returns 0 when nothing matches, because SUM over no
    ''' rows yields a null that the IsDBNull test skips.
    ''' </summary>
    Public Function TotalQtdCodigoData(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer, ByVal pDataInicial As Date, ByVal pDataFinal As Date) As Decimal
        '-------------------------------------------------------------------------------------------------
        'Retorna a quantidade total do código de um produto entre datas.
        '-------------------------------------------------------------------------------------------------

        TotalQtdCodigoData = 0
        ' The SQL is built here rather than through PreparaSQL because it selects an aggregate,
        ' not the row columns. It still starts with SELECT, as Localizar expects.
        gSQL = "SELECT SUM(Quantidade) AS Total"
        gSQL = gSQL & " FROM Movimento_Cupom_Fiscal"
        gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & " AND [Codigo do Produto] = " & CStr(pCodigoProduto)
        gSQL = gSQL & " AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & " AND Data <= " & PreparaData(pDataFinal)
        ' PreparaBooleano supplies the False literal in the form the query text needs, as the
        ' sqlBoolean helper does for writes.
        gSQL = gSQL & " AND [Cupom Cancelado] = " & PreparaBooleano(False)
        gSQL = gSQL & " AND [Item Cancelado] = " & PreparaBooleano(False)

        ' pQtdRegistro 0 skips the Top insertion, and pAtribuiValor False keeps the fields intact.
        ' pFecha False leaves the reader open so the Total column can still be read here.
        If Localizar(0, True, False, False) Then
            If Not (IsDBNull(drTabela("Total"))) Then _
            TotalQtdCodigoData = CDec(drTabela("Total"))
        End If
        ' Because Localizar was told not to close, the reader and command are released here.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Copies the current reader row into the properties. It is called only by Localizar after a
    ''' successful Read, and its column names must match the SELECT list built by PreparaSQL.
    ''' </summary>
    Private Sub AtribuiValor()
        '-------------------------------------------------------------------------------------------------
        'Atribui o valor do datareader as propriedades desta classe
        '-------------------------------------------------------------------------------------------------

        Empresa = CShort(drTabela("Empresa"))
        ' Relies on Option Strict Off to convert the reader's Object value to Integer implicitly.
        NumeroCupom = drTabela("Numero do Cupom")
        Data = CDate(drTabela("Data"))
        ' Data do Cupom and Hora may be null. A null loads as CDate("00:00:00"), a midnight time
        ' value.
        If (IsDBNull(drTabela("Data do Cupom"))) Then
            DataCupom = CDate("00:00:00")
        Else
            DataCupom = CDate(drTabela("Data do Cupom"))
        End If
        Ordem = CShort(drTabela("Ordem"))
        If (IsDBNull(drTabela("Hora"))) Then
            Hora = CDate("00:00:00")
        Else
            Hora = CDate(drTabela("Hora"))
        End If
        ' Columns from here down with no IsDBNull test are expected to be non-null. A null makes
        ' the CStr, CInt, CDec, CShort or CBool conversion throw, which Localizar catches and
        ' shows in a message box.
        Periodo = CStr(drTabela("Periodo"))
        TipoMovimento = CStr(drTabela("Tipo do Movimento"))
        CodigoCliente = CInt(drTabela("Codigo do Cliente"))
        CodigoConveniado = CInt(drTabela("Codigo do Conveniado"))
        CodigoProduto = CInt(drTabela("Codigo do Produto"))
        ValorUnitario = CDec(drTabela("Valor Unitario"))
        Quantidade = CDec(drTabela("Quantidade"))
        ValorTotal = CDec(drTabela("Valor Total"))
        FormaPagamento = CShort(drTabela("Forma de Pagamento"))
        ValorRecebido = CDec(drTabela("Valor Recebido"))
        NumeroCheque = CStr(drTabela("Numero do Cheque"))
        Telefone = CStr(drTabela("Telefone"))
        CupomCancelado = CBool(drTabela("Cupom Cancelado"))
        ItemCancelado = CBool(drTabela("Item Cancelado"))
        Operador = CShort(drTabela("Operador"))
        CodigoAliquota = CShort(drTabela("Codigo da Aliquota"))
        ValorDesconto = CDec(drTabela("Valor do Desconto"))
        Nome = CStr(drTabela("Nome"))
        CPFCNPJ = CStr(drTabela("CPF CNPJ"))
        TipoCombustivel = CStr(drTabela("Tipo de Combustivel"))
        CodigoEcf = CShort(drTabela("Codigo da Ecf"))
        ' The last three columns load as 0 when null.
        If (IsDBNull(drTabela("Codigo do Grupo"))) Then
            CodigoGrupo = 0
        Else
            CodigoGrupo = CShort(drTabela("Codigo do Grupo"))
        End If
        If (IsDBNull(drTabela("Tipo do SubEstoque"))) Then
            TipoSubEstoque = 0
        Else
            TipoSubEstoque = CShort(drTabela("Tipo do SubEstoque"))
        End If
        If (IsDBNull(drTabela("Valor Desconto Embutido"))) Then
            ValorDescontoEmbutido = 0
        Else
            ValorDescontoEmbutido = CDec(drTabela("Valor Desconto Embutido"))
        End If
    End Sub

    ''' <summary>
    ''' Runs whatever SELECT is currently in gSQL, so the caller must set gSQL first, usually
    ''' through PreparaSQL. Every caller in this class passes 0 or 1 for pQtdRegistro.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, Optional ByVal pLeRegistro As Boolean = True, Optional ByVal pAtribuiValor As Boolean = True, Optional ByVal pFecha As Boolean = True) As Boolean
        '-----------------------------------------------------------------------------
        ' Abre a tabela conforme SQL pré-definido
        ' Se pQtdRegistro > 0 retorna este valor de registros
        ' Se pLeRegistro = True então lê primeiro registro, senão não lê nenhum
        ' Se pAtribuiValor = True alimenta variáveis da classe 
        ' Se pFecha = True então fecha o datareader 
        ' Retorna True se localizou ou False se não localizou.
        '-----------------------------------------------------------------------------

        Dim pTamanho As Short
        Dim pAux As String
        Localizar = False

        'Ajustando o gSQL
        pTamanho = Len(gSQL)
        If (pQtdRegistro > 0) Then
            ' Inserts Top n after the first six characters, which must be SELECT. For example,
            ' "SELECT Empresa, ..." of length L becomes "SELECT", then " Top 1", then the
            ' remaining L-6 characters, giving "SELECT Top 1 Empresa, ...". With 0 the query runs
            ' unchanged.
            pAux = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, pTamanho - 6)
            gSQL = pAux
        End If

        'Executa DataReader
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            ' Replaces both cmd and drTabela, so any reader left open by an earlier call is no
            ' longer reachable through the field.
            drTabela = cmd.ExecuteReader()

            'Lê primeiro registro
            If pLeRegistro = True Then
                If drTabela.Read() Then
                    Localizar = True
                    ' The fields change only when a row was actually read, so a miss leaves the
                    ' previously loaded row in place.
                    If pAtribuiValor = True Then AtribuiValor()
                End If
            Else 'Apenas tem registros
                ' With pLeRegistro False, the result is True whenever the query ran, whether or
                ' not it returned rows.
                Localizar = True
            End If

        Catch ex As System.Exception
            ' Errors are shown to the user here rather than logged through CriaLogRN as the write
            ' methods do.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' With pFecha False, both the reader and cmd stay open for the caller to release.
            If pFecha = True Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns the full SELECT of all 30 columns, followed by the condition and an optional ORDER
    ''' BY. Trim drops the trailing space left when no order is given. The text must begin with
    ''' SELECT, because Localizar splices Top n in after the first six characters.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, Optional ByVal pTipoOrdem As String = "") As String
        '-------------------------------------------------------------------------------------
        'Define o sql dos botões de localizar do formulário
        '-------------------------------------------------------------------------------------

        PreparaSQL = Trim("SELECT Empresa, [Numero do Cupom], Data, [Data do Cupom], Ordem, Hora, " & _
                        "Periodo, [Tipo do Movimento], [Codigo do Cliente], [Codigo do Conveniado], " & _
                        "[Codigo do Produto], [Valor Unitario], Quantidade, [Valor Total], [Forma de Pagamento], " & _
                        "[Valor Recebido], [Numero do Cheque], Telefone, [Cupom Cancelado], [Item Cancelado], " & _
                        "Operador, [Codigo da Aliquota], [Valor do Desconto], Nome, [CPF CNPJ], " & _
                        "[Tipo de Combustivel], [Codigo da Ecf], [Codigo do Grupo], [Tipo do SubEstoque], " & _
                        "[Valor Desconto Embutido] FROM Movimento_Cupom_Fiscal " & pCondicao & " " & pTipoOrdem)
    End Function

End Class
