''' <summary>
''' Holds one MovimentoJustificativa row in private fields, exposes them as properties, and moves
''' the row to and from the database as SQL text run on the shared gConn. Incluir, Alterar and
''' Excluir build an INSERT, UPDATE or DELETE and return True only when at least one row is
''' affected. Every other outcome, including exceptions, is logged through CriaLogRN. The lookup
''' methods build a SELECT with PreparaSQL and hand it to Localizar, which adds a TOP clause, reads
''' the first row and copies it into the fields through AtribuiValor. Most database methods write
''' the shared gSQL, so each one builds and runs its statement before anything else touches it.
''' </summary>
Public Class cMovimentoJustificativa

    ''' <summary>
    ''' Row key; Incluir overwrites it with the value from ProximoRegistro, so a caller's value is
    ''' only kept by Alterar.
    ''' </summary>
    Private mNumero As Integer
    Private mData As Date
    Private mHora As Date
    Private mOperacao As String
    Private mCodigoUsuario As Short
    Private mNomeInternoPrograma As String
    Private mComputador As String
    Private mJustificativa As String
    Private mCodigoFuncionario As Short
    Private mDadosInterno As String
    ''' <summary>
    ''' The adapter, reader and command are kept as fields rather than locals so that
    ''' ProximoRegistro can still read drTabela after Localizar returns with the reader left open.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand

    Public Property Numero() As Integer
        Get
            Numero = mNumero
        End Get
        Set(ByVal Value As Integer)
            mNumero = Value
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

    Public Property Hora() As Date
        Get
            Hora = mHora
        End Get
        Set(ByVal Value As Date)
            mHora = Value
        End Set
    End Property

    Public Property Operacao() As String
        Get
            Operacao = mOperacao
        End Get
        Set(ByVal Value As String)
            mOperacao = Value
        End Set
    End Property

    Public Property CodigoUsuario() As Short
        Get
            CodigoUsuario = mCodigoUsuario
        End Get
        Set(ByVal Value As Short)
            mCodigoUsuario = Value
        End Set
    End Property

    Public Property NomeInternoPrograma() As String
        Get
            NomeInternoPrograma = mNomeInternoPrograma
        End Get
        Set(ByVal Value As String)
            mNomeInternoPrograma = Value
        End Set
    End Property

    Public Property Computador() As String
        Get
            Computador = mComputador
        End Get
        Set(ByVal Value As String)
            mComputador = Value
        End Set
    End Property

    Public Property Justificativa() As String
        Get
            Justificativa = mJustificativa
        End Get
        Set(ByVal Value As String)
            mJustificativa = Value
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

    Public Property DadosInterno() As String
        Get
            DadosInterno = mDadosInterno
        End Get
        Set(ByVal Value As String)
            mDadosInterno = Value
        End Set
    End Property

