Option Strict Off
Option Explicit On

Imports System.Data.OleDb

''' <summary>
''' Maps one row of table LivroLMC onto the fields below. The Localizar methods load a row into the
''' properties, and Incluir and Alterar write the properties back as SQL run on gConn. Every method
''' reports success as a Boolean. Queries are built in gSQL, which each method reassigns, so its
''' text only holds until the next call.
''' </summary>
Public Class cLivroLMC
    '---------------------------
    'Armazena valor das propriedades
    Private mEmpresa As Short
    ''' <summary>
    ''' Together with mEmpresa, mTipoLivro and mDataInicial, this field forms the four-column key
    ''' that Alterar, Excluir and LocalizarCodigo match on.
    ''' </summary>
    Private mTipoCombustivel As String
    Private mTipoLivro As String
    Private mDataInicial As Date
    Private mDataFinal As Date
    Private mPaginaInicial As Short
    Private mPaginaFinal As Short
    ''' <summary>
    ''' Besides being stored, this field is part of the navigation order and of the match that
    ''' LocalizarAnterior and LocalizarProximo use to find the current record.
    ''' </summary>
    Private mNumeroLivro As String
    Private mConcluido As Boolean

    '---------------------------
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared by all Localizar methods. AtualizaRecordset opens it and leaves it open, and each
    ''' caller closes it in its Finally block, so only one query can be open per instance at a time.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Reused by every method: each one assigns a new command here and disposes it in its Finally
    ''' block.
    ''' </summary>
    Private cmd As OleDbCommand

    '=====================================================================
    'Propriedades
    '=====================================================================
    '---------------------------
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    '---------------------------
    Public Property TipoCombustivel() As String
        Get
            TipoCombustivel = mTipoCombustivel
        End Get
        Set(ByVal Value As String)
            mTipoCombustivel = Value
        End Set
    End Property
    '---------------------------
    Public Property TipoLivro() As String
        Get
            TipoLivro = mTipoLivro
        End Get
        Set(ByVal Value As String)
            mTipoLivro = Value
        End Set
    End Property
    '---------------------------
    Public Property DataInicial() As Date
        Get
            DataInicial = mDataInicial
        End Get
        Set(ByVal Value As Date)
            mDataInicial = Value
        End Set
    End Property
    '---------------------------
    Public Property DataFinal() As Date
        Get
            DataFinal = mDataFinal
        End Get
        Set(ByVal Value As Date)
            mDataFinal = Value
        End Set
    End Property
    '---------------------------
    Public Property PaginaInicial() As Short
        Get
            PaginaInicial = mPaginaInicial
        End Get
        Set(ByVal Value As Short)
            mPaginaInicial = Value
        End Set
    End Property
    '---------------------------
    Public Property PaginaFinal() As Short
        Get
            PaginaFinal = mPaginaFinal
        End Get
        Set(ByVal Value As Short)
            mPaginaFinal = Value
        End Set
    End Property
    '---------------------------
    Public Property NumeroLivro() As String
        Get
            NumeroLivro = mNumeroLivro
        End Get
        Set(ByVal Value As String)
            mNumeroLivro = Value
        End Set
    End Property
    '---------------------------
    Public Property Concluido() As Boolean
        Get
            Concluido = mConcluido
        End Get
        Set(ByVal Value As Boolean)
            mConcluido = Value
        End Set
    End Property

    '=====================================================================
    'Métodos
    '=====================================================================

    '-------------------------------------------------------------------------
    'Altera um registro na tabela
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String, ByVal pTipoLivro As String, ByVal pDataInicial As Date) As Boolean
        ' Updates one record. The p* arguments identify the old row, while the new values come
        ' from the fields.
        Dim lRetorno As Boolean

        lRetorno = False

        Try
            'Monta comando SQL para alteração
            gSQL = "UPDATE LivroLMC SET "
            ' The SET list is built from the fields rather than from the parameters, so the key
            ' columns are rewritten too. A caller can therefore change the key of an existing row
            ' by passing its old key as arguments.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlTexto(2, ", [Tipo de Livro] = ", mTipoLivro)
            sqlData(2, ", [Data Inicial] = ", CStr(mDataInicial))
            sqlData(2, ", [Data Final] = ", CStr(mDataFinal))
            sqlNumero(2, ", [Pagina Inicial] = ", CStr(mPaginaInicial))
            sqlNumero(2, ", [Pagina Final] = ", CStr(mPaginaFinal))
            sqlTexto(2, ", [Numero do Livro] = ", mNumeroLivro)
            sqlBoolean(2, ", [Concluido] = ", CStr(mConcluido))

            ' Empresa is concatenated as a plain number, while text and date values go through
            ' PreparaTexto and PreparaData.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
            gSQL = gSQL & " AND [Tipo de Livro] = " & PreparaTexto(pTipoLivro)
            gSQL = gSQL & " AND [Data Inicial] = " & PreparaData(pDataInicial)

            cmd = New OleDbCommand(gSQL, gConn)
            ' Success means at least one row was affected. A key that matches nothing gives zero
            ' rows and is logged together with the statement text.
            If cmd.ExecuteNonQuery() > 0 Then
                lRetorno = True
            Else
                CriaLogRN(Me.GetType().Name & ":Alterar - Não foi possível alterar", Err.Description, gSQL)
            End If

        Catch excptExecucao As Exception
            ' The exception is not rethrown. The caller only sees False, and the log receives gSQL
            ' as it stood when the failure happened.
            CriaLogRN(Me.GetType().Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

        Alterar = lRetorno
    End Function

    '-------------------------------------------------------------------------
    'Altera o valor de um campo na tabela
    Public Function AlterarConcluidoMesAno(ByVal pEmpresa As Short, ByVal pDataInicial As Date, ByVal pDataFinal As Date, ByVal pConcluido As Boolean) As Boolean
        Dim lRetorno As Boolean

        lRetorno = False

        Try
            'Monta comando SQL para alteração de valores
            gSQL = "UPDATE LivroLMC SET "
            ' Only Concluido changes. The filter ignores fuel and book type, so every row of the
            ' company whose start date and end date both match exactly is updated in one
            ' statement, for example all books of one period.
            sqlBoolean(2, "[Concluido] = ", CStr(pConcluido))
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Data Inicial] = " & PreparaData(pDataInicial)
            gSQL = gSQL & " AND [Data Final] = " & PreparaData(pDataFinal)

            cmd = New OleDbCommand(gSQL, gConn)
            ' True when one or more rows changed. A period with no rows returns False and is
            ' logged.
            If cmd.ExecuteNonQuery() > 0 Then
                lRetorno = True
            Else
                CriaLogRN(Me.GetType().Name & ":AlterarConcluidoMesAno - Não foi possível alterar", Err.Description, gSQL)
            End If

        Catch excptExecucao As Exception
            CriaLogRN(Me.GetType().Name & ":AlterarConcluidoMesAno - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

        AlterarConcluidoMesAno = lRetorno
    End Function

    '-------------------------------------------------------------------------
    'Exclui um registro na tabela
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String, ByVal pTipoLivro As String, ByVal pDataInicial As Date) As Boolean
        Dim lRetorno As Boolean

        lRetorno = False

        Try
            'Monta comando SQL para exclusão
            gSQL = "DELETE FROM LivroLMC"
            ' Uses the same four-column key as Alterar and LocalizarCodigo, and every row matching
            ' all four values is removed.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
            gSQL = gSQL & " AND [Tipo de Livro] = " & PreparaTexto(pTipoLivro)
            gSQL = gSQL & " AND [Data Inicial] = " & PreparaData(pDataInicial)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                lRetorno = True
            Else
                CriaLogRN(Me.GetType().Name & ":Excluir - Não foi possível excluir", Err.Description, gSQL)
            End If

        Catch excptExecucao As Exception
            CriaLogRN(Me.GetType().Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

        Excluir = lRetorno
    End Function

    '--------------------------------------------------------------------------
    'Inclui um registro na tabela
    Public Function Incluir() As Boolean
        Dim lRetorno As Boolean

        lRetorno = False

        Try
            'Monta comando SQL para inclusão
            gSQL = "INSERT INTO LivroLMC ( Empresa, [Tipo de Combustivel], [Tipo de Livro], [Data Inicial], [Data Final], "
            gSQL = gSQL & "[Pagina Inicial], [Pagina Final], [Numero do Livro], Concluido ) VALUES ( "
            ' These calls pass 1, a value and a trailing separator, whereas Alterar passes 2 and a
            ' column prefix. The last call closes the VALUES list with " )".
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlTexto(1, mTipoLivro, ", ")
            sqlData(1, CStr(mDataInicial), ", ")
            sqlData(1, CStr(mDataFinal), ", ")
            sqlNumero(1, CStr(mPaginaInicial), ", ")
            sqlNumero(1, CStr(mPaginaFinal), ", ")
            sqlTexto(1, mNumeroLivro, ", ")
            sqlBoolean(1, CStr(mConcluido), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                lRetorno = True
            Else
                CriaLogRN(Me.GetType().Name & ":Incluir - Não foi possível incluir", Err.Description, gSQL)
            End If

        Catch excptExecucao As Exception
            CriaLogRN(Me.GetType().Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

        Incluir = lRetorno
    End Function

    '------------------------------------------------------------------------
    'Localiza LMC com data menor ou igual ao ínicio do LMC
    Public Function LocalizarAnterior() As Boolean
        ' Finds the record that precedes the current one in navigation order. It relies on
        ' mEmpresa, mDataInicial, mNumeroLivro, mTipoCombustivel and mTipoLivro describing the
        ' current record.
        Dim stSQL As String
        Dim lAchou As Boolean
        Dim lRetorno As Boolean

        lAchou = False
        lRetorno = False

        stSQL = " WHERE Empresa = " & mEmpresa
        stSQL = stSQL & " AND [Data Inicial] <= " & PreparaData(mDataInicial)

        ' This order is the exact reverse of the one used by LocalizarPrimeiro and
        ' LocalizarProximo, so reading it top-down walks backwards through the same sequence.
        gSQL = PreparaSQL(stSQL, "ORDER BY [Data Inicial] DESC, [Numero do Livro] DESC, [Tipo de Combustivel] ASC, [Tipo de Livro] ASC")

        Try
        ' Passing 0 and False adds no TOP and does no pre-read, so the loop below sees the first
        ' row itself.
        If Localizar(0, False) Then
            While drTabela.Read
                If Not lAchou Then
                    ' Rows are skipped until the current record appears, and the row after it is
                    ' loaded. Example: start dates Jan, Feb and Mar with current Feb give Feb, Jan
                    ' (Mar is excluded by <=); Feb matches, then Jan is loaded. If the current
                    ' record never appears or is last, the result is False and the fields stay
                    ' unchanged.
                    If (drTabela.Item("Data Inicial") = mDataInicial) And (drTabela.Item("Numero do Livro") = mNumeroLivro) And (drTabela.Item("Tipo de Combustivel") = mTipoCombustivel) And (drTabela.Item("Tipo de Livro") = mTipoLivro) Then
                        'Achou o LMC com a mesma data
                        lAchou = True
                    End If
                Else
                    lRetorno = True
                    Call AtribuiValor()
                    Exit While
                End If
            End While
        End If

        Finally
            ' Closes the reader that AtualizaRecordset left open.
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        LocalizarAnterior = lRetorno
    End Function

    '------------------------------------------------------------------------
    'Localiza um registro na tabela
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String, ByVal pTipoLivro As String, ByVal pDataInicial As Date) As Boolean
        Dim lRetorno As Boolean
        Dim stSQL As String

        lRetorno = False
        ' Builds a TOP 1 query with a pre-read, so True means the exact key was found and loaded
        ' into the fields.
        stSQL = " WHERE Empresa = " & pEmpresa
        stSQL = stSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        stSQL = stSQL & " AND [Tipo de Livro] = " & PreparaTexto(pTipoLivro)
        stSQL = stSQL & " AND [Data Inicial] = " & PreparaData(pDataInicial)

        gSQL = PreparaSQL(stSQL, "")
        Try
        If Localizar(1, True) Then
            lRetorno = True
            Call AtribuiValor()
        End If

        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        LocalizarCodigo = lRetorno
    End Function

    '------------------------------------------------------------------------
    'Localiza primeiro registro da tabela
    Public Function LocalizarPrimeiro() As Boolean
        Dim stSQL As String
        Dim lRetorno As Boolean

        lRetorno = False

        ' Uses mEmpresa rather than a parameter, so Empresa must be set before calling.
        stSQL = " WHERE Empresa = " & mEmpresa

        gSQL = PreparaSQL(stSQL, "ORDER BY [Data Inicial] ASC, [Numero do Livro] ASC, [Tipo de Combustivel] DESC, [Tipo de Livro] DESC")

        Try
        If Localizar(1, True) Then
            lRetorno = True
            Call AtribuiValor()
        End If

        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        LocalizarPrimeiro = lRetorno
    End Function

    '------------------------------------------------------------------------
    'Localiza próximo registro da tabela
    Public Function LocalizarProximo() As Boolean
        Dim stSQL As String
        Dim lAchou As Boolean
        Dim lRetorno As Boolean

        lAchou = False
        lRetorno = False

        stSQL = " WHERE Empresa = " & mEmpresa
        ' The >= keeps rows that share the current start date. Among those, order falls to book
        ' number, then fuel and book type, and the four-column match then finds the right position
        ' among them.
        stSQL = stSQL & " AND [Data Inicial] >= " & PreparaData(mDataInicial)

        ' Same order as LocalizarPrimeiro, so repeated calls step forward through the sequence
        ' that LocalizarPrimeiro starts.
        gSQL = PreparaSQL(stSQL, "ORDER BY [Data Inicial] ASC, [Numero do Livro] ASC, [Tipo de Combustivel] DESC, [Tipo de Livro] DESC")

        Try
        If Localizar(0, False) Then
            While drTabela.Read
                If Not lAchou Then
                    If (drTabela.Item("Data Inicial") = mDataInicial) And (drTabela.Item("Numero do Livro") = mNumeroLivro) And (drTabela.Item("Tipo de Combustivel") = mTipoCombustivel) And (drTabela.Item("Tipo de Livro") = mTipoLivro) Then
                        'Achou o LMC com a mesma data
                        lAchou = True
                    End If
                Else
                    lRetorno = True
                    Call AtribuiValor()
                    Exit While
                End If
            End While
        End If

        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        LocalizarProximo = lRetorno
    End Function

    '------------------------------------------------------------------------
    'Localiza último registro da tabela
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        Dim stSQL As String
        Dim lRetorno As Boolean

        lRetorno = False

        stSQL = " WHERE Empresa = " & pEmpresa

        ' Same order as LocalizarAnterior, so the single row returned is the last one in
        ' navigation order.
        gSQL = PreparaSQL(stSQL, "ORDER BY [Data Inicial] DESC, [Numero do Livro] DESC, [Tipo de Combustivel] ASC, [Tipo de Livro] ASC")

        Try
        If Localizar(1, True) Then
            lRetorno = True
            Call AtribuiValor()
        End If

        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        LocalizarUltimo = lRetorno
    End Function

    '------------------------------------------------------------------------
    'Localiza último livro de um certo tipo
    Public Function LocalizarUltimoLivro(ByVal pEmpresa As Short, ByVal pTipoLivro As String) As Boolean
        Dim stSQL As String
        Dim lRetorno As Boolean

        lRetorno = False

        stSQL = " WHERE Empresa = " & pEmpresa
        stSQL = stSQL & " AND [Tipo de Livro] = " & PreparaTexto(pTipoLivro)

        ' Book type is fixed by the filter, so ties on date and number fall only to fuel,
        ' ascending.
        gSQL = PreparaSQL(stSQL, "ORDER BY [Data Inicial] DESC, [Numero do Livro] DESC, [Tipo de Combustivel] ASC")

        Try
        If Localizar(1, True) Then
            lRetorno = True
            Call AtribuiValor()
        End If

        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        LocalizarUltimoLivro = lRetorno
    End Function

    '------------------------------------------------------------------------
    'Localiza último livro de um certo tipo e combustível
    Public Function LocalizarUltimoLivroCombustivel(ByVal pEmpresa As Short, ByVal pTipoLivro As String, ByVal pTipoCombustivel As String) As Boolean
        Dim stSQL As String
        Dim lRetorno As Boolean

        lRetorno = False

        stSQL = " WHERE Empresa = " & pEmpresa
        stSQL = stSQL & " AND [Tipo de Livro] = " & PreparaTexto(pTipoLivro)
        stSQL = stSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)

        ' Orders only by start date. Rows sharing the latest start date come back in whatever
        ' order the provider returns.
        gSQL = PreparaSQL(stSQL, "ORDER BY [Data Inicial] DESC")

        Try
        If Localizar(1, True) Then
            lRetorno = True
            Call AtribuiValor()
        End If

        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

        LocalizarUltimoLivroCombustivel = lRetorno
    End Function

    '-------------------------------------------------------------------------
    'Preenche um DataSet e retorna para o programador
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim lDs As DataSet

        ' Runs any SQL the caller supplies and names the filled table LivroLMC. On an exception a
        ' message box is shown and the return value is never assigned, so the caller receives
        ' Nothing.
        lDs = New DataSet()

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(lDs, "LivroLMC")
            MontaDS = lDs

        Catch excExcessao As Exception
            System.Windows.Forms.MessageBox.Show(Err.Description, "Erro: MontaDS", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Finally
        End Try
    End Function

    '------------------------------------------------------------------------
    'Atribui valor às propriedades, usando os dados do DataReader
    Private Sub AtribuiValor()
        ' Reads the row the reader is currently positioned on, so it may only be called after a
        ' successful Read. Values pass through the properties, converted late-bound under Option
        ' Strict Off.
        Empresa = drTabela.Item("Empresa")
        TipoCombustivel = drTabela.Item("Tipo de Combustivel")
        TipoLivro = drTabela.Item("Tipo de Livro")
        DataInicial = drTabela.Item("Data Inicial")
        ' Data Final is the only column checked for DBNull here.
        If IsDBNull(drTabela.Item("Data Final")) Then
            ' Assigns the time-only string "00:00:00", which converts to a Date at midnight with
            ' no date part.
            DataFinal = "00:00:00"
        Else
            DataFinal = drTabela.Item("Data Final")
        End If
        PaginaInicial = drTabela.Item("Pagina Inicial")
        PaginaFinal = drTabela.Item("Pagina Final")
        NumeroLivro = drTabela.Item("Numero do Livro")
        Concluido = drTabela.Item("Concluido")
    End Sub

    '------------------------------------------------------------------------
    'Atualiza o DataReader com a query corrente
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
        Dim xRetorno As Boolean
        Dim xNumCar As Short

        xRetorno = False

        ' The length is taken before the rewrite below so that the tail of gSQL can be copied.
        xNumCar = Len(gSQL)
        If xQtdRegistro > 0 Then
            ' Splices TOP in after the first six characters, the word SELECT from PreparaSQL. For
            ' example, "SELECT Empresa, ..." with 1 becomes "SELECT Top 1 Empresa, ...". A count
            ' of 0 leaves the query unlimited.
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(xQtdRegistro) & Mid(gSQL, 7, xNumCar - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            ' With xLeRegistro True, the first row is read and the result says whether one
            ' existed. With False, the result is True as soon as the reader opens, and all reads
            ' are left to the caller.
            If xLeRegistro Then
                If drTabela.Read() Then
                    xRetorno = True
                End If
            Else
                xRetorno = True
            End If

        Catch ExcExcessao As Exception
            ' Errors are shown in a message box rather than logged, and the function returns
            ' False.
            System.Windows.Forms.MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

        AtualizaRecordset = xRetorno
    End Function

    '------------------------------------------------------------------------
    'Utilizado nos métodos de localização
    Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
        Dim xRetorno As Boolean

        xRetorno = False
        ' Passes the result of AtualizaRecordset straight through. Every Localizar method reaches
        ' the database by this route.
        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
            xRetorno = True
        End If

        Localizar = xRetorno
    End Function

    '------------------------------------------------------------------------
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim stSQL As String

        ' The column list is fixed and matches the names AtribuiValor reads. The query always
        ' starts with SELECT, which the six-character split in AtualizaRecordset depends on.
        stSQL = "SELECT Empresa, [Tipo de Combustivel], [Tipo de Livro], [Data Inicial], [Data Final], [Pagina Inicial], [Pagina Final], [Numero do Livro], Concluido FROM LivroLMC " & pCondicao & " " & pTipoOrdem
        ' Trim removes the trailing space left when no ORDER BY is given, as in LocalizarCodigo.
        stSQL = Trim(stSQL)

        PreparaSQL = stSQL
    End Function

End Class
