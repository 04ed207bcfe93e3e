Imports System.Data.OleDb
Imports StdFormat.CFormat
Imports Constantes.CCores

Public Class cMovimentoContaPagar

    ' Dados da empresa   *************************************************

    Private mEmpresa As Short
    ''' <summary>
    ''' Together with mEmpresa, this is the current record's key. LocalizarAnterior,
    ''' LocalizarPrimeiro and LocalizarProximo read it to find a neighbouring row. Alterar and
    ''' Incluir write it into the empresa and registro columns.
    ''' </summary>
    Private mRegistro As Integer

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    Public Property Registro() As Integer
        Get
            Registro = mRegistro
        End Get
        Set(ByVal Value As Integer)
            mRegistro = Value
        End Set
    End Property

    ' Variaveis Tabela ***************************************************

    ' Atributos *
    Private mCodigoFornecedor As Short
    Private mnomefornecedor As String
    Private mDataEmissao As DateTime
    Private mDataVencimento As DateTime
    Private mValor As Decimal
    Private mNumeroDocumento As String
    Private mlocalcobranca As Short
    Private mCodigoConta As Short
    Private mComplemento As String
    Private mDataDigitacao As DateTime

    ''' <summary>
    ''' This adapter, the reader and the command below are shared by every method and replaced on
    ''' each call. When Localizar is called with pFecha False, it leaves drTabela open and cmd
    ''' undisposed, so the caller must close and dispose them itself.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    ' Propriedades Tabela ************************************************

    Public Property CodigoFornecedor() As Short
        Get
            CodigoFornecedor = mCodigoFornecedor
        End Get
        Set(ByVal Value As Short)
            mCodigoFornecedor = Value
        End Set
    End Property
    Public Property nomefornecedor() As String
        Get
            nomefornecedor = mnomefornecedor
        End Get
        Set(ByVal Value As String)
            mnomefornecedor = Value
        End Set
    End Property
    Public Property DataEmissao() As DateTime
        Get
            DataEmissao = mDataEmissao
        End Get
        Set(ByVal Value As DateTime)
            mDataEmissao = Value
        End Set
    End Property
    Public Property DataVencimento() As DateTime
        Get
            DataVencimento = mDataVencimento
        End Get
        Set(ByVal Value As DateTime)
            mDataVencimento = Value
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
    Public Property NumeroDocumento() As String
        Get
            NumeroDocumento = mNumeroDocumento
        End Get
        Set(ByVal Value As String)
            mNumeroDocumento = Value
        End Set
    End Property
    Public Property localcobranca() As Short
        Get
            localcobranca = mlocalcobranca
        End Get
        Set(ByVal Value As Short)
            mlocalcobranca = Value
        End Set
    End Property
    Public Property CodigoConta() As Short
        Get
            CodigoConta = mCodigoConta
        End Get
        Set(ByVal Value As Short)
            mCodigoConta = Value
        End Set
    End Property
    Public Property Complemento() As String
        Get
            Complemento = mComplemento
        End Get
        Set(ByVal Value As String)
            mComplemento = Value
        End Set
    End Property
    Public Property DataDigitacao() As DateTime
        Get
            DataDigitacao = mDataDigitacao
        End Get
        Set(ByVal Value As DateTime)
            mDataDigitacao = Value
        End Set
    End Property

    ' Funções Diversas ***************************************************

    Public Function Alterar(ByVal pEmpresa As Short, ByVal pRegistro As Integer) As Boolean

        Alterar = False
        Try

            ' The SET list includes empresa and registro taken from the fields, while the WHERE
            ' clause uses the parameters. If the fields differ from pEmpresa and pRegistro, the
            ' row is moved to the new key.
            gSQL = "UPDATE Contas_Pagar SET "

            ' Each mode-2 call receives the "column = " prefix first and the value second, with
            ' the leading comma written into the prefix of every column after the first.
            sqlNumero(2, "empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", registro = ", CStr(mRegistro))
            sqlNumero(2, ", codigo_fornecedor = ", CStr(mCodigoFornecedor))
            sqlTexto(2, ", nome_fornecedor = ", mnomefornecedor)
            sqlData(2, ", data_emissao = ", CStr(mDataEmissao))
            sqlData(2, ", data_vencimento = ", CStr(mDataVencimento))
            sqlValor(2, ", valor = ", CStr(mValor))
            sqlTexto(2, ", numero_documento = ", mNumeroDocumento)
            sqlNumero(2, ", local_cobranca = ", CStr(mlocalcobranca))
            sqlNumero(2, ", codigo_conta = ", CStr(mCodigoConta))
            sqlTexto(2, ", complemento = ", mComplemento)
            sqlData(2, ", [Data da Digitacao] = ", CStr(mDataDigitacao))

            gSQL &= " WHERE empresa = " & pEmpresa
            gSQL &= " AND registro = " & pRegistro
            cmd = New OleDbCommand(gSQL, gConn)
            ' The function returns True only if at least one row matched. If no row matched or the
            ' statement raised an error, it stays False, and an error is also shown in a message
            ' box.
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", 0, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    Public Function Excluir(ByVal pEmpresa As Short, ByVal pRegistro As Integer) As Boolean

        Excluir = False
        Try
            gSQL = "DELETE FROM Contas_Pagar"
            gSQL &= " WHERE empresa = " & pEmpresa
            gSQL &= " AND registro = " & pRegistro
            cmd = New OleDbCommand(gSQL, gConn)
            ' The function is True only when a row with that empresa and registro pair existed and
            ' was deleted.
            If cmd.ExecuteNonQuery() > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", 0, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    Public Function Incluir() As Boolean

        Incluir = False
        Try

            gSQL = "INSERT INTO Contas_Pagar ( empresa, registro, codigo_fornecedor, nome_fornecedor, data_emissao, "
            gSQL &= "data_vencimento, valor, numero_documento, local_cobranca, codigo_conta, "
            gSQL &= "complemento, [Data da Digitacao] ) VALUES ( "

            ' Each mode-1 call receives the value first and then the text that follows it. The
            ' values must stay in the same order as the column list above. The last call supplies
            ' " )" to close the VALUES list.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mRegistro), ", ")
            sqlNumero(1, CStr(mCodigoFornecedor), ", ")
            sqlTexto(1, mnomefornecedor, ", ")
            sqlData(1, CStr(mDataEmissao), ", ")
            sqlData(1, CStr(mDataVencimento), ", ")
            sqlValor(1, CStr(mValor), ", ")
            sqlTexto(1, mNumeroDocumento, ", ")
            sqlNumero(1, CStr(mlocalcobranca), ", ")
            sqlNumero(1, CStr(mCodigoConta), ", ")
            sqlTexto(1, mComplemento, ", ")
            sqlData(1, CStr(mDataDigitacao), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", 0, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns "local_cobranca|@|codigo_conta|@|" for the highest registro belonging to this
    ''' supplier, comparing Contas_Pagar with Baixa_Pagar. If neither table has a row for the
    ''' supplier, it returns an empty string.
    ''' </summary>
    Public Function LocalizaCobrancaConta(ByVal pEmpresa As Short, ByVal pFornecedor As Short) As String

        Dim mRet As String = ""
        ' This local variable hides the mRegistro field, so the current record's key is left
        ' untouched. It starts at 0, so when Contas_Pagar has no row, any Baixa_Pagar row with a
        ' positive registro wins.
        Dim mRegistro As Integer = 0

        gSQL = ""
        gSQL &= "SELECT registro, local_cobranca, codigo_conta"
        gSQL &= "  FROM Contas_Pagar"
        gSQL &= " WHERE Empresa = " & pEmpresa
        gSQL &= "   AND codigo_fornecedor = " & pFornecedor
        gSQL &= " ORDER BY registro DESC"
        ' Localizar runs here with pFecha False, which keeps the reader positioned on the single
        ' row so its columns can be read directly. That is why the next lines close and dispose
        ' the reader and command by hand.
        If Localizar(1, True, False, False) Then
            mRegistro = drTabela.Item("registro")
            mRet = drTabela.Item("local_cobranca") & "|@|"
            mRet = mRet & drTabela.Item("codigo_conta") & "|@|"
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        gSQL = ""
        gSQL &= "SELECT registro, local_cobranca, codigo_conta"
        gSQL &= "  FROM Baixa_Pagar"
        gSQL &= " WHERE Empresa = " & pEmpresa
        gSQL &= "   AND codigo_fornecedor = " & pFornecedor
        gSQL &= " ORDER BY registro DESC"
        If Localizar(1, True, False, False) Then
            ' Example: if the latest Contas_Pagar registro is 40 and the latest Baixa_Pagar
            ' registro is 55, then 40 < 55, so the Baixa_Pagar values replace the earlier result.
            If mRegistro < drTabela.Item("registro") Then
                mRet = drTabela.Item("local_cobranca") & "|@|"
                mRet = mRet & drTabela.Item("codigo_conta") & "|@|"
            End If
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return mRet

    End Function

    ''' <summary>
    ''' Whatever query is passed in, the rows are loaded into a table named "Contas_Pagar". If the
    ''' fill fails, a message is shown and the function returns Nothing, because the return value is
    ''' never assigned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim dsTabela As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "Contas_Pagar")
            MontaDS = dsTabela
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", 0, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' This is an exact key lookup. On a match, Localizar copies the row into the properties and
    ''' closes the reader. On no match, the function returns False and the fields keep their
    ''' previous values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pRegistro As Integer) As Boolean

        Dim mWhere As String = ""
        LocalizarCodigo = False
        mWhere = " WHERE empresa = " & pEmpresa
        mWhere &= " AND registro = " & pRegistro
        gSQL = PreparaSQL(mWhere, "")
        LocalizarCodigo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Finds the previous record by keeping only rows below the current registro and sorting them
    ''' in descending order. Localizar's Top 1 then picks the nearest one, so with 10, 12 and 15
    ''' stored and mRegistro = 15, the result is 12.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim mWhere As String = ""
        LocalizarAnterior = False
        mWhere = " WHERE empresa = " & mEmpresa
        mWhere &= " AND registro < " & mRegistro
        gSQL = PreparaSQL(mWhere, "ORDER BY empresa DESC, registro DESC")
        LocalizarAnterior = Localizar(1, True, True, True)

    End Function

    Public Function LocalizarNome(ByVal pNome As String) As Boolean

        LocalizarNome = False
        ' No ORDER BY is given, so when several rows share the supplier name, the database decides
        ' which one Top 1 returns. The name goes through PreparaTexto rather than being
        ' concatenated raw.
        gSQL = PreparaSQL(" WHERE nome_fornecedor = " & PreparaTexto(pNome), "")
        LocalizarNome = Localizar(1, True, True, True)

    End Function

    Public Function LocalizarPrimeiro() As Boolean

        Dim mWhere As String = ""
        LocalizarPrimeiro = False
        mWhere = " WHERE empresa = " & mEmpresa
        gSQL = PreparaSQL(mWhere, "ORDER BY empresa ASC, registro ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Mirrors LocalizarAnterior: rows above the current registro, sorted ascending, so the nearest
    ''' higher registro is the one loaded.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim mWhere As String = ""
        LocalizarProximo = False
        mWhere = " WHERE empresa = " & mEmpresa
        mWhere &= " AND registro > " & mRegistro
        gSQL = PreparaSQL(mWhere, "ORDER BY empresa ASC, registro ASC")
        LocalizarProximo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Unlike LocalizarPrimeiro, this method takes the company as a parameter instead of reading
    ''' mEmpresa, so it can be called before any record has been loaded.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean

        Dim mWhere As String = ""
        LocalizarUltimo = False
        mWhere = " WHERE empresa = " & pEmpresa
        gSQL = PreparaSQL(mWhere, "ORDER BY empresa DESC, registro DESC")
        LocalizarUltimo = Localizar(1, True, True, True)

    End Function

    Public Function LocalizarUltimoFornecedor(ByVal pEmpresa As Short, ByVal pCodigoFornecedor As Short) As Boolean

        Dim mWhere As String = ""
        LocalizarUltimoFornecedor = False
        mWhere = " WHERE empresa = " & pEmpresa
        mWhere &= " AND codigo_fornecedor = " & pCodigoFornecedor
        gSQL = PreparaSQL(mWhere, "ORDER BY registro DESC")
        LocalizarUltimoFornecedor = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' The next key is one more than the highest registro in either Contas_Pagar or Baixa_Pagar for
    ''' the company, so a new record does not reuse a number from either table. If both tables are
    ''' empty, the result is 1.
    ''' </summary>
    Public Function ProximoRegistro(ByVal pEmpresa As Short) As Integer

        ProximoRegistro = 1
        gSQL = ""
        gSQL &= "SELECT registro"
        gSQL &= "  FROM Contas_Pagar"
        gSQL &= " WHERE Empresa = " & pEmpresa
        gSQL &= " ORDER BY registro DESC"
        If Localizar(1, True, False, False) Then
            ProximoRegistro = drTabela.Item("registro") + 1
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        gSQL = ""
        gSQL &= "SELECT registro"
        gSQL &= "  FROM Baixa_Pagar"
        gSQL &= " WHERE Empresa = " & pEmpresa
        gSQL &= " ORDER BY registro DESC"
        If Localizar(1, True, False, False) Then
            ' Example: if Contas_Pagar peaks at 40, the first step gives 41. If Baixa_Pagar then
            ' holds 55, 41 <= 55 is true, so the result becomes 56. If Baixa_Pagar peaks at 30,
            ' the result stays 41.
            If ProximoRegistro <= drTabela.Item("registro") Then
                ProximoRegistro = drTabela.Item("registro") + 1
            End If
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Copies the reader's current row into the properties, so it needs a reader already advanced
    ''' by Read. Only the three date columns are checked for DBNull.
    ''' </summary>
    Private Sub AtribuiValor()

        ' Chave primária *
        Empresa = drTabela.Item("empresa")
        Registro = drTabela.Item("registro")

        ' Dados *
        CodigoFornecedor = drTabela.Item("codigo_fornecedor")
        nomefornecedor = drTabela.Item("nome_fornecedor")
        If IsDBNull(drTabela.Item("data_emissao")) Then
            ' A null date becomes the time-only string "00:00:00", which is converted to a
            ' DateTime at midnight with no date part.
            DataEmissao = "00:00:00"
        Else
            DataEmissao = drTabela.Item("data_emissao")
        End If
        If IsDBNull(drTabela.Item("data_vencimento")) Then
            DataVencimento = "00:00:00"
        Else
            DataVencimento = drTabela.Item("data_vencimento")
        End If
        Valor = drTabela.Item("valor")
        NumeroDocumento = drTabela.Item("numero_documento")
        localcobranca = drTabela.Item("local_cobranca")
        CodigoConta = drTabela.Item("codigo_conta")
        Complemento = drTabela.Item("complemento")
        If IsDBNull(drTabela.Item("Data da Digitacao")) Then
            DataDigitacao = "00:00:00"
        Else
            DataDigitacao = drTabela.Item("Data da Digitacao")
        End If

    End Sub

    ''' <summary>
    ''' Runs the statement held in gSQL. If pQtdRegistro is positive, it inserts " Top n" after the
    ''' first six characters, so the statement must begin with SELECT. With pLeRegistro False, it
    ''' returns True without reading. With pAtribuiValor True, a successfully read row is copied
    ''' into the properties.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Dim mTamanho As Short
        Localizar = False
        mTamanho = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Example with n = 1: "SELECT registro FROM ..." becomes "SELECT" + " Top 1" + "
            ' registro FROM ...", which gives "SELECT Top 1 registro FROM ...".
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, mTamanho - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                If drTabela.Read() Then
                    ' The result is set to True before AtribuiValor runs. An error raised while
                    ' copying the row is therefore caught below, but True is still returned.
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", 0, MessageBoxIcon.Error)
        Finally
            ' The reader and command are released only when pFecha is True. Callers that pass
            ' False read drTabela after the call and then close it themselves.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds the full column list that AtribuiValor expects, then adds the condition and sort
    ''' text. Trim removes the trailing space left when pTipoOrdem is empty. Because the result
    ''' starts with SELECT, Localizar can insert Top after it.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT empresa, registro, codigo_fornecedor, nome_fornecedor, " _
                & "data_emissao, data_vencimento, valor, numero_documento, local_cobranca, codigo_conta, complemento, " _
                & "[Data da Digitacao] FROM Contas_Pagar " & pCondicao & " " & pTipoOrdem)

    End Function

End Class
