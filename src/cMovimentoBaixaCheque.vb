Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Data.OleDb

''' <summary>
''' Maps one row of the Baixa_Cheque table, keyed by company, emission date, account number and
''' cheque number, to a set of properties, and provides insert, update, delete, lookup, navigation
''' and sum operations against it. Operations build SQL text in the shared gSQL and run it on gConn.
''' Read operations go through Localizar, which can prefix a Top limit, open a reader, read the
''' first row and copy it into the properties via AtribuiValor. Navigation methods take the loaded
''' row as the current position, so a lookup such as LocalizarPrimeiro or LocalizarRegistro must run
''' before LocalizarProximo or LocalizarAnterior. The command and reader are instance fields shared
''' by every method, so calls on one instance must not overlap.
''' </summary>
Public Class cMovimentoBaixaCheque

    Private mEmpresa As Short
    Private mDataEmissao As DateTime
    Private mNumeroConta As String
    Private mNumeroCheque As String
    Private mPeriodo As String
    Private mTipoMovimento As String
    Private mAgencia As String
    Private mValor As Decimal
    Private mDataVencimento As DateTime
    Private mEmitente As String
    Private mOrdemDigitacao As Short
    Private mCodigoBarra1 As String
    Private mCodigoBarra2 As String
    Private mCodigoBarra3 As String
    Private mBancoAgencia As String
    Private mTelefone As String
    Private mNumeroMovimentoCaixa As Integer
    Private mCodigoVendedor As Short
    Private mCpfCnpj As String
    Private mNumeroIlha As Short
    Private mDataCustodia As DateTime
    Private mDataPagamento As DateTime
    Private mPeriodoPagamento As Short

    ''' <summary>
    ''' Only MontaDS assigns this adapter; a new one replaces the previous on each call.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Reader shared by Localizar and its callers; when Localizar is told not to close it, the
    ''' calling method reads from it and closes it itself.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Command recreated by every database method and disposed in its Finally block, or by the
    ''' caller after Localizar when the reader is left open.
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


    ''' <summary>
    ''' Part of the row key, and also the starting point of the date filter in LocalizarProximo and
    ''' LocalizarAnterior.
    ''' </summary>
    Public Property DataEmissao() As Date
        Get
            DataEmissao = mDataEmissao
        End Get
        Set(ByVal Value As Date)
            mDataEmissao = Value
        End Set
    End Property


    Public Property NumeroConta() As String
        Get
            NumeroConta = mNumeroConta
        End Get
        Set(ByVal Value As String)
            mNumeroConta = Value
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

    Public Property Agencia() As String
        Get
            Agencia = mAgencia
        End Get
        Set(ByVal Value As String)
            mAgencia = Value
        End Set
    End Property

    Public Property Valor() As Decimal
        Get
            Valor = mValor
        End Get
        Set(ByVal Value As Decimal)
            mValor = Value
        End Set
    End Property

    Public Property DataVencimento() As Date
        Get
            DataVencimento = mDataVencimento
        End Get
        Set(ByVal Value As Date)
            mDataVencimento = Value
        End Set
    End Property

    Public Property Emitente() As String
        Get
            Emitente = mEmitente
        End Get
        Set(ByVal Value As String)
            mEmitente = Value
        End Set
    End Property

    ''' <summary>
    ''' Sort key within a day, period and movement type; LocalizarOrdemDigitacao returns its highest
    ''' value for such a group.
    ''' </summary>
    Public Property OrdemDigitacao() As Short
        Get
            OrdemDigitacao = mOrdemDigitacao
        End Get
        Set(ByVal Value As Short)
            mOrdemDigitacao = Value
        End Set
    End Property

    Public Property CodigoBarra1() As String
        Get
            CodigoBarra1 = mCodigoBarra1
        End Get
        Set(ByVal Value As String)
            mCodigoBarra1 = Value
        End Set
    End Property

    Public Property CodigoBarra2() As String
        Get
            CodigoBarra2 = mCodigoBarra2
        End Get
        Set(ByVal Value As String)
            mCodigoBarra2 = Value
        End Set
    End Property

    Public Property CodigoBarra3() As String
        Get
            CodigoBarra3 = mCodigoBarra3
        End Get
        Set(ByVal Value As String)
            mCodigoBarra3 = Value
        End Set
    End Property

    Public Property BancoAgencia() As String
        Get
            BancoAgencia = mBancoAgencia
        End Get
        Set(ByVal Value As String)
            mBancoAgencia = Value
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

    Public Property NumeroMovimentoCaixa() As Integer
        Get
            NumeroMovimentoCaixa = mNumeroMovimentoCaixa
        End Get
        Set(ByVal Value As Integer)
            mNumeroMovimentoCaixa = Value
        End Set
    End Property

    Public Property CodigoVendedor() As Short
        Get
            CodigoVendedor = mCodigoVendedor
        End Get
        Set(ByVal Value As Short)
            mCodigoVendedor = Value
        End Set
    End Property

    Public Property CpfCnpj() As String
        Get
            CpfCnpj = mCpfCnpj
        End Get
        Set(ByVal Value As String)
            mCpfCnpj = Value
        End Set
    End Property

    Public Property NumeroIlha() As Short
        Get
            NumeroIlha = mNumeroIlha
        End Get
        Set(ByVal Value As Short)
            mNumeroIlha = Value
        End Set
    End Property


    Public Property DataCustodia() As Date
        Get
            DataCustodia = mDataCustodia
        End Get
        Set(ByVal Value As Date)
            mDataCustodia = Value
        End Set
    End Property

    Public Property DataPagamento() As Date
        Get
            DataPagamento = mDataPagamento
        End Get
        Set(ByVal Value As Date)
            mDataPagamento = Value
        End Set
    End Property

    Public Property PeriodoPagamento() As Short
        Get
            PeriodoPagamento = mPeriodoPagamento
        End Get
        Set(ByVal Value As Short)
            mPeriodoPagamento = Value
        End Set

    End Property


    ''' <summary>
    ''' The parameters identify the row as it is stored now, while the new values, key columns
    ''' included, come from the properties; this lets a caller change the key by passing the old key
    ''' here after setting the new one. Returns True only when at least one row was updated.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, _
                            ByVal pDataEmissao As DateTime, _
                            ByVal pNumeroConta As String, _
                            ByVal pNumeroCheque As String) As Boolean

        Alterar = False

        Try

            gSQL = "UPDATE Baixa_Cheque SET "
            ' Mode 2 with the column fragment before the value builds the SET list; the first
            ' fragment has no leading comma and every later one starts with ", ", so the order of
            ' these calls fixes the commas.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlData(2, ", [Data de Emissao] = ", CStr(mDataEmissao))
            sqlTexto(2, ", [Numero da Conta] = ", mNumeroConta)
            sqlTexto(2, ", [Numero do Cheque] = ", mNumeroCheque)
            sqlTexto(2, ", Periodo = ", mPeriodo)
            sqlTexto(2, ", [Tipo do Movimento] = ", mTipoMovimento)
            sqlTexto(2, ", Agencia = ", mAgencia)
            sqlValor(2, ", Valor = ", CStr(mValor))
            sqlData(2, ", [Data do Vencimento] = ", CStr(mDataVencimento))
            sqlTexto(2, ", Emitente = ", mEmitente)
            sqlNumero(2, ", [Ordem da Digitacao] = ", CStr(mOrdemDigitacao))
            sqlTexto(2, ", [Codigo de Barra 1] = ", mCodigoBarra1)
            sqlTexto(2, ", [Codigo de Barra 2] = ", mCodigoBarra2)
            sqlTexto(2, ", [Codigo de Barra 3] = ", mCodigoBarra3)
            sqlTexto(2, ", [Banco Agencia] = ", mBancoAgencia)
            sqlTexto(2, ", Telefone = ", mTelefone)
            sqlNumero(2, ", [Numero do Movimento do Caixa] = ", CStr(mNumeroMovimentoCaixa))
            sqlNumero(2, ", [Codigo do Vendedor] = ", CStr(mCodigoVendedor))
            sqlTexto(2, ", [CPF CNPJ] = ", mCpfCnpj)
            sqlNumero(2, ", [Numero da Ilha] = ", CStr(mNumeroIlha))
            sqlData(2, ", [Data da Custodia] = ", CStr(mDataCustodia))
            sqlData(2, ", [Data do Pagamento] = ", CStr(mDataPagamento))
            sqlNumero(2, ", [Periodo do Pagamento] = ", CStr(mPeriodoPagamento))

            ' The WHERE clause uses the parameters rather than the fields, so an update whose key
            ' properties were changed still finds the stored row.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
            gSQL = gSQL & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
            gSQL = gSQL & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)

            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the affected row count; zero means no row had that key, and
            ' the method then returns False without a message.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If

        Catch
            ' Any error ends in a message box and a False result; no exception reaches the caller.
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the rows matching all four key values and returns True when at least one was
    ''' removed; when nothing matched it returns False silently.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, _
                             ByVal pDataEmissao As DateTime, _
                             ByVal pNumeroConta As String, _
                             ByVal pNumeroCheque As String) As Boolean

        Excluir = False

        Try

            gSQL = "DELETE FROM Baixa_Cheque"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
            gSQL = gSQL & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
            gSQL = gSQL & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)

            cmd = New OleDbCommand(gSQL, gConn)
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
    ''' Reads the first matching row only to test whether it exists: it is not copied into the
    ''' properties and the reader is closed before returning.
    ''' </summary>
    Public Function ExisteRegistro(ByVal pEmpresa As Short, _
                                   ByVal pDataEmissao As DateTime, _
                                   ByVal pNumeroConta As String, _
                                   ByVal pNumeroCheque As String) As Boolean

        ExisteRegistro = False

        Dim Condicao As String = " WHERE Empresa = " & pEmpresa
        Condicao = Condicao & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        Condicao = Condicao & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
        Condicao = Condicao & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)

        ' No ORDER BY is needed because the full key is compared for equality.
        Dim OrdenaCampo As String = ""

        gSQL = PreparaSQL(Condicao, OrdenaCampo)

        ' Localizar adds Top 1, reads, skips AtribuiValor and closes, so the result is simply
        ' whether a row came back.
        ExisteRegistro = Localizar(1, True, False, True)

    End Function


    ''' <summary>
    ''' Inserts one row from the current property values and returns True when the insert reports at
    ''' least one affected row.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try

            ' The column order here must match the order of the helper calls below, value for
            ' value, or data lands in the wrong columns.
            gSQL = "INSERT INTO Baixa_Cheque ( Empresa, [Data de Emissao], [Numero da Conta], [Numero do Cheque], Periodo, "
            gSQL = gSQL & "[Tipo do Movimento], Agencia, Valor, [Data do Vencimento], Emitente, [Ordem da Digitacao], "
            gSQL = gSQL & "[Codigo de Barra 1], [Codigo de Barra 2], [Codigo de Barra 3], [Banco Agencia], "
            gSQL = gSQL & "Telefone, [Numero do Movimento do Caixa], [Codigo do Vendedor], [CPF CNPJ], [Numero da Ilha], "
            gSQL = gSQL & "[Data da Custodia], [Data do Pagamento], [Periodo do Pagamento] ) VALUES ( "

            ' Mode 1 takes the value first and the separator second, the reverse of the UPDATE
            ' layout; every call appends ", " except the last.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mDataEmissao), ", ")
            sqlTexto(1, mNumeroConta, ", ")
            sqlTexto(1, mNumeroCheque, ", ")
            sqlTexto(1, mPeriodo, ", ")
            sqlTexto(1, mTipoMovimento, ", ")
            sqlTexto(1, mAgencia, ", ")
            sqlValor(1, CStr(mValor), ", ")
            sqlData(1, CStr(mDataVencimento), ", ")
            sqlTexto(1, mEmitente, ", ")
            sqlNumero(1, CStr(mOrdemDigitacao), ", ")
            sqlTexto(1, mCodigoBarra1, ", ")
            sqlTexto(1, mCodigoBarra2, ", ")
            sqlTexto(1, mCodigoBarra3, ", ")
            sqlTexto(1, mBancoAgencia, ", ")
            sqlTexto(1, mTelefone, ", ")
            sqlNumero(1, CStr(mNumeroMovimentoCaixa), ", ")
            sqlNumero(1, CStr(mCodigoVendedor), ", ")
            sqlTexto(1, mCpfCnpj, ", ")
            sqlNumero(1, CStr(mNumeroIlha), ", ")
            sqlData(1, CStr(mDataCustodia), ", ")
            sqlData(1, CStr(mDataPagamento), ", ")
            ' The last value is followed by " )" to close the VALUES list instead of another
            ' comma.
            sqlNumero(1, CStr(mPeriodoPagamento), " )")

            cmd = New OleDbCommand(gSQL, gConn)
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
    ''' Moves to the row just before the current one in the sort order and loads it into the
    ''' properties. Returns False when the current row is not found or is already first.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        LocalizarAnterior = False

        ' Only rows on or before the current emission date can precede the current row, so later
        ' dates are excluded up front.
        Dim Condicao As String = "WHERE Empresa = " & mEmpresa
        Condicao = Condicao & " AND [Data de Emissao] <= " & PreparaData(mDataEmissao)
        ' Descending order walks backwards, so the row after the current one in this list is the
        ' one before it in the normal ascending order.
        Dim OrdenaCampo As String = " ORDER BY Empresa DESC, [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC,"
        OrdenaCampo = OrdenaCampo & " [Ordem da Digitacao] DESC, [Numero da Conta] DESC, [Numero do Cheque] DESC"

        gSQL = PreparaSQL(Condicao, OrdenaCampo)

        Dim LeuRegistro As Boolean = False

        ' Pass 0 so no Top limit is added, and False so the reader is left positioned before the
        ' first row and still open for the loop below.
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If Not LeuRegistro Then
                    ' The current row is found by comparing the six fields that identify it within
                    ' the company; Empresa is already fixed by the WHERE clause.
                    If drTabela("Data de Emissao") = mDataEmissao _
                        And drTabela("Tipo do Movimento") = mTipoMovimento _
                        And drTabela("Periodo") = mPeriodo _
                        And drTabela("Ordem da Digitacao") = mOrdemDigitacao _
                        And drTabela("Numero da Conta") = mNumeroConta _
                        And drTabela("Numero do Cheque") = mNumeroCheque Then
                        ' Once the current row has matched, the next Read gives the neighbour; for
                        ' example, rows ordered descending as C, B, A with B current: C does not
                        ' match, B matches, and A sets the result.
                        LeuRegistro = True
                    End If
                Else
                    LocalizarAnterior = True
                    Exit Do
                End If
            Loop
        End If

        ' The properties are copied only when a neighbour was read; if not, they keep the current
        ' row's values.
        If LocalizarAnterior Then
            AtribuiValor()
        End If

        ' Localizar was told not to close, so the reader and command are released here.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Returns the Emitente from the most recent row for the account in any company, or an empty
    ''' string when none exists.
    ''' </summary>
    Public Function LocalizarConta(ByVal pConta As String) As String

        LocalizarConta = ""

        gSQL = "SELECT Emitente, [Data de Emissao] FROM Baixa_Cheque"
        gSQL = gSQL & " WHERE [Numero da Conta] = " & PreparaTexto(pConta)
        ' Descending date order with Top 1 from Localizar means the single row read is the latest
        ' emission.
        gSQL = gSQL & " ORDER BY [Data de Emissao] DESC"

        If Localizar(1, True, False, False) Then
            LocalizarConta = CStr(drTabela("Emitente"))
            Dim DataUltimaEmissao As DateTime = CDate(drTabela("Data de Emissao"))
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the most recent row for this company and CPF/CNPJ into the properties; False when
    ''' there is none.
    ''' </summary>
    Public Function LocalizarCpfCnpj(ByVal pEmpresa As Short, ByVal pCpfCnpj As String) As Boolean

        LocalizarCpfCnpj = False

        Dim Condicao As String = "WHERE Empresa = " & pEmpresa
        Condicao = Condicao & " AND [CPF CNPJ] = " & PreparaTexto(pCpfCnpj)
        Dim OrdenaCampo As String = " ORDER BY [Data de Emissao] DESC"

        gSQL = PreparaSQL(Condicao, OrdenaCampo)

        LocalizarCpfCnpj = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Returns the highest Ordem da Digitacao used for one company, date, period and movement type,
    ''' or 0 when the group has no rows.
    ''' </summary>
    Public Function LocalizarOrdemDigitacao(ByVal pEmpresa As Short, _
                                            ByVal pDataEmissao As DateTime, _
                                            ByVal pPeriodo As String, _
                                            ByVal pTipoMovimento As String) As Short

        LocalizarOrdemDigitacao = 0

        Dim Condicao As String = " WHERE Empresa = " & pEmpresa
        Condicao = Condicao & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        Condicao = Condicao & " AND Periodo = " & PreparaTexto(pPeriodo)
        Condicao = Condicao & " AND [Tipo do Movimento] = " & PreparaTexto(pTipoMovimento)

        ' The first four sort keys are fixed by the WHERE clause, so only the descending Ordem da
        ' Digitacao decides which row comes first; with values 1, 2 and 5 the Top 1 row holds 5.
        Dim OrdenaCampo As String = " ORDER BY Empresa, [Data de Emissao], Periodo, [Tipo do Movimento],"
        OrdenaCampo = OrdenaCampo & " [Ordem da Digitacao] DESC"

        gSQL = PreparaSQL(Condicao, OrdenaCampo)

        If Localizar(1, True, False, False) Then
            LocalizarOrdemDigitacao = CShort(drTabela("Ordem da Digitacao"))
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the first row of the company in ascending order of date, period, movement type and
    ''' Ordem da Digitacao.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal pEmpresa As Short) As Boolean

        LocalizarPrimeiro = False

        Dim Condicao As String = "WHERE Empresa = " & pEmpresa

        Dim OrdenaCampo As String = " ORDER BY [Data de Emissao], Periodo, [Tipo do Movimento],"
        OrdenaCampo = OrdenaCampo & " [Ordem da Digitacao] ASC"

        gSQL = PreparaSQL(Condicao, OrdenaCampo)

        LocalizarPrimeiro = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: scans forward from the current emission date and loads the row
    ''' after the current one, or returns False when the current row is last or not found.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        LocalizarProximo = False

        Dim Condicao As String = "WHERE Empresa = " & mEmpresa
        ' The date is written as a #mm/dd/yyyy# literal so rows on the same day as the current row
        ' are included, since the current row must be met before its successor.
        Condicao = Condicao & " AND [Data de Emissao] >= #" & VB6.Format(mDataEmissao, "mm/dd/yyyy") & "#"
        Dim OrdenaCampo As String = " ORDER BY Empresa, [Data de Emissao], Periodo, [Tipo do Movimento],"
        ' Account and cheque numbers are added as final keys so rows that tie on the earlier
        ' columns keep a fixed order.
        OrdenaCampo = OrdenaCampo & " [Ordem da Digitacao] ASC, [Numero da Conta] ASC, [Numero do Cheque] ASC"

        gSQL = PreparaSQL(Condicao, OrdenaCampo)

        Dim LeuRegistro As Boolean = False

        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If Not LeuRegistro Then
                    ' Same six-field match as in LocalizarAnterior; the row read after the match
                    ' is the successor.
                    If drTabela("Data de Emissao") = mDataEmissao _
                        And drTabela("Tipo do Movimento") = mTipoMovimento _
                        And drTabela("Periodo") = mPeriodo _
                        And drTabela("Ordem da Digitacao") = mOrdemDigitacao _
                        And drTabela("Numero da Conta") = mNumeroConta _
                        And drTabela("Numero do Cheque") = mNumeroCheque Then
                        LeuRegistro = True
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
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the row with exactly this key into the properties and returns whether it was found.
    ''' </summary>
    Public Function LocalizarRegistro(ByVal pEmpresa As Short, _
                                      ByVal pDataEmissao As DateTime, _
                                      ByVal pNumeroConta As String, _
                                      ByVal pNumeroCheque As String) As Boolean

        LocalizarRegistro = False

        Dim Condicao As String = " WHERE Empresa = " & pEmpresa
        Condicao = Condicao & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        Condicao = Condicao & " AND [Numero da Conta] = " & PreparaTexto(pNumeroConta)
        Condicao = Condicao & " AND [Numero do Cheque] = " & PreparaTexto(pNumeroCheque)

        Dim OrdenaCampo As String = ""

        gSQL = PreparaSQL(Condicao, OrdenaCampo)

        LocalizarRegistro = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Loads the last row of the company by reading the first row of the descending order.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean

        LocalizarUltimo = False

        Dim Condicao As String = "WHERE Empresa = " & pEmpresa
        Dim OrdenaCampo As String = " ORDER BY Empresa DESC, [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC,"
        OrdenaCampo = OrdenaCampo & " [Ordem da Digitacao] DESC"

        gSQL = PreparaSQL(Condicao, OrdenaCampo)

        LocalizarUltimo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Same as LocalizarUltimo but limited to one CPF/CNPJ, so it loads that customer's last row in
    ''' the navigation order.
    ''' </summary>
    Public Function LocalizarUltimoCpfCnpj(ByVal pEmpresa As Short, _
                                           ByVal pCpfCnpj As String) As Boolean

        LocalizarUltimoCpfCnpj = False

        Dim Condicao As String = "WHERE Empresa = " & pEmpresa
        Condicao = Condicao & " AND [CPF CNPJ] = " & PreparaTexto(pCpfCnpj)
        Dim OrdenaCampo As String = " ORDER BY Empresa DESC, [Data de Emissao] DESC, Periodo DESC, [Tipo do Movimento] DESC,"
        OrdenaCampo = OrdenaCampo & " [Ordem da Digitacao] DESC"

        gSQL = PreparaSQL(Condicao, OrdenaCampo)

        LocalizarUltimoCpfCnpj = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Runs any SELECT given and returns its rows in a DataSet whose table is named Baixa_Cheque;
    ''' on error it shows a message and the result stays Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim DS As New DataSet

        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(DS, "Baixa_Cheque")

            MontaDS = DS

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Sums Valor over one company, date, period and movement type; returns 0 when no row matches.
    ''' </summary>
    Public Function TotalPeriodo(ByVal pEmpresa As Short, _
                                 ByVal pDataEmissao As DateTime, _
                                 ByVal pPeriodo As String, _
                                 ByVal pTipoMovimento As String) As Decimal

        TotalPeriodo = 0

        gSQL = "SELECT SUM(Valor) as Total FROM Baixa_Cheque"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & " AND [Data de Emissao] = " & PreparaData(pDataEmissao)
        gSQL = gSQL & " AND Periodo = " & PreparaTexto(pPeriodo)
        gSQL = gSQL & " AND [Tipo do Movimento] = " & PreparaTexto(pTipoMovimento)

        ' No Top is added to the aggregate, but the one result row is read at once; the reader is
        ' left open and closed below.
        If Localizar(0, True, False, False) Then
            ' SUM over zero rows yields a NULL total, which is why the default of 0 is kept in
            ' that case.
            If Not IsDBNull(drTabela("Total")) Then
                TotalPeriodo = CDec(drTabela("Total"))
            End If
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Copies every column of the reader's current row into the properties, in the same order as
    ''' the SELECT list built by PreparaSQL.
    ''' </summary>
    Private Sub AtribuiValor()

        Dim pLocal As Short

        Try

            ' pLocal records which field was being read, so a failed conversion can be traced to
            ' its column in the log; fields before it already hold new values and later ones keep
            ' the old.
            pLocal = 1
            Empresa = CShort(drTabela("Empresa"))
            pLocal = 2
            DataEmissao = CDate(drTabela("Data de Emissao"))
            pLocal = 3
            NumeroConta = CStr(drTabela("Numero da Conta"))
            pLocal = 4
            NumeroCheque = CStr(drTabela("Numero do Cheque"))
            pLocal = 5
            Periodo = CStr(drTabela("Periodo"))
            pLocal = 6
            TipoMovimento = CStr(drTabela("Tipo do Movimento"))
            pLocal = 7
            Agencia = CStr(drTabela("Agencia"))
            pLocal = 8
            Valor = CDec(drTabela("Valor"))
            pLocal = 9
            ' A NULL due date becomes a time-only value, midnight with no date part, because a
            ' Date property cannot hold NULL; the same is done for the custody and payment dates.
            If IsDBNull(drTabela("Data do Vencimento")) Then
                DataVencimento = CDate("00:00:00")
            Else
                DataVencimento = CDate(drTabela("Data do Vencimento"))
            End If
            pLocal = 10
            Emitente = CStr(drTabela("Emitente"))
            pLocal = 11
            OrdemDigitacao = CShort(drTabela("Ordem da Digitacao"))
            pLocal = 12
            CodigoBarra1 = CStr(drTabela("Codigo de Barra 1"))
            pLocal = 13
            CodigoBarra2 = CStr(drTabela("Codigo de Barra 2"))
            pLocal = 14
            CodigoBarra3 = CStr(drTabela("Codigo de Barra 3"))
            pLocal = 15
            BancoAgencia = CStr(drTabela("Banco Agencia"))
            pLocal = 16
            Telefone = CStr(drTabela("Telefone"))
            pLocal = 17
            NumeroMovimentoCaixa = CInt(drTabela("Numero do Movimento do Caixa"))
            pLocal = 18
            CodigoVendedor = CShort(drTabela("Codigo do Vendedor"))
            pLocal = 19
            CpfCnpj = CStr(drTabela("CPF CNPJ"))
            pLocal = 20
            NumeroIlha = CShort(drTabela("Numero da Ilha"))
            pLocal = 21
            If IsDBNull(drTabela("Data da Custodia")) Then
                DataCustodia = CDate("00:00:00")
            Else
                DataCustodia = CDate(drTabela("Data da Custodia"))
            End If
            pLocal = 22
            If IsDBNull(drTabela("Data do Pagamento")) Then
                DataPagamento = CDate("00:00:00")
            Else
                DataPagamento = CDate(drTabela("Data do Pagamento"))
            End If
            pLocal = 23
            PeriodoPagamento = CShort(drTabela("Periodo do Pagamento"))

        Catch e As Exception
            ' Errors are logged with the field position and not raised, so the caller's lookup
            ' still reports success even if only part of the row was copied.
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & CStr(pLocal))
        End Try

    End Sub

    ''' <summary>
    ''' Shared query runner. pQtdRegistro adds a Top limit when above 0, pLeRegistro reads the first
    ''' row and sets the result by whether one existed, pAtribuiValor copies that row into the
    ''' properties, and pFecha closes the reader and command afterwards.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, _
                               ByVal pLeRegistro As Boolean, _
                               ByVal pAtribuiValor As Boolean, _
                               ByVal pFecha As Boolean) As Boolean

        Localizar = False

        Dim x As Short = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' gSQL always starts with SELECT, six characters, so Top goes right after it; for
            ' example with 1, "SELECT Empresa, ..." becomes "SELECT Top 1 Empresa, ...".
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, x - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' Without an initial read the result is True once the reader opens, leaving the
                ' caller to read rows itself.
                Localizar = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' With pFecha False the reader and command stay open for the caller, who must close
            ' and dispose them.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds a SELECT of all 23 columns in the order AtribuiValor reads them, followed by the
    ''' given condition and ORDER BY text.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, _
                                ByVal pTipoOrdem As String) As String

        Dim Campos As String

        Campos = "Empresa, [Data de Emissao], [Numero da Conta], [Numero do Cheque], Periodo, "
        Campos = Campos & "[Tipo do Movimento], Agencia, Valor, [Data do Vencimento], Emitente, [Ordem da Digitacao], "
        Campos = Campos & "[Codigo de Barra 1], [Codigo de Barra 2], [Codigo de Barra 3], [Banco Agencia], Telefone, "
        Campos = Campos & "[Numero do Movimento do Caixa], [Codigo do Vendedor], [CPF CNPJ], [Numero da Ilha], "
        Campos = Campos & "[Data da Custodia], [Data do Pagamento], [Periodo do Pagamento]"

        ' Trim removes the trailing space left when the order text is empty, and the result still
        ' starts with SELECT as Localizar expects.
        PreparaSQL = Trim("SELECT " & Campos & " FROM Baixa_Cheque " & pCondicao & " " & pTipoOrdem)

    End Function

End Class
