' Holds one row of the Movimento_Despesa_Caixa table in private fields and moves it to and from
' the database over the shared connection gConn. Every statement is built as text in the shared
' gSQL variable. Incluir, Alterar and Excluir run that statement directly, while the Localizar
' methods build a SELECT through PreparaSQL and pass it to Localizar, which adds TOP, runs it and
' copies the row into the fields through AtribuiValor. The navigation methods use the current
' Empresa and Registro as their position, so a row must be loaded, or those properties set, before
' moving. The Try blocks show errors in a message box instead of throwing them.
Imports System.Data.OleDb


Public Class cMovimentoDespesaCaixa
    ' -----------------------------------------------------------------------------------------------------------
    ' Declarações
    ' -----------------------------------------------------------------------------------------------------------
    ' Declaração das Variaveis
    Private mEmpresa As Int16
    ''' <summary>
    ''' Together with mEmpresa this identifies the row: updates and deletes filter on both, and
    ''' LocalizarAnterior and LocalizarProximo compare against this value to find their neighbour.
    ''' </summary>
    Private mRegistro As Int32
    Private mDataDigitacao As Date
    Private mDataMovimento As Date
    Private mPeriodo As Int16
    Private mNumeroIlha As Int16
    Private mTipoMovimento As Int16
    Private mCodigoFornecedor As Int16
    Private mValor As Decimal
    Private mNumeroDocumento As String
    Private mCodigoConta As Int16
    Private mComplemento As String
    Private mNumeroContaContabil As String
    Private mNumeroMovimentoCaixaCredito As Int32
    Private mNumeroMovimentoCaixaDebito As Int32

    ' Declaração do DataAdapater
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' The reader is shared between Localizar and its callers. It stays open after Localizar when
    ''' pFecha is False, and the caller must then close it.
    ''' </summary>
    Private drTabela As OleDbDataReader

    ' Declaração do Comando
    Private cmd As OleDbCommand


    ' -----------------------------------------------------------------------------------------------------------
    ' Método: Propriedades
    ' -----------------------------------------------------------------------------------------------------------
    ' Empresa
    Public Property Empresa() As Int16
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Valor As Int16)
            mEmpresa = Valor
        End Set
    End Property

    ' Registro
    Public Property Registro() As Int32
        Get
            Registro = mRegistro
        End Get
        Set(ByVal Valor As Int32)
            mRegistro = Valor
        End Set
    End Property

    ' Data Digitação
    Public Property DataDigitacao() As Date
        Get
            DataDigitacao = mDataDigitacao
        End Get
        Set(ByVal Valor As Date)
            mDataDigitacao = Valor
        End Set
    End Property

    ' Data Movimento
    Public Property DataMovimento() As Date
        Get
            DataMovimento = mDataMovimento
        End Get
        Set(ByVal Valor As Date)
            mDataMovimento = Valor
        End Set
    End Property

    ' Período
    Public Property Periodo() As Int16
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Valor As Int16)
            mPeriodo = Valor
        End Set
    End Property

    ' Numero da Ilha
    Public Property NumeroIlha() As Int16
        Get
            NumeroIlha = mNumeroIlha
        End Get
        Set(ByVal Valor As Int16)
            mNumeroIlha = Valor
        End Set
    End Property

    ' Tipo Movimento
    Public Property TipoMovimento() As Int16
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Valor As Int16)
            mTipoMovimento = Valor
        End Set
    End Property

    ' Codigo do Fornecedor
    Public Property CodigoFornecedor() As Int16
        Get
            CodigoFornecedor = mCodigoFornecedor
        End Get
        Set(ByVal Valor As Int16)
            mCodigoFornecedor = Valor
        End Set
    End Property

    ' Valor
    Public Property Valor() As Decimal
        Get
            Valor = mValor
        End Get
        Set(ByVal Valor As Decimal)
            mValor = Valor
        End Set
    End Property

    ' Numero do Documento
    Public Property NumeroDocumento() As String
        Get
            NumeroDocumento = mNumeroDocumento
        End Get
        Set(ByVal Valor As String)
            mNumeroDocumento = Valor
        End Set
    End Property

    ' Codigo da Conta
    Public Property CodigoConta() As Int16
        Get
            CodigoConta = mCodigoConta
        End Get
        Set(ByVal Valor As Int16)
            mCodigoConta = Valor
        End Set
    End Property

    ' Complemento
    Public Property Complemento() As String
        Get
            Complemento = mComplemento
        End Get
        Set(ByVal Valor As String)
            mComplemento = Valor
        End Set
    End Property

    ' Codigo da Conta Contábil
    Public Property NumeroContaContabil() As String
        Get
            NumeroContaContabil = mNumeroContaContabil
        End Get
        Set(ByVal Valor As String)
            mNumeroContaContabil = Valor
        End Set
    End Property

    ' Numero do Movimento do Caixa (Credito)
    Public Property NumeroMovimentoCaixaCredito() As Int32
        Get
            NumeroMovimentoCaixaCredito = mNumeroMovimentoCaixaCredito
        End Get
        Set(ByVal Valor As Int32)
            mNumeroMovimentoCaixaCredito = Valor
        End Set
    End Property

    ' Numero do Movimento do Caixa (Debito)
    Public Property NumeroMovimentoCaixaDebito() As Int32
        Get
            NumeroMovimentoCaixaDebito = mNumeroMovimentoCaixaDebito
        End Get
        Set(ByVal Valor As Int32)
            mNumeroMovimentoCaixaDebito = Valor
        End Set
    End Property


    ' -----------------------------------------------------------------------------------------------------------
    ' Método: Incluir - Alterar - Excluir 
    ' -----------------------------------------------------------------------------------------------------------
    ' Alterar
    Function Alterar(ByVal pEmpresa As Int16, ByVal pRegistro As Int32) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE Movimento_Despesa_Caixa SET "
            ' Empresa and Registro are written in SET from the fields, while WHERE uses the
            ' parameters. So changing those properties before calling moves the row to a new key
            ' instead of only editing it.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", Registro = ", CStr(mRegistro))
            sqlData(2, ", [Data da Digitacao] = ", CStr(mDataDigitacao))
            sqlData(2, ", [Data do Movimento] = ", CStr(mDataMovimento))
            sqlNumero(2, ", Periodo = ", CStr(mPeriodo))
            sqlNumero(2, ", [Numero da Ilha] = ", CStr(mNumeroIlha))
            sqlNumero(2, ", [Tipo do Movimento] = ", CStr(mTipoMovimento))
            sqlNumero(2, ", [Codigo do Fornecedor] = ", CStr(mCodigoFornecedor))
            sqlValor(2, ", Valor = ", CStr(mValor))
            ' The three text columns become positional ? placeholders. OleDb binds parameters by
            ' position, not name, so AdicionaParametrosTexto must add them in this same order:
            ' document, complement, accounting account.
            gSQL &= ", [Numero do Documento] = ?"
            sqlNumero(2, ", [Codigo da Conta] = ", CStr(mCodigoConta))
            gSQL &= ", Complemento = ?"
            gSQL &= ", [Numero da Conta Contabil] = ?"
            sqlNumero(2, ", [Numero do Movimento do Caixa Credito] = ", CStr(mNumeroMovimentoCaixaCredito))
            sqlNumero(2, ", [Numero do Movimento do Caixa Debito] = ", CStr(mNumeroMovimentoCaixaDebito))

            ' The target row is chosen by the arguments, not by the fields, so pEmpresa and
            ' pRegistro must be the key the row currently has in the table.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Registro = " & pRegistro

            cmd = New OleDbCommand(gSQL, gConn)
            AdicionaParametrosTexto(cmd)
            ' The result is True only when at least one row was changed. A key that matches
            ' nothing gives False with no message.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If

        Catch
            ' Any failure is reported here and the function returns the False set at its start.
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try
    End Function


    ' Excluir
    Function Excluir(ByVal pEmpresa As Int16, ByVal pRegistro As Int32) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Movimento_Despesa_Caixa"
            ' The row is removed by key alone. The result is False when no row had that Empresa
            ' and Registro.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Registro = " & pRegistro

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


    ' Incluir
    Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO Movimento_Despesa_Caixa ( Empresa, Registro, [Data da Digitacao], [Data do Movimento], Periodo, "
            gSQL = gSQL & "[Numero da Ilha], [Tipo do Movimento], [Codigo do Fornecedor], Valor, [Numero do Documento], "
            gSQL = gSQL & "[Codigo da Conta], Complemento, [Numero da Conta Contabil], [Numero do Movimento do Caixa Credito], "
            gSQL = gSQL & "[Numero do Movimento do Caixa Debito] ) VALUES ( "
            ' The values follow the column order of the INSERT list above. The ? at positions ten,
            ' twelve and thirteen receive the three text parameters, which come in the same order.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mRegistro), ", ")
            sqlData(1, CStr(mDataDigitacao), ", ")
            sqlData(1, CStr(mDataMovimento), ", ")
            sqlNumero(1, CStr(mPeriodo), ", ")
            sqlNumero(1, CStr(mNumeroIlha), ", ")
            sqlNumero(1, CStr(mTipoMovimento), ", ")
            sqlNumero(1, CStr(mCodigoFornecedor), ", ")
            sqlValor(1, CStr(mValor), ", ")
            gSQL &= "?, "
            sqlNumero(1, CStr(mCodigoConta), ", ")
            gSQL &= "?, "
            gSQL &= "?, "
            sqlNumero(1, CStr(mNumeroMovimentoCaixaCredito), ", ")
            ' The last value passes " )" instead of ", " to close the VALUES list.
            sqlNumero(1, CStr(mNumeroMovimentoCaixaDebito), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            AdicionaParametrosTexto(cmd)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try
    End Function


    ' -----------------------------------------------------------------------------------------------------------
    ' Método: Buscas
    ' -----------------------------------------------------------------------------------------------------------

    ' Localizar Anterior
    Function LocalizarAnterior() As Boolean
        Dim vCondicao As String
        LocalizarAnterior = False

        ' The query takes the highest Registro below the current one. For example, with rows 3, 5
        ' and 8 and current Registro 5, it loads 3. LocalizarProximo loads 8 in the same case.
        ' When there is no such row, the result is False and the fields keep their values.
        vCondicao = " WHERE Empresa = " & mEmpresa
        vCondicao = vCondicao & " AND Registro < " & mRegistro
        gSQL = PreparaSQL(vCondicao, "ORDER BY Registro DESC")

        LocalizarAnterior = Localizar(1, True, True, True)

    End Function


    ' Localizar Código
    Function LocalizarCodigo(ByVal pEmpresa As Int16, ByVal pRegistro As Int32) As Boolean
        Dim vCondicao As String
        LocalizarCodigo = False

        vCondicao = " WHERE Empresa = " & pEmpresa
        vCondicao = vCondicao & " AND Registro = " & pRegistro
        gSQL = PreparaSQL(vCondicao, "")

        ' Localizar adds TOP 1 even though the key already points to one row. If no row matches,
        ' the fields are left as they were.
        LocalizarCodigo = Localizar(1, True, True, True)

    End Function


    ' Localizar Primeiro
    Function LocalizarPrimeiro() As Boolean
        Dim vCondicao As String
        LocalizarPrimeiro = False

        ' The first record is the lowest Registro of the current company, so mEmpresa must be set
        ' before calling.
        vCondicao = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(vCondicao, "ORDER BY Registro ASC")

        LocalizarPrimeiro = Localizar(1, True, True, True)

    End Function


    ' Localizar Próximo
    Function LocalizarProximo() As Boolean
        Dim vCondicao As String
        LocalizarProximo = False

        vCondicao = " WHERE Empresa = " & mEmpresa
        vCondicao = vCondicao & " AND Registro > " & mRegistro
        gSQL = PreparaSQL(vCondicao, "ORDER BY Registro ASC")

        LocalizarProximo = Localizar(1, True, True, True)

    End Function

    ' Localizar Ultimo
    Function LocalizarUltimo(ByVal pEmpresa As Int16) As Boolean
        Dim vCondicao As String
        LocalizarUltimo = False

        ' Unlike LocalizarPrimeiro, this takes the company as an argument and loads its highest
        ' Registro, which then becomes the current position.
        vCondicao = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(vCondicao, "ORDER BY Registro DESC")

        LocalizarUltimo = Localizar(1, True, True, True)

    End Function

    ' Localizar Ultimo Fornecedor
    Function LocalizarUltimoFornecedor(ByVal pEmpresa As Int16, ByVal pCodigoFornecedor As Int16) As Boolean
        Dim vCondicao As String
        LocalizarUltimoFornecedor = False

        vCondicao = " WHERE Empresa = " & pEmpresa
        ' This loads the most recent Registro of the company for the given supplier code.
        vCondicao = vCondicao & " AND [Codigo do Fornecedor] = " & pCodigoFornecedor
        gSQL = PreparaSQL(vCondicao, "ORDER BY Registro DESC")

        LocalizarUltimoFornecedor = Localizar(1, True, True, True)

    End Function

    ' Monta um Dataset
    Function MontaDS(ByVal pSQL As String) As DataSet
        Dim objDataSet As New DataSet
        Try
            ' Any SELECT can be passed in. The result goes into a DataSet table named
            ' Movimento_Despesa_Caixa. On error the message is shown and the function returns
            ' Nothing, because MontaDS is never assigned in that branch.
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(objDataSet, "Movimento_Despesa_Caixa")
            MontaDS = objDataSet
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
        End Try
    End Function


    ' Pega proximo registro de uma empresa em movimento de Despesa
    ' Verifica se existe na tabela Contas_Pagar , Baixa_Pagar
    Function ProximoRegistro(ByVal pEmpresa As Int16) As Int32
        Dim vRegistro As Int32
        ' The next number is one above the highest Registro for the company across three tables.
        ' For example, maxima of 10 here, 15 in Contas_Pagar and 12 in Baixa_Pagar give 11, then
        ' 16, then 16 kept. With no rows anywhere the result is 1.
        vRegistro = 1

        gSQL = ""
        gSQL &= "SELECT Registro"
        gSQL &= "  FROM Movimento_Despesa_Caixa"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL &= " ORDER BY Registro DESC"

        ' pFecha is False here, so the reader stays open to read Registro. The values are not
        ' copied into the fields, because this SELECT returns only one column.
        If Localizar(1, True, False, False) Then
            vRegistro = drTabela("Registro") + 1
        End If

        ' The reader and command are closed before the next query, since an ADO.NET connection
        ' allows only one open DataReader at a time.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        gSQL = ""
        gSQL &= "SELECT registro"
        gSQL &= "  FROM Contas_Pagar"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL &= " ORDER BY registro DESC"

        If Localizar(1, True, False, False) Then
            ' The number is raised only when this table already has an equal or higher registro. A
            ' lower maximum keeps the value found so far.
            If vRegistro <= drTabela("registro") Then
                vRegistro = drTabela("registro") + 1
            End If
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        gSQL = ""
        gSQL &= "SELECT registro"
        gSQL &= "  FROM Baixa_Pagar"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL &= " ORDER BY registro DESC"

        If Localizar(1, True, False, False) Then
            If vRegistro <= drTabela("registro") Then
                vRegistro = drTabela("registro") + 1
            End If
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        ProximoRegistro = vRegistro


    End Function


    ' Pega valor total do periodo apartir de condições passadas no parametro
    Function TotalPeriodo(ByVal pEmpresa As Int16, ByVal pDataMovimento As Date, ByVal pPeriodo As Int16, ByVal pTipoMovimento As Int16) As Decimal
        ' Zero is the default, returned both when the query fails and when no row matches.
        TotalPeriodo = 0
        gSQL = "SELECT SUM(Valor) AS Total FROM Movimento_Despesa_Caixa"
        gSQL = gSQL & " WHERE Empresa = " & pEmpresa
        gSQL = gSQL & " AND [Data do Movimento] = " & PreparaData(pDataMovimento)
        gSQL = gSQL & " AND Periodo = " & pPeriodo
        gSQL = gSQL & " AND [Tipo do Movimento] = " & pTipoMovimento

        ' A quantity of 0 stops Localizar from inserting TOP, which an aggregate query does not
        ' need. pFecha is False so the Total column can be read here.
        If Localizar(0, True, False, False) Then
            ' SUM over no matching rows returns NULL, which leaves the result at zero.
            If Not IsDBNull(drTabela("Total")) Then
                TotalPeriodo = drTabela("Total")
            End If
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function


    ' -----------------------------------------------------------------------------------------------------------
    ' Método: Métodos Auxiliares
    ' -----------------------------------------------------------------------------------------------------------
    ' Atribui valor aos atributos da classe
    Private Sub AtribuiValor()
        ' The column names must match those listed in PreparaSQL. Only the two date columns are
        ' checked for DBNull before assignment.
        Empresa = drTabela("Empresa")
        Registro = drTabela("Registro")
        If IsDBNull(drTabela("Data da Digitacao")) Then
            ' A NULL date becomes the time-only string "00:00:00", which converts to midnight of
            ' the minimum Date, year 1.
            DataDigitacao = "00:00:00"
        Else
            DataDigitacao = drTabela("Data da Digitacao")
        End If
        If IsDBNull(drTabela("Data do Movimento")) Then
            DataMovimento = "00:00:00"
        Else
            DataMovimento = drTabela("Data do Movimento")
        End If
        Periodo = drTabela("Periodo")
        NumeroIlha = drTabela("Numero da Ilha")
        TipoMovimento = drTabela("Tipo do Movimento")
        CodigoFornecedor = drTabela("Codigo do Fornecedor")
        Valor = drTabela("Valor")
        NumeroDocumento = drTabela("Numero do Documento")
        CodigoConta = drTabela("Codigo da Conta")
        Complemento = drTabela("Complemento")
        NumeroContaContabil = drTabela("Numero da Conta Contabil")
        NumeroMovimentoCaixaCredito = drTabela("Numero do Movimento do Caixa Credito")
        NumeroMovimentoCaixaDebito = drTabela("Numero do Movimento do Caixa Debito")


    End Sub


    ' Acrescenta os campos texto ao comando, na ordem em que aparecem no SQL
    Private Sub AdicionaParametrosTexto(ByVal pComando As OleDbCommand)
        ' A Nothing field is sent as an empty string, so each placeholder always gets a value.
        pComando.Parameters.AddWithValue("?", If(mNumeroDocumento, ""))
        pComando.Parameters.AddWithValue("?", If(mComplemento, ""))
        pComando.Parameters.AddWithValue("?", If(mNumeroContaContabil, ""))
    End Sub


    ' Localiza um registro no Banco de Dados
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim vSize As Int16
        Localizar = False

        ' Acrescenta Top na terceira posição do Select
        vSize = Len(gSQL)
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, vSize - 6)
        End If

        ' Executar o Loalizar
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            ' With pLeRegistro, success means a row was actually read. Without it, success only
            ' means the query ran, and the caller reads the reader itself.
            If pLeRegistro Then
                If drTabela.Read() Then
                    Localizar = True
                    ' The row is copied into the properties only when asked. Callers whose SELECT
                    ' does not return every column pass False here.
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If

        Catch
            ' On error the result stays False, so callers treat a failed query the same as no row
            ' found.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' When pFecha is False the reader and command stay open for the caller, who must close
            ' and dispose them before gSQL is reused.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If

        End Try
    End Function


    ' Prepara comando SQL
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim vCampos As String
        vCampos = ""
        vCampos = vCampos & "Empresa, Registro, [Data da Digitacao], [Data do Movimento], Periodo, "
        vCampos = vCampos & "[Numero da Ilha], [Tipo do Movimento], [Codigo do Fornecedor], Valor, "
        vCampos = vCampos & "[Numero do Documento], [Codigo da Conta], Complemento, [Numero da Conta Contabil], "
        vCampos = vCampos & "[Numero do Movimento do Caixa Credito], [Numero do Movimento do Caixa Debito]"

        ' The column list is kept in the order AtribuiValor reads it. Trim removes the trailing
        ' space left when the ordering is empty, as in LocalizarCodigo.
        PreparaSQL = Trim("SELECT " & vCampos & " FROM Movimento_Despesa_Caixa " & pCondicao & " " & pTipoOrdem)
    End Function

End Class