#Region "Metodos Alterar, Excluir e Incluir"
    ''' <summary>
    ''' pNumero picks the row to change, while every column, Numero included, takes its new value
    ''' from the fields. The row can therefore be renumbered by setting Numero before the call.
    ''' </summary>
    Public Function Alterar(ByVal pNumero As Integer) As Boolean
        Alterar = False
        Try
            ' Montagem dos dados
            gSQL = "UPDATE MovimentoJustificativa SET "
            ' Mode 2 pairs a column prefix with its value; the leading comma on every later prefix
            ' is what separates the SET assignments.
            Call sqlNumero(2, "Numero = ", CStr(mNumero))
            Call sqlData(2, ", Data = ", CStr(mData))
            Call sqlHora(2, ", Hora = ", CStr(mHora))
            Call sqlTexto(2, ", Operacao = ", mOperacao)
            Call sqlNumero(2, ", [Codigo do Usuario] = ", CStr(mCodigoUsuario))
            Call sqlTexto(2, ", [Nome Interno do Programa] = ", mNomeInternoPrograma)
            Call sqlTexto(2, ", Computador = ", mComputador)
            Call sqlTexto(2, ", Justificativa = ", mJustificativa)
            Call sqlNumero(2, ", [Codigo do Funcionario] = ", CStr(mCodigoFuncionario))
            Call sqlTexto(2, ", [Dados Interno] = ", mDadosInterno)
            gSQL = gSQL & " WHERE Numero = " & CStr(pNumero)
            ' Execução
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the affected row count, so an unknown pNumero gives 0, a log
            ' entry and False rather than an exception.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar.", Err.Description, gSQL)
            End If
        Catch
            ' Any exception while building or running the statement ends here, and the method
            ' keeps the False set at its start.
            Call CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row whose Numero equals pNumero. It returns True when a row was removed and
    ''' False, with a log entry, when none matched.
    ''' </summary>
    Public Function Excluir(ByVal pNumero As Integer) As Boolean
        Excluir = False
        Try
            ' Montagem dos dados
            gSQL = "DELETE FROM MovimentoJustificativa"
            gSQL = gSQL & " WHERE Numero = " & CStr(pNumero)
            ' Execução
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Excluir - Não foi possível excluir.", Err.Description, gSQL)
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function Incluir() As Boolean
        Incluir = False
        Try
            ' Montagem dos Dados
            mNumero = ProximoRegistro() 'CampoAutoNumero
            gSQL = "INSERT INTO MovimentoJustificativa ( Numero, Data, Hora, Operacao, [Codigo do Usuario],"
            gSQL = gSQL & " [Nome Interno do Programa], Computador, Justificativa, [Codigo do Funcionario],"
            gSQL = gSQL & " [Dados Interno] ) VALUES ( "
            ' Mode 1 writes the value followed by the given separator; the last call passes " )"
            ' to close the VALUES list.
            Call sqlNumero(1, CStr(mNumero), ", ")
            Call sqlData(1, CStr(mData), ", ")
            Call sqlHora(1, CStr(mHora), ", ")
            Call sqlTexto(1, mOperacao, ", ")
            Call sqlNumero(1, CStr(mCodigoUsuario), ", ")
            Call sqlTexto(1, mNomeInternoPrograma, ", ")
            Call sqlTexto(1, mComputador, ", ")
            Call sqlTexto(1, mJustificativa, ", ")
            Call sqlNumero(1, CStr(mCodigoFuncionario), ", ")
            Call sqlTexto(1, mDadosInterno, " )")
            'Execução
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir.", Err.Description, gSQL)
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function
#End Region

