Imports System.Data.OleDb
Imports System.Math

Public Class cBaixaFaltaCaixa
    ''' <summary>
    ''' These fields hold one BaixaFaltaCaixa row. Empresa, CodigoFuncionario, Data, Periodo,
    ''' TipoMovimento and Ordem together form the key that Alterar, Excluir and LocalizarCodigo
    ''' match on.
    ''' </summary>
    Private mEmpresa As Short
    Private mData As Date
    Private mPeriodo As String
    Private mCodigoFuncionario As Short
    Private mValor As Decimal
    Private mObservacao As String
    Private mNumeroMovimentoCaixa As Integer
    Private mTipoMovimento As String
    Private mValePista As Boolean
    Private mNumeroRegistroBaixa As Integer
    Private mNumeroIlha As Short
    Private mOrdem As Short
    ''' <summary>
    ''' DataBaixa leads the sort order used by every navigation method, so it must be set on the
    ''' current record before LocalizarAnterior or LocalizarProximo is called.
    ''' </summary>
    Private mDataBaixa As Date

    ''' <summary>
    ''' Only MontaDS uses this adapter; the reader and command below are shared between Localizar
    ''' and the navigation methods that keep the reader open.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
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

    Public Property Periodo() As String
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As String)
            mPeriodo = Value
        End Set
    End Property

    Public Property CodigoFuncionario() As Short
        Get
            CodigoFuncionario = mCodigoFuncionario
        End Get
        Set(ByVal Value As Short)
            mCodigoFuncionario = Value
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

    Public Property Observacao() As String
        Get
            Observacao = mObservacao
        End Get
        Set(ByVal Value As String)
            mObservacao = Value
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

    Public Property TipoMovimento() As String
        Get
            TipoMovimento = mTipoMovimento
        End Get
        Set(ByVal Value As String)
            mTipoMovimento = Value
        End Set
    End Property

    Public Property ValePista() As Boolean
        Get
            ValePista = mValePista
        End Get
        Set(ByVal Value As Boolean)
            mValePista = Value
        End Set
    End Property

    Public Property NumeroRegistroBaixa() As Integer
        Get
            NumeroRegistroBaixa = mNumeroRegistroBaixa
        End Get
        Set(ByVal Value As Integer)
            mNumeroRegistroBaixa = Value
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

    Public Property Ordem() As Short
        Get
            Ordem = mOrdem
        End Get
        Set(ByVal Value As Short)
            mOrdem = Value
        End Set
    End Property

    Public Property DataBaixa() As Date
        Get
            DataBaixa = mDataBaixa
        End Get
        Set(ByVal Value As Date)
            mDataBaixa = Value
        End Set
    End Property

    ''' <summary>
    ''' Updates the row identified by the p parameters, writing all thirteen columns from the
    ''' current field values, so the key columns themselves can be changed. Returns True only when
    ''' at least one row was affected.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigoFuncionario As Short, ByVal pData As Date, ByVal pPeriodo As String, ByVal pTipoMovimento As String, ByVal pOrdem As Short) As Boolean
        Dim xRetorno As Boolean = False

        Try
            ' With mode 2, each helper is given the column prefix and then the value, and adds one
            ' "column = value" assignment to gSQL. The leading comma on every prefix after the
            ' first keeps the SET list well formed.
            gSQL = "UPDATE BaixaFaltaCaixa SET "
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlTexto(2, ", Periodo = ", mPeriodo)
            sqlNumero(2, ", [Codigo do Funcionario] = ", mCodigoFuncionario)
            sqlValor(2, ", Valor = ", mValor)
            sqlTexto(2, ", Observacao = ", mObservacao)
            sqlNumero(2, ", [Numero do Movimento do Caixa] = ", mNumeroMovimentoCaixa)
            sqlTexto(2, ", [Tipo de Movimento] = ", mTipoMovimento)
            sqlBoolean(2, ", [Vale da Pista] = ", mValePista)
            sqlNumero(2, ", [Numero do Registro da Baixa] = ", mNumeroRegistroBaixa)
            sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha)
            sqlNumero(2, ", Ordem = ", mOrdem)
            sqlData(2, ", [Data da Baixa] = ", mDataBaixa)

            ' The WHERE clause uses the parameters, not the fields, so the old key finds the row
            ' even after the fields have been given a new key.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND [Codigo do Funcionario] = " & pCodigoFuncionario
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND Periodo = " & PreparaTexto(pPeriodo)
            gSQL = gSQL & "   AND [Tipo de Movimento] = " & PreparaTexto(pTipoMovimento)
            gSQL = gSQL & "   AND Ordem = " & pOrdem
            cmd = New OleDbCommand(gSQL, gConn)
            ' If no row matches, there is no exception; it is logged separately from a thrown
            ' error, and both cases return False.
            If cmd.ExecuteNonQuery > 0 Then
                xRetorno = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", "", gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' cmd is a class field, so it is disposed here on every path before the next method
            ' reuses it.
            cmd.Dispose()
        End Try
        Return xRetorno
    End Function

    ''' <summary>
    ''' Deletes by the same six-column key as Alterar and LocalizarCodigo. Returns True only if at
    ''' least one row was removed.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigoFuncionario As Short, ByVal pData As Date, ByVal pPeriodo As String, ByVal pTipoMovimento As String, ByVal pOrdem As Short) As Boolean
        Dim xRetorno As Boolean = False

        Try
            gSQL = "DELETE FROM BaixaFaltaCaixa"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND [Codigo do Funcionario] = " & pCodigoFuncionario
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND Periodo = " & PreparaTexto(pPeriodo)
            gSQL = gSQL & "   AND [Tipo de Movimento] = " & PreparaTexto(pTipoMovimento)
            gSQL = gSQL & "   AND Ordem = " & pOrdem
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                xRetorno = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", "", gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
        Return xRetorno
    End Function

    ''' <summary>
    ''' Inserts a row built from the current field values. Each value must stay in the same position
    ''' as the column list above.
    ''' </summary>
    Public Function Incluir() As Boolean
        Dim xRetorno As Boolean = False

        Try
            gSQL = "INSERT INTO BaixaFaltaCaixa ( Empresa, Data, Periodo, [Codigo do Funcionario], Valor, "
            gSQL = gSQL & "Observacao, [Numero do Movimento do Caixa], [Tipo de Movimento], [Vale da Pista], [Numero do Registro da Baixa], "
            gSQL = gSQL & "[Numero da Ilha], Ordem, [Data da Baixa] ) VALUES ( "
            ' With mode 1, each helper is given the value first and then the text that follows it,
            ' so the separators are ", ".
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlTexto(1, mPeriodo, ", ")
            sqlNumero(1, mCodigoFuncionario, ", ")
            sqlValor(1, mValor, ", ")
            sqlTexto(1, mObservacao, ", ")
            sqlNumero(1, mNumeroMovimentoCaixa, ", ")
            sqlTexto(1, mTipoMovimento, ", ")
            sqlBoolean(1, mValePista, ", ")
            sqlNumero(1, mNumeroRegistroBaixa, ", ")
            sqlNumero(1, mNumeroIlha, ", ")
            sqlNumero(1, mOrdem, ", ")
            ' The last value carries " )" instead of a comma, which closes the VALUES list.
            sqlData(1, mDataBaixa, " )")
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                xRetorno = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "", gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
        Return xRetorno
    End Function

    ''' <summary>
    ''' Moves to the record just before the current one in the order DataBaixa, CodigoFuncionario,
    ''' Data, Periodo, TipoMovimento, Ordem, within the current Empresa. On success it loads that
    ''' row into the fields; on failure the fields are left unchanged.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim xRetorno As Boolean = False
        Dim xCondicao As String = " WHERE Empresa = " & mEmpresa
        ' The SQL filter only narrows the search by DataBaixa. Rows with the same DataBaixa may
        ' still come after the current record, so the loop below decides which row is the real
        ' predecessor.
        xCondicao &= "  AND [Data da Baixa] <= " & FuncoesDiversas.PreparaData(mDataBaixa)

        gSQL = PreparaSQL(xCondicao, "ORDER BY [Data da Baixa] DESC, [Codigo do Funcionario] DESC, Data DESC, Periodo DESC, [Tipo de Movimento] DESC, Ordem DESC")
        ' Zero means no TOP clause is added, and pFecha False leaves drTabela open so this loop
        ' can walk the rows sorted in descending order.
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                ' The first row that is strictly smaller on the composite key wins. For example,
                ' if the current row has DataBaixa D and CodigoFuncionario 5, rows with D and code
                ' 7 are skipped, the current row itself is skipped, and the first row with D and
                ' code 4 is taken.
                If drTabela("Data da Baixa") < mDataBaixa _
                    Or (drTabela("Data da Baixa") = mDataBaixa And drTabela("Codigo do Funcionario") < mCodigoFuncionario) _
                    Or (drTabela("Data da Baixa") = mDataBaixa And drTabela("Codigo do Funcionario") = mCodigoFuncionario And drTabela("Data") < mData) _
                    Or (drTabela("Data da Baixa") = mDataBaixa And drTabela("Codigo do Funcionario") = mCodigoFuncionario And drTabela("Data") = mData And drTabela("Periodo") < mPeriodo) _
                    Or (drTabela("Data da Baixa") = mDataBaixa And drTabela("Codigo do Funcionario") = mCodigoFuncionario And drTabela("Data") = mData And drTabela("Periodo") = mPeriodo And drTabela("Tipo de Movimento") < mTipoMovimento) _
                    Or (drTabela("Data da Baixa") = mDataBaixa And drTabela("Codigo do Funcionario") = mCodigoFuncionario And drTabela("Data") = mData And drTabela("Periodo") = mPeriodo And drTabela("Tipo de Movimento") = mTipoMovimento And drTabela("Ordem") < mOrdem) Then
                    xRetorno = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        ' Localizar did not close the reader because pFecha was False, so it is closed here
        ' together with the command.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
        Return xRetorno
    End Function

    ''' <summary>
    ''' Loads the single row that matches the full six-column key into the fields. Returns False if
    ''' no row is found or the query fails.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigoFuncionario As Short, ByVal pData As Date, ByVal pPeriodo As String, ByVal pTipoMovimento As String, ByVal pOrdem As Short) As Boolean
        Dim xRetorno As Boolean = False
        Dim xCondicao As String = " WHERE Empresa = " & pEmpresa
        xCondicao &= "  AND [Codigo do Funcionario] = " & pCodigoFuncionario
        xCondicao &= "  AND Data = " & PreparaData(pData)
        xCondicao &= "  AND Periodo = " & PreparaTexto(pPeriodo)
        xCondicao &= "  AND [Tipo de Movimento] = " & PreparaTexto(pTipoMovimento)
        xCondicao &= "  AND Ordem = " & pOrdem

        gSQL = PreparaSQL(xCondicao, "")
        xRetorno = Localizar(1, True, True, True)
        Return xRetorno
    End Function

    ''' <summary>
    ''' Loads the earliest record of the Empresa already set on this object, using the same
    ''' ascending key order as LocalizarProximo.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim xRetorno As Boolean = False
        Dim xCondicao As String = " WHERE Empresa = " & mEmpresa

        gSQL = PreparaSQL(xCondicao, "ORDER BY [Data da Baixa] ASC, [Codigo do Funcionario] ASC, Data ASC, Periodo ASC, [Tipo de Movimento] ASC, Ordem ASC")
        xRetorno = Localizar(1, True, True, True)
        Return xRetorno
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior. It scans in ascending order and stops at the first row strictly
    ''' greater than the current record on the composite key.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim xRetorno As Boolean = False
        Dim xCondicao As String = " WHERE Empresa = " & mEmpresa
        xCondicao &= "  AND [Data da Baixa] >= " & FuncoesDiversas.PreparaData(mDataBaixa)

        gSQL = PreparaSQL(xCondicao, "ORDER BY [Data da Baixa] ASC, [Codigo do Funcionario] ASC, Data ASC, Periodo ASC, [Tipo de Movimento] ASC, Ordem ASC")
        If Localizar(0, False, False, False) Then
            Do While drTabela.Read
                ' Example: with the current row at DataBaixa D, CodigoFuncionario 5 and Ordem 2, a
                ' row with D, code 5, the same Data, Periodo and TipoMovimento and Ordem 3 is
                ' taken before any row with code 6.
                If drTabela("Data da Baixa") > mDataBaixa _
                    Or (drTabela("Data da Baixa") = mDataBaixa And drTabela("Codigo do Funcionario") > mCodigoFuncionario) _
                    Or (drTabela("Data da Baixa") = mDataBaixa And drTabela("Codigo do Funcionario") = mCodigoFuncionario And drTabela("Data") > mData) _
                    Or (drTabela("Data da Baixa") = mDataBaixa And drTabela("Codigo do Funcionario") = mCodigoFuncionario And drTabela("Data") = mData And drTabela("Periodo") > mPeriodo) _
                    Or (drTabela("Data da Baixa") = mDataBaixa And drTabela("Codigo do Funcionario") = mCodigoFuncionario And drTabela("Data") = mData And drTabela("Periodo") = mPeriodo And drTabela("Tipo de Movimento") > mTipoMovimento) _
                    Or (drTabela("Data da Baixa") = mDataBaixa And drTabela("Codigo do Funcionario") = mCodigoFuncionario And drTabela("Data") = mData And drTabela("Periodo") = mPeriodo And drTabela("Tipo de Movimento") = mTipoMovimento And drTabela("Ordem") > mOrdem) Then
                    xRetorno = True
                    AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
        Return xRetorno
    End Function

    ''' <summary>
    ''' Unlike LocalizarPrimeiro, this takes the Empresa as a parameter instead of reading mEmpresa.
    ''' It loads the last record in descending key order.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        Dim xRetorno As Boolean = False
        Dim xCondicao As String = " WHERE Empresa = " & pEmpresa

        gSQL = PreparaSQL(xCondicao, "ORDER BY [Data da Baixa] DESC, [Codigo do Funcionario] DESC, Data DESC, Periodo DESC, [Tipo de Movimento] DESC, Ordem DESC")
        xRetorno = Localizar(1, True, True, True)
        Return xRetorno
    End Function


    ''' <summary>
    ''' Fills a DataSet table named BaixaFaltaCaixa from any SQL the caller supplies. If the query
    ''' fails, the error is logged and the function returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim xTabela As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(xTabela, "BaixaFaltaCaixa")
            Return xTabela
        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Copies the current drTabela row into the properties. The reader must already be positioned
    ''' on a row by a successful Read.
    ''' </summary>
    Private Sub AtribuiValor()
        Dim xCampo As Short

        Try
            ' xCampo records which column was being read. If a conversion fails, the log shows its
            ' number, and the properties assigned before that column keep their new values.
            xCampo = 1
            Empresa = drTabela("Empresa")
            xCampo = 2
            Data = drTabela("Data")
            xCampo = 3
            Periodo = drTabela("Periodo")
            xCampo = 4
            CodigoFuncionario = drTabela("Codigo do Funcionario")
            xCampo = 5
            Valor = drTabela("Valor")
            xCampo = 6
            Observacao = drTabela("Observacao")
            xCampo = 7
            NumeroMovimentoCaixa = drTabela("Numero do Movimento do Caixa")
            xCampo = 8
            TipoMovimento = drTabela("Tipo de Movimento")
            xCampo = 9
            ValePista = drTabela("Vale da Pista")
            xCampo = 10
            NumeroRegistroBaixa = drTabela("Numero do Registro da Baixa")
            xCampo = 11
            NumeroIlha = drTabela("Numero da Ilha")
            xCampo = 12
            Ordem = drTabela("Ordem")
            xCampo = 13
            ' Only Data da Baixa is checked for DBNull here. A null there becomes the Date made
            ' from the time "00:00:00", which has midnight as its time of day.
            If IsDBNull(drTabela("Data da Baixa")) Then
                DataBaixa = CType("00:00:00", Date)
            Else
                DataBaixa = drTabela("Data da Baixa")
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xCampo)
        End Try
    End Sub
    ''' <summary>
    ''' Runs gSQL and opens drTabela. pQtdRegistro adds a TOP limit, pLeRegistro reads the first
    ''' row, pAtribuiValor copies it into the fields, and pFecha closes the reader and command
    ''' afterwards.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim xRetorno As Boolean = False
        Dim xTamanho As Short = Len(gSQL)
        ' This splices the limit in after the six letters of SELECT. For example, "SELECT Empresa,
        ' ..." with 1 becomes "SELECT Top 1 Empresa, ...". It relies on PreparaSQL always starting
        ' the text with SELECT.
        If pQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, xTamanho - 6)
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            ' When pLeRegistro is False, success only means the query ran, and the caller reads
            ' the rows itself.
            If pLeRegistro Then
                If drTabela.Read Then
                    xRetorno = True
                    If pAtribuiValor Then
                        Me.AtribuiValor()
                    End If
                End If
            Else
                xRetorno = True
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' With pFecha False, both drTabela and cmd stay open for the caller, which then has to
            ' close them.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
        Return xRetorno
    End Function

    ''' <summary>
    ''' Builds the SELECT of all thirteen columns with the given WHERE and ORDER BY text.
    ''' LocalizarCodigo passes an empty order.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        ' Trim removes the trailing space that would remain when pTipoOrdem is empty, so the
        ' statement ends at the WHERE condition.
        Dim xRetorno As String = Trim("SELECT Empresa, Data, Periodo, [Codigo do Funcionario], Valor, Observacao, [Numero do Movimento do Caixa], [Tipo de Movimento], [Vale da Pista], [Numero do Registro da Baixa], [Numero da Ilha], Ordem, [Data da Baixa] FROM BaixaFaltaCaixa " & pCondicao & " " & pTipoOrdem)
        Return xRetorno
    End Function

End Class
