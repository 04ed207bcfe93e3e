' Maps one row of the EmailRecebido table onto twelve properties and moves it between those
' properties and the database through OLE DB commands on the shared connection gConn. The search
' methods build a SELECT with PreparaSQL and store it in gSQL. Localizar then adds Top 1, binds
' the single parameter from mValorCondicao and opens a reader, and AtribuiValor copies the current
' row into the properties before the reader is closed. Incluir and Alterar bind the properties in
' column order through AdicionaParametros, and Excluir deletes by key. Failures show a message box
' and return False.
Imports System.Data.OleDb
Imports System.Windows.Forms
Public Class cEmailRecebido

    Private mIdentificador As String
    Private mRemetente As String
    Private mDestinatario As String
    Private mEmailRemetente As String
    Private mEmailDestinatario As String
    Private mAssunto As String
    Private mMensagem As String
    Private mRecebidoEm As String
    Private mPostadoEm As String
    Private mIPRemetente As String
    Private mEmailLido As Boolean
    Private mEmailProcessado As Boolean
    ''' <summary>
    ''' Adapter used only by MontaDS; it is replaced on each call.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Reader opened by AtualizaRecordset and deliberately left open so AtribuiValor can read its
    ''' current row; each Localizar method closes it afterwards.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Shared by every query and command; each public data method builds a new one and disposes it
    ''' before returning, so these calls must not overlap.
    ''' </summary>
    Private cmd As OleDbCommand
    ''' <summary>
    ''' Value bound to the single "?" in a search query; it is read only when AtualizaRecordset
    ''' runs.
    ''' </summary>
    Private mValorCondicao As String

    Public Property Identificador() As String
        Get
            Identificador = mIdentificador
        End Get
        Set(ByVal Value As String)
            mIdentificador = Value
        End Set
    End Property

    Public Property Remetente() As String
        Get
            Remetente = mRemetente
        End Get
        Set(ByVal Value As String)
            mRemetente = Value
        End Set
    End Property

    Public Property Destinatario() As String
        Get
            Destinatario = mDestinatario
        End Get
        Set(ByVal Value As String)
            mDestinatario = Value
        End Set
    End Property

    Public Property EmailRemetente() As String
        Get
            EmailRemetente = mEmailRemetente
        End Get
        Set(ByVal Value As String)
            mEmailRemetente = Value
        End Set
    End Property

    Public Property EmailDestinatario() As String
        Get
            EmailDestinatario = mEmailDestinatario
        End Get
        Set(ByVal Value As String)
            mEmailDestinatario = Value
        End Set
    End Property

    Public Property Assunto() As String
        Get
            Assunto = mAssunto
        End Get
        Set(ByVal Value As String)
            mAssunto = Value
        End Set
    End Property

    Public Property Mensagem() As String
        Get
            Mensagem = mMensagem
        End Get
        Set(ByVal Value As String)
            mMensagem = Value
        End Set
    End Property

    Public Property RecebidoEm() As String
        Get
            RecebidoEm = mRecebidoEm
        End Get
        Set(ByVal Value As String)
            mRecebidoEm = Value
        End Set
    End Property

    Public Property PostadoEm() As String
        Get
            PostadoEm = mPostadoEm
        End Get
        Set(ByVal Value As String)
            mPostadoEm = Value
        End Set
    End Property

    Public Property IPRemetente() As String
        Get
            IPRemetente = mIPRemetente
        End Get
        Set(ByVal Value As String)
            mIPRemetente = Value
        End Set
    End Property

    Public Property EmailLido() As Boolean
        Get
            EmailLido = mEmailLido
        End Get
        Set(ByVal Value As Boolean)
            mEmailLido = Value
        End Set
    End Property

    Public Property EmailProcessado() As Boolean
        Get
            EmailProcessado = mEmailProcessado
        End Get
        Set(ByVal Value As Boolean)
            mEmailProcessado = Value
        End Set
    End Property

    ''' <summary>
    ''' Exact match on the key. On success every property is overwritten from the row; when nothing
    ''' matches, the properties keep their previous values and the result is False.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pIdentificador As String) As Boolean
        LocalizarCodigo = False
        Dim vCondicao As String = " WHERE Identificador = ?"
        mValorCondicao = pIdentificador
        gSQL = PreparaSQL(vCondicao)
        If Localizar(1, True) Then
            LocalizarCodigo = True
            AtribuiValor()
        End If
        'Libera Recusos da Memória
        If Not drTabela Is Nothing Then drTabela.Close()
        ' Disposed only after the reader is closed, because the reader was produced by this
        ' command.
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Starts from the Identificador currently loaded, so a record must already be found. With "C"
    ''' loaded, the query is SELECT Top 1 ... WHERE Identificador &lt; 'C' ORDER BY Identificador
    ''' DESC, which returns the nearest lower key, such as "B".
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False
        Dim vCondicao As String = " WHERE Identificador < ?"
        mValorCondicao = mIdentificador
        gSQL = PreparaSQL(vCondicao, "ORDER BY Identificador DESC")
        If Localizar(1, True) Then
            LocalizarAnterior = True
            AtribuiValor()
        End If
        'Libera Recusos da Memória
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    Public Function LocalizarNome(ByVal pNome As String) As Boolean
        LocalizarNome = False
        gSQL = PreparaSQL(" WHERE Nome = ?")
        mValorCondicao = pNome
        If Localizar(1, True) Then
            LocalizarNome = True
            AtribuiValor()
        End If
        'Libera Recusos da Memória
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' With no WHERE clause there is no "?" and nothing is bound; Top 1 with ascending order yields
    ''' the smallest Identificador.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False
        gSQL = PreparaSQL("", "ORDER BY Identificador ASC")
        If Localizar(1, True) Then
            LocalizarPrimeiro = True
            AtribuiValor()
        End If
        'Libera Recusos da Memória
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: it reads the loaded Identificador as the bound value and takes
    ''' the nearest higher key in ascending order.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False
        Dim vCondicao As String = " WHERE Identificador > ?"
        mValorCondicao = mIdentificador
        gSQL = PreparaSQL(vCondicao, "ORDER BY Identificador ASC")
        If Localizar(1, True) Then
            LocalizarProximo = True
            AtribuiValor()
        End If
        'Libera Recusos da Memória
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    Public Function LocalizarUltimo(ByVal pIdentificador As String) As Boolean
        LocalizarUltimo = False
        ' Top 1 combined with descending order yields the largest Identificador.
        gSQL = PreparaSQL("", "ORDER BY Identificador DESC")
        If Localizar(1, True) Then
            LocalizarUltimo = True
            AtribuiValor()
        End If
        'Libera Recusos da Memória
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    Public Function Incluir() As Boolean
        Incluir = False
        Try
            ' OleDb binds "?" parameters by position, so this column order must match the order in
            ' AdicionaParametros.
            gSQL = "INSERT INTO EmailRecebido ( Identificador, Remetente, Destinatario, [Email Remetente], [Email Destinatario], "
            gSQL &= "Assunto, Mensagem, [Recebido Em], [Postado Em], [IP Remetente], [Email Lido], [Email Processado] ) VALUES ( "
            gSQL &= "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ? )"
            cmd = New OleDbCommand(gSQL, gConn)
            AdicionaParametros()
            Dim vRows As Integer = cmd.ExecuteNonQuery
            ' A successful insert reports one affected row, so True means the row was written.
            If vRows > 0 Then
                Incluir = True
            End If
        Catch
            ' Any failure, including a duplicate key or a connection error, ends here and leaves
            ' the result False.
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function Alterar(ByVal pIdentificador As String) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE EmailRecebido SET "
            gSQL &= "Identificador = ?, Remetente = ?, Destinatario = ?, [Email Remetente] = ?, [Email Destinatario] = ?"
            gSQL &= ", Assunto = ?, Mensagem = ?, [Recebido Em] = ?, [Postado Em] = ?, [IP Remetente] = ?"
            gSQL &= ", [Email Lido] = ?, [Email Processado] = ?"
            ' The SET clause may change the key itself: the properties carry the new Identificador
            ' and pIdentificador selects the existing row.
            gSQL &= " WHERE Identificador = ?"
            cmd = New OleDbCommand(gSQL, gConn)
            AdicionaParametros()
            ' Thirteenth parameter, added after the twelve from AdicionaParametros so that it
            ' fills the WHERE placeholder.
            cmd.Parameters.AddWithValue("?", ValorTexto(pIdentificador))
            Dim vRows As Integer = cmd.ExecuteNonQuery
            ' Zero rows affected, meaning no row with pIdentificador exists, returns False without
            ' showing a message.
            If vRows > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function Excluir(ByVal pIdentificador As String) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM EmailRecebido"
            gSQL &= " WHERE Identificador = ?"
            cmd = New OleDbCommand(gSQL, gConn)
            ' Deletes by key only; the loaded properties are left as they were.
            cmd.Parameters.AddWithValue("?", ValorTexto(pIdentificador))
            Dim vRows As Integer = cmd.ExecuteNonQuery
            If vRows > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the caller's SQL as given and fills a table named "EmailRecebido" inside a new DataSet.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim Tabela As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(Tabela, "EmailRecebido")
            Return Tabela
        Catch
            ' The error text is taken from Err, which the Catch block fills in.
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function

    '****************** Rotinas Privadas ******************

    Private Function PreparaSQL(ByVal pCondicao As String, Optional ByVal pTipoOrdem As String = "") As String
        ' Trim removes the trailing space when no condition or order is given, so PreparaSQL("")
        ' ends in "FROM EmailRecebido". A condition and an order produce "... FROM EmailRecebido
        ' WHERE ... ORDER BY ...".
        PreparaSQL = Trim("SELECT Identificador, Remetente, Destinatario, [Email Remetente], [Email Destinatario], Assunto, Mensagem, " & _
        "[Recebido Em], [Postado Em], [IP Remetente], [Email Lido], [Email Processado]  " & _
        "FROM EmailRecebido " & pCondicao & " " & pTipoOrdem)
    End Function

    ''' <summary>
    ''' Runs gSQL as a reader. When xLeRegistro is True it advances to the first row and succeeds
    ''' only if that row exists. When it is False it succeeds with the reader still before the first
    ''' row.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
        AtualizaRecordset = False
        Dim xLen As Short = Len(gSQL)
        If xQtdRegistro > 0 Then
            ' Splices the row limit after the first six characters, "SELECT". For a limit of 1,
            ' "SELECT Identificador, ..." becomes "SELECT Top 1 Identificador, ...", which relies
            ' on gSQL starting with that keyword.
            gSQL = Mid(gSQL, 1, 6) & " Top " & xQtdRegistro & Mid(gSQL, 7, xLen - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            ' Only one parameter is ever bound, so the query may hold a single "?" (or none, for
            ' LocalizarPrimeiro and LocalizarUltimo). Its value is read from mValorCondicao here,
            ' so callers may set that field before or after building gSQL.
            If InStr(gSQL, "?") > 0 Then cmd.Parameters.AddWithValue("?", ValorTexto(mValorCondicao))
            drTabela = cmd.ExecuteReader()
            ' Every Localizar call passes True, so a result of True guarantees the reader is on a
            ' row that AtribuiValor can read.
            If xLeRegistro Then
                If drTabela.Read Then AtualizaRecordset = True
            Else
                AtualizaRecordset = True
            End If
        Catch
            ' On failure the result stays False, so callers skip AtribuiValor.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Each column is assigned straight to a String or Boolean property; a NULL text column (a
    ''' Nothing that ValorTexto wrote as NULL) is read back as Nothing.
    ''' </summary>
    Private Sub AtribuiValor()
        Identificador = drTabela("Identificador")
        Remetente = If(IsDBNull(drTabela("Remetente")), Nothing, drTabela("Remetente"))
        Destinatario = If(IsDBNull(drTabela("Destinatario")), Nothing, drTabela("Destinatario"))
        EmailRemetente = If(IsDBNull(drTabela("Email Remetente")), Nothing, drTabela("Email Remetente"))
        EmailDestinatario = If(IsDBNull(drTabela("Email Destinatario")), Nothing, drTabela("Email Destinatario"))
        Assunto = If(IsDBNull(drTabela("Assunto")), Nothing, drTabela("Assunto"))
        Mensagem = If(IsDBNull(drTabela("Mensagem")), Nothing, drTabela("Mensagem"))
        RecebidoEm = If(IsDBNull(drTabela("Recebido Em")), Nothing, drTabela("Recebido Em"))
        PostadoEm = If(IsDBNull(drTabela("Postado Em")), Nothing, drTabela("Postado Em"))
        IPRemetente = If(IsDBNull(drTabela("IP Remetente")), Nothing, drTabela("IP Remetente"))
        EmailLido = drTabela("Email Lido")
        EmailProcessado = drTabela("Email Processado")
    End Sub

    ''' <summary>
    ''' A property that was never set (Nothing) is stored as a database NULL rather than passed as a
    ''' null object.
    ''' </summary>
    Private Function ValorTexto(ByVal pValor As String) As Object
        If pValor Is Nothing Then Return DBNull.Value
        Return pValor
    End Function

    ''' <summary>
    ''' Appends exactly twelve parameters in table column order; the commands that call it must
    ''' already exist in cmd.
    ''' </summary>
    Private Sub AdicionaParametros()
        cmd.Parameters.AddWithValue("?", ValorTexto(mIdentificador))
        cmd.Parameters.AddWithValue("?", ValorTexto(mRemetente))
        cmd.Parameters.AddWithValue("?", ValorTexto(mDestinatario))
        cmd.Parameters.AddWithValue("?", ValorTexto(mEmailRemetente))
        cmd.Parameters.AddWithValue("?", ValorTexto(mEmailDestinatario))
        cmd.Parameters.AddWithValue("?", ValorTexto(mAssunto))
        cmd.Parameters.AddWithValue("?", ValorTexto(mMensagem))
        cmd.Parameters.AddWithValue("?", ValorTexto(mRecebidoEm))
        cmd.Parameters.AddWithValue("?", ValorTexto(mPostadoEm))
        cmd.Parameters.AddWithValue("?", ValorTexto(mIPRemetente))
        ' The two flags are bound as Boolean values without the NULL conversion, because a Boolean
        ' field always holds a value.
        cmd.Parameters.AddWithValue("?", mEmailLido)
        cmd.Parameters.AddWithValue("?", mEmailProcessado)
    End Sub

    ''' <summary>
    ''' Thin pass-through to AtualizaRecordset; the query text must already be in gSQL.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean
        Localizar = False
        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
            Localizar = True
        End If
    End Function

End Class