#Region "Metodos Localizar"
    ''' <summary>
    ''' Returns True and fills every field when a row with this Numero exists, and False with the
    ''' fields untouched otherwise.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pNumero As Integer) As Boolean
        LocalizarCodigo = False
        Dim vCondicao As String = " WHERE Numero = " & CStr(pNumero)
        ' Montagem do select
        gSQL = PreparaSQL(vCondicao)
        ' Execução
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    Public Function LocalizarRegistroAbastecimento(ByVal pData As Date, ByVal pHora As Date, ByVal pDadosInterno As String) As Boolean
        LocalizarRegistroAbastecimento = False
        ' Only rows whose Operacao is the fixed text "Cria Abastecimento" are matched, together
        ' with the exact date, time and Dados Interno given.
        Dim vCondicao As String = " WHERE Operacao = " & PreparaTexto("Cria Abastecimento")
        vCondicao = vCondicao & "   AND Data = " & PreparaData(pData)
        vCondicao = vCondicao & "   AND Hora = " & PreparaHora(pHora)
        vCondicao = vCondicao & "   AND [Dados Interno] = " & PreparaTexto(pDadosInterno)
        ' Montagem do select
        gSQL = PreparaSQL(vCondicao)
        ' Execução
        LocalizarRegistroAbastecimento = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Fills a table named MovimentoJustificativa from arbitrary caller SQL. On an exception the
    ''' error is logged and the function falls through, so the caller gets Nothing instead of a
    ''' DataSet.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim dsTabela As New DataSet
        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "MovimentoJustificativa")
            Return dsTabela
        Catch
            Call CriaLogRN(Me.GetType.Name & ":MontaDS - Erro inesperado", Err.Description, pSQL)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Copies the current reader row into the properties, so it must only run after a successful
    ''' drTabela.Read.
    ''' </summary>
    Private Sub AtribuiValor()
        Me.Numero = CType(drTabela("Numero"), Integer)
        ' A null Data or Hora becomes CDate("00:00:00"), which is midnight on the minimum date,
        ' instead of failing the cast.
        If IsDBNull(drTabela("Data")) Then
            Me.Data = CDate("00:00:00")
        Else
            Me.Data = CType(drTabela("Data"), Date)
        End If
        If IsDBNull(drTabela("Hora")) Then
            Me.Hora = CDate("00:00:00")
        Else
            Me.Hora = CType(drTabela("Hora"), Date)
        End If
        ' The remaining columns are cast without a null check. A DBNull here throws
        ' InvalidCastException, which Localizar's Catch logs before returning False.
        Me.Operacao = CType(drTabela("Operacao"), String)
        Me.CodigoUsuario = CType(drTabela("Codigo do Usuario"), Short)
        Me.NomeInternoPrograma = CType(drTabela("Nome Interno do Programa"), String)
        Me.Computador = CType(drTabela("Computador"), String)
        Me.Justificativa = CType(drTabela("Justificativa"), String)
        Me.CodigoFuncionario = CType(drTabela("Codigo do Funcionario"), Short)
        Me.DadosInterno = CType(drTabela("Dados Interno"), String)
    End Sub

    ''' <summary>
    ''' pQtdRegistro adds TOP n when above 0. pLeRegistro reads one row, pAtribuiValor copies it
    ''' into the fields, and pFecha closes the reader and command afterwards.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim vQtd As Short
        Localizar = False
        ' Len is stored in a Short, so SQL longer than 32767 characters overflows here, outside
        ' the Try, and the exception reaches the caller.
        vQtd = Len(gSQL)
        ' Teste para captura de 'Top'
        If pQtdRegistro > 0 Then
            ' The text is split after the six letters of SELECT, so "SELECT Numero FROM T" with 1
            ' becomes "SELECT TOP 1 Numero FROM T". This assumes gSQL starts with SELECT.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & pQtdRegistro & Mid(gSQL, 7, vQtd - 6)
        End If
        Try
            ' Execução
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' Without pLeRegistro, success only means the query ran, and the open reader is left
            ' positioned before its first row for the caller.
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then
                        Call AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Localizar - Erro inesperado", Err.Description, gSQL)
            Localizar = False
        Finally
            ' With pFecha False the reader and command stay open, and the caller must close and
            ' dispose them as ProximoRegistro does.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Trim removes the trailing spaces added when the condition or order is empty, e.g. " WHERE
    ''' Numero = 5" with no order gives "SELECT ... FROM MovimentoJustificativa  WHERE Numero = 5".
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, Optional ByVal pTipoOrdem As String = "") As String
        Dim vSQL As String
        vSQL = "SELECT Numero, Data, Hora, Operacao, [Codigo do Usuario], [Nome Interno do Programa], Computador, Justificativa, [Codigo do Funcionario], [Dados Interno]"
        vSQL = vSQL & " FROM MovimentoJustificativa"
        vSQL = vSQL & " " & pCondicao
        vSQL = vSQL & " " & pTipoOrdem
        PreparaSQL = Trim(vSQL)
    End Function
#End Region

    ''' <summary>
    ''' Takes the highest Numero plus one, e.g. 41 gives 42, and stays 1 when the table is empty.
    ''' </summary>
    Private Function ProximoRegistro() As Integer
        ProximoRegistro = 1
        gSQL = "SELECT Numero"
        gSQL += "  FROM MovimentoJustificativa"
        gSQL += " ORDER BY Numero DESC"
        ' pAtribuiValor False keeps the fields being inserted from being overwritten by the row
        ' read, and pFecha False keeps drTabela open for the read below.
        If Localizar(1, True, False, False) Then
            ProximoRegistro = (drTabela("Numero") + 1)
        End If
        ' The reader and command left open by Localizar are released here whether or not a row was
        ' found.
        drTabela.Close()
        cmd.Dispose()
    End Function

End Class
