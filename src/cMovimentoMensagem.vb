' Reads and writes rows of the MovimentoMensagem table over OleDb, holding one row at a time in
' this object's properties and identifying it by eight key columns, from Grupo de Empresa through
' Codigo de Sequencia Local. LocalizarCodigo builds a WHERE clause, PreparaSQL wraps it in the
' full column list, and Localizar adds a Top clause, runs the query and lets AtribuiValor copy the
' first row into the properties. Incluir, Alterar and Excluir write the properties or remove a
' row, returning True only when the command affected at least one row and showing a message box
' instead of throwing. SQL text passes through the shared gSQL variable while the command and
' reader sit in class fields, so each method rebuilds gSQL and cmd before use, and
' AdicionaParametro needs cmd to exist already.
Imports System.Data.OleDb

Public Class cMovimentoMensagem

    Private mGrupoEmpresa As Int16
    Private mEmpresaGeral As Int16
    Private mEmpresaLocal As Int16
    Private mCodigoRemetente As Int16
    Private mEmpresaGeralDestinatario As Int16
    Private mCodigoDestinatario As Int16
    ''' <summary>
    ''' The two sequence codes are the last two key columns; Incluir overwrites both with values
    ''' computed by MudaSequenciaGeralLocal, so anything a caller sets here before inserting is
    ''' discarded.
    ''' </summary>
    Private mCodigoSequenciaGeral As Int32
    Private mCodigoSequenciaLocal As Int32
    Private mEnviarComo As Int16
    Private mNomeRemetente As String
    Private mNomeDestinatario As String
    Private mEmailRemetente As String
    Private mEmailDestinatario As String
    Private mAssunto As String
    Private mMensagem As String
    Private mTipoMensagem As Int16
    Private mCriadoEm As Date
    Private mIPComputador As String
    Private mIPInternet As String
    Private mEnviadoEm As Date
    Private mMensagemLida As Boolean
    Private mSincronizadacomServidorEm As Date
    Private mStatus As String
    ''' <summary>
    ''' Adapter used only by MontaDS; it is replaced on each call and never disposed here.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Reader shared between Localizar, AtribuiValor and MudaSequenciaGeralLocal; Localizar can
    ''' leave it open and positioned on a row so the caller can read columns and close it
    ''' afterwards.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Current command; AdicionaParametro appends to whatever command this holds, so it must be
    ''' assigned before parameters are added.
    ''' </summary>
    Private cmd As OleDb.OleDbCommand


    '*********************************************************************************
    '*
    '*  P R O P R I E D A D E S 
    '*
    '*********************************************************************************

    Public Property GrupoEmpresa() As Int16
        Get
            GrupoEmpresa = mGrupoEmpresa
        End Get
        Set(ByVal value As Int16)
            mGrupoEmpresa = value
        End Set
    End Property

    Public Property EmpresaGeral() As Int16
        Get
            EmpresaGeral = mEmpresaGeral
        End Get
        Set(ByVal value As Int16)
            mEmpresaGeral = value
        End Set
    End Property

    Public Property EmpresaLocal() As Int16
        Get
            EmpresaLocal = mEmpresaLocal
        End Get
        Set(ByVal value As Int16)
            mEmpresaLocal = value
        End Set
    End Property

    Public Property CodigoRemetente() As Int16
        Get
            CodigoRemetente = mCodigoRemetente
        End Get
        Set(ByVal value As Int16)
            mCodigoRemetente = value
        End Set
    End Property

    Public Property EmpresaGeralDestinatario() As Int16
        Get
            EmpresaGeralDestinatario = mEmpresaGeralDestinatario
        End Get
        Set(ByVal value As Int16)
            mEmpresaGeralDestinatario = value
        End Set
    End Property

    Public Property CodigoDestinatario() As Int16
        Get
            CodigoDestinatario = mCodigoDestinatario
        End Get
        Set(ByVal value As Int16)
            mCodigoDestinatario = value
        End Set
    End Property

    Public Property CodigoSequenciaGeral() As Int32
        Get
            CodigoSequenciaGeral = mCodigoSequenciaGeral
        End Get
        Set(ByVal value As Int32)
            mCodigoSequenciaGeral = value
        End Set
    End Property

    Public Property CodigoSequenciaLocal() As Int32
        Get
            CodigoSequenciaLocal = mCodigoSequenciaLocal
        End Get
        Set(ByVal value As Int32)
            mCodigoSequenciaLocal = value
        End Set
    End Property

    Public Property EnviarComo() As Int16
        Get
            EnviarComo = mEnviarComo
        End Get
        Set(ByVal value As Int16)
            mEnviarComo = value
        End Set
    End Property

    Public Property NomeRemetente() As String
        Get
            NomeRemetente = mNomeRemetente
        End Get
        Set(ByVal value As String)
            mNomeRemetente = value
        End Set
    End Property

    Public Property NomeDestinatario() As String
        Get
            NomeDestinatario = mNomeDestinatario
        End Get
        Set(ByVal value As String)
            mNomeDestinatario = value
        End Set
    End Property

    Public Property EmailRemetente() As String
        Get
            EmailRemetente = mEmailRemetente
        End Get
        Set(ByVal value As String)
            mEmailRemetente = value
        End Set
    End Property

    Public Property EmailDestinatario() As String
        Get
            EmailDestinatario = mEmailDestinatario
        End Get
        Set(ByVal value As String)
            mEmailDestinatario = value
        End Set
    End Property

    Public Property Assunto() As String
        Get
            Assunto = mAssunto
        End Get
        Set(ByVal value As String)
            mAssunto = value
        End Set
    End Property

    Public Property Mensagem() As String
        Get
            Mensagem = mMensagem
        End Get
        Set(ByVal value As String)
            mMensagem = value
        End Set
    End Property

    Public Property TipoMensagem() As Int16
        Get
            TipoMensagem = mTipoMensagem
        End Get
        Set(ByVal value As Int16)
            mTipoMensagem = value
        End Set
    End Property

    Public Property CriadoEm() As Date
        Get
            CriadoEm = mCriadoEm
        End Get
        Set(ByVal value As Date)
            mCriadoEm = value
        End Set
    End Property

    Public Property IPComputador() As String
        Get
            IPComputador = mIPComputador
        End Get
        Set(ByVal value As String)
            mIPComputador = value
        End Set
    End Property

    Public Property IPInternet() As String
        Get
            IPInternet = mIPInternet
        End Get
        Set(ByVal value As String)
            mIPInternet = value
        End Set
    End Property

    Public Property EnviadoEm() As Date
        Get
            EnviadoEm = mEnviadoEm
        End Get
        Set(ByVal value As Date)
            mEnviadoEm = value
        End Set
    End Property

    Public Property MensagemLida() As Boolean
        Get
            MensagemLida = mMensagemLida
        End Get
        Set(ByVal value As Boolean)
            mMensagemLida = value
        End Set
    End Property

    Public Property SincronizadacomServidorEm() As Date
        Get
            SincronizadacomServidorEm = mSincronizadacomServidorEm
        End Get
        Set(ByVal value As Date)
            mSincronizadacomServidorEm = value
        End Set
    End Property

    Public Property Status() As String
        Get
            Status = mStatus
        End Get
        Set(ByVal value As String)
            mStatus = value
        End Set
    End Property

    '*********************************************************************************
    '*
    '*  A L T E R A R  
    '*
    '*********************************************************************************
    Public Function Alterar(ByVal pGrupoEmpresa As Int16, ByVal pEmpresaGeral As Int16, ByVal pEmpresaLocal As Int16, ByVal pCodigoRemetente As Int16, ByVal pEmpresaGeralDestinatario As Int16, ByVal pCodigoDestinatario As Int16, ByVal pCodigoSequenciaGeral As Int32, ByVal pCodigoSequenciaLocal As Int32) As Boolean
        ' Stays False on any exception or when no row matches the WHERE key.
        Alterar = False
        Try

            ' SET lists every column, including the eight key columns, so a row's key can be
            ' changed: the new values come from the properties and the old key from the arguments.
            gSQL = "UPDATE MovimentoMensagem SET "

            gSQL = gSQL & "[Grupo de Empresa] = ?"
            gSQL = gSQL & ", [Empresa Geral] = ?"
            gSQL = gSQL & ", [Empresa Local] = ?"
            gSQL = gSQL & ", [Codigo do Remetente] = ?"
            gSQL = gSQL & ", [Empresa Geral do Destinatario] = ?"
            gSQL = gSQL & ", [Codigo do Destinatario] = ?"
            gSQL = gSQL & ", [Codigo de Sequencia Geral] = ?"
            gSQL = gSQL & ", [Codigo de Sequencia Local] = ?"
            gSQL = gSQL & ", [Enviar Como] = ?"
            gSQL = gSQL & ", [Nome do Remetente] = ?"
            gSQL = gSQL & ", [Nome do Destinatario] = ?"
            gSQL = gSQL & ", [Email do Remetente] = ?"
            gSQL = gSQL & ", [Email do Destinatario] = ?"
            gSQL = gSQL & ", Assunto = ?"
            gSQL = gSQL & ", Mensagem = ?"
            gSQL = gSQL & ", [Tipo de Mensagem] = ?"
            gSQL = gSQL & ", [Criado Em] = ?"
            gSQL = gSQL & ", [IP Computador] = ?"
            gSQL = gSQL & ", [IP Internet] = ?"
            gSQL = gSQL & ", [Enviado Em] = ?"
            gSQL = gSQL & ", [Mensagem Lida] = ?"
            gSQL = gSQL & ", [Sincronizada com Servidor Em] = ?"
            gSQL = gSQL & ", Status = ?"

            ' Key values are concatenated as numbers rather than bound as parameters, so the ?
            ' marks in the SQL are only those of the SET list and the parameter order below must
            ' match it exactly.
            gSQL = gSQL & " WHERE [Grupo de Empresa] = " & pGrupoEmpresa
            gSQL = gSQL & "   AND [Empresa Geral] = " & pEmpresaGeral
            gSQL = gSQL & "   AND [Empresa Local] = " & pEmpresaLocal
            gSQL = gSQL & "   AND [Codigo do Remetente] = " & pCodigoRemetente
            gSQL = gSQL & "   AND [Empresa Geral do Destinatario] = " & pEmpresaGeralDestinatario
            gSQL = gSQL & "   AND [Codigo do Destinatario] = " & pCodigoDestinatario
            gSQL = gSQL & "   AND [Codigo de Sequencia Geral] = " & pCodigoSequenciaGeral
            gSQL = gSQL & "   AND [Codigo de Sequencia Local] = " & pCodigoSequenciaLocal

            ' gConn must already be an open connection; ExecuteNonQuery fails otherwise and the
            ' Catch reports it.
            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            ' OleDb binds ? placeholders by position, not by name, so each call here lines up with
            ' the SET column of the same rank; inserting or reordering one column needs both lists
            ' changed together.
            AdicionaParametro(OleDbType.SmallInt, mGrupoEmpresa)
            AdicionaParametro(OleDbType.SmallInt, mEmpresaGeral)
            AdicionaParametro(OleDbType.SmallInt, mEmpresaLocal)
            AdicionaParametro(OleDbType.SmallInt, mCodigoRemetente)
            AdicionaParametro(OleDbType.SmallInt, mEmpresaGeralDestinatario)
            AdicionaParametro(OleDbType.SmallInt, mCodigoDestinatario)
            AdicionaParametro(OleDbType.Integer, mCodigoSequenciaGeral)
            AdicionaParametro(OleDbType.Integer, mCodigoSequenciaLocal)
            AdicionaParametro(OleDbType.SmallInt, mEnviarComo)
            AdicionaParametro(OleDbType.VarWChar, mNomeRemetente)
            AdicionaParametro(OleDbType.VarWChar, mNomeDestinatario)
            AdicionaParametro(OleDbType.VarWChar, mEmailRemetente)
            AdicionaParametro(OleDbType.VarWChar, mEmailDestinatario)
            AdicionaParametro(OleDbType.VarWChar, mAssunto)
            AdicionaParametro(OleDbType.LongVarWChar, mMensagem)
            AdicionaParametro(OleDbType.SmallInt, mTipoMensagem)
            ' As in Incluir, Criado Em and Enviado Em keep their time; only the date part of
            ' Sincronizada com Servidor Em is stored.
            AdicionaParametro(OleDbType.Date, mCriadoEm)
            AdicionaParametro(OleDbType.VarWChar, mIPComputador)
            AdicionaParametro(OleDbType.VarWChar, mIPInternet)
            AdicionaParametro(OleDbType.Date, mEnviadoEm)
            AdicionaParametro(OleDbType.Boolean, mMensagemLida)
            AdicionaParametro(OleDbType.Date, mSincronizadacomServidorEm.Date)
            AdicionaParametro(OleDbType.VarWChar, mStatus)

            ' Several matching rows would all be updated and still give True; the eight-column key
            ' is what keeps this to one row.
            If cmd.ExecuteNonQuery() > 0 Then Alterar = True


        Catch ex As Exception
            ' The exception is swallowed after the message, so callers only see the False result.
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs after success or failure, releasing the command built above.
            cmd.Dispose()
        End Try

    End Function

    '*********************************************************************************
    '*
    '*  E X C L U I R 
    '*
    '*********************************************************************************
    Public Function Excluir(ByVal pGrupoEmpresa As Int16, ByVal pEmpresaGeral As Int16, ByVal pEmpresaLocal As Int16, ByVal pCodigoRemetente As Int16, ByVal pEmpresaGeralDestinatario As Int16, ByVal pCodigoDestinatario As Int16, ByVal pCodigoSequenciaGeral As Int32, ByVal pCodigoSequenciaLocal As Int32) As Boolean
        Excluir = False
        Try
            ' No parameters are used here; the whole statement is built from the eight key
            ' arguments.
            gSQL = "DELETE FROM MovimentoMensagem"
            gSQL = gSQL & " WHERE [Grupo de Empresa] = " & pGrupoEmpresa
            gSQL = gSQL & "   AND [Empresa Geral] = " & pEmpresaGeral
            gSQL = gSQL & "   AND [Empresa Local] = " & pEmpresaLocal
            gSQL = gSQL & "   AND [Codigo do Remetente] = " & pCodigoRemetente
            gSQL = gSQL & "   AND [Empresa Geral do Destinatario] = " & pEmpresaGeralDestinatario
            gSQL = gSQL & "   AND [Codigo do Destinatario] = " & pCodigoDestinatario
            gSQL = gSQL & "   AND [Codigo de Sequencia Geral] = " & pCodigoSequenciaGeral
            gSQL = gSQL & "   AND [Codigo de Sequencia Local] = " & pCodigoSequenciaLocal

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' Returns True only if at least one row was deleted; deleting a key that does not
            ' exist leaves Excluir False without any message.
            If cmd.ExecuteNonQuery() > 0 Then Excluir = True


        Catch ex As Exception
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    '*********************************************************************************
    '*
    '*  I N C L U S A O  
    '*
    '*********************************************************************************
    Public Function Incluir() As Boolean
        ' 1: Nova; 2: Alterar

        Incluir = False
        Try

            ' Must run before the INSERT is built: it computes the next sequence codes into the
            ' fields bound below, and it uses and disposes gSQL and cmd itself, which are then
            ' replaced for the insert.
            MudaSequenciaGeralLocal(mGrupoEmpresa, mEmpresaGeral, mEmpresaLocal, mCodigoRemetente, mEmpresaGeralDestinatario, mCodigoDestinatario)
            gSQL = "INSERT INTO MovimentoMensagem ( [Grupo de Empresa], [Empresa Geral], [Empresa Local], [Codigo do Remetente], [Empresa Geral do Destinatario], "
            gSQL = gSQL & "[Codigo do Destinatario], [Codigo de Sequencia Geral], [Codigo de Sequencia Local], [Enviar Como], [Nome do Remetente], "
            gSQL = gSQL & "[Nome do Destinatario], [Email do Remetente], [Email do Destinatario], Assunto, Mensagem, "
            gSQL = gSQL & "[Tipo de Mensagem], [Criado Em], [IP Computador], [IP Internet], [Enviado Em], "
            gSQL = gSQL & "[Mensagem Lida], [Sincronizada com Servidor Em], Status ) VALUES ( "

            ' Twenty-three placeholders, one per column listed above, filled in the same order by
            ' the AdicionaParametro calls.
            gSQL = gSQL & "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ? )"

            ' A fresh command is created here because the one used while computing the sequence
            ' codes has already been disposed.
            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            AdicionaParametro(OleDbType.SmallInt, mGrupoEmpresa)
            AdicionaParametro(OleDbType.SmallInt, mEmpresaGeral)
            AdicionaParametro(OleDbType.SmallInt, mEmpresaLocal)
            AdicionaParametro(OleDbType.SmallInt, mCodigoRemetente)
            AdicionaParametro(OleDbType.SmallInt, mEmpresaGeralDestinatario)
            AdicionaParametro(OleDbType.SmallInt, mCodigoDestinatario)
            AdicionaParametro(OleDbType.Integer, mCodigoSequenciaGeral)
            AdicionaParametro(OleDbType.Integer, mCodigoSequenciaLocal)
            AdicionaParametro(OleDbType.SmallInt, mEnviarComo)
            AdicionaParametro(OleDbType.VarWChar, mNomeRemetente)
            AdicionaParametro(OleDbType.VarWChar, mNomeDestinatario)
            AdicionaParametro(OleDbType.VarWChar, mEmailRemetente)
            AdicionaParametro(OleDbType.VarWChar, mEmailDestinatario)
            AdicionaParametro(OleDbType.VarWChar, mAssunto)
            AdicionaParametro(OleDbType.LongVarWChar, mMensagem)
            AdicionaParametro(OleDbType.SmallInt, mTipoMensagem)
            AdicionaParametro(OleDbType.Date, mCriadoEm)
            AdicionaParametro(OleDbType.VarWChar, mIPComputador)
            AdicionaParametro(OleDbType.VarWChar, mIPInternet)
            AdicionaParametro(OleDbType.Date, mEnviadoEm)
            AdicionaParametro(OleDbType.Boolean, mMensagemLida)
            ' Only the date part of the sync time is stored, matching what Alterar writes for the
            ' same column.
            AdicionaParametro(OleDbType.Date, mSincronizadacomServidorEm.Date)
            AdicionaParametro(OleDbType.VarWChar, mStatus)

            ' A duplicate key or other database error lands in the Catch, leaving Incluir False.
            If cmd.ExecuteNonQuery() > 0 Then Incluir = True
        Catch ex As Exception
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    '*********************************************************************************
    '*
    '*  L O C A L I Z A   C O D I G O  
    '*
    '*********************************************************************************

    Public Function LocalizarCodigo(ByVal pGrupoEmpresa As Int16, ByVal pEmpresaGeral As Int16, ByVal pEmpresaLocal As Int16, ByVal pCodigoRemetente As Int16, ByVal pEmpresaGeralDestinatario As Int16, ByVal pCodigoDestinatario As Int16, ByVal pCodigoSequenciaGeral As Int32, ByVal pCodigoSequenciaLocal As Int32) As Boolean

        ' Returns True only when a row with the full eight-part key exists; the properties are
        ' then loaded from it.
        LocalizarCodigo = False

        ' gSQL here holds only the WHERE clause; PreparaSQL turns it into the complete SELECT,
        ' which Localizar then expects to begin with the word SELECT.
        gSQL = " WHERE [Grupo de Empresa] = " & pGrupoEmpresa
        gSQL = gSQL & "   AND [Empresa Geral] = " & pEmpresaGeral
        gSQL = gSQL & "   AND [Empresa Local] = " & pEmpresaLocal
        gSQL = gSQL & "   AND [Codigo do Remetente] = " & pCodigoRemetente
        gSQL = gSQL & "   AND [Empresa Geral do Destinatario] = " & pEmpresaGeralDestinatario
        gSQL = gSQL & "   AND [Codigo do Destinatario] = " & pCodigoDestinatario
        gSQL = gSQL & "   AND [Codigo de Sequencia Geral] = " & pCodigoSequenciaGeral
        gSQL = gSQL & "   AND [Codigo de Sequencia Local] = " & pCodigoSequenciaLocal
        ' An empty order string is passed, so no ORDER BY is added; Trim inside PreparaSQL removes
        ' the trailing space this leaves.
        gSQL = PreparaSQL(gSQL, "")
        ' Asks for one row, reads it, copies it into the properties and closes the reader and
        ' command, using Localizar's default options.
        If Localizar(1) Then
            LocalizarCodigo = True
        End If

    End Function

    '*********************************************************************************
    '*
    '*  M O N T A  D S 
    '*
    '*********************************************************************************
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        ' Created before the Try, so a failed Fill still leaves this DataSet unreturned: the
        ' function result stays Nothing on error.
        Dim dsTabela As New DataSet


        Try


            ' pSQL is run as given, so it can be any query, not only one on MovimentoMensagem; the
            ' adapter opens and closes gConn itself if it is not already open.
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            ' Rows land in a DataTable named MovimentoMensagem inside the DataSet, whatever table
            ' the query actually read.
            daTabela.Fill(dsTabela, "MovimentoMensagem")

            MontaDS = dsTabela

        Catch
            ' Only the error text is shown; the caller gets Nothing and must check for it.
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
        End Try

    End Function

    '*********************************************************************************
    '*
    '*  M U D A   S E Q U E N C I A   G E R A L   L O C A L  
    '*
    '*********************************************************************************

    Public Sub MudaSequenciaGeralLocal(ByVal pGrupoEmpresa As Int16, ByVal pEmpresaGeral As Int16, ByVal pEmpresaLocal As Int16, ByVal pCodigoRemetente As Int16, ByVal pEmpresaGeralDestinatario As Int16, ByVal pCodigoDestinatario As Int16)

        ' Defaults used when no earlier message exists for this sender, recipient and company
        ' combination.
        mCodigoSequenciaGeral = 1
        mCodigoSequenciaLocal = 1

        'Busca Sequencia geral no Servidor
        gSQL = ""
        gSQL = gSQL & "SELECT [Codigo de Sequencia Local], [Codigo de Sequencia Geral]"
        gSQL = gSQL & "  FROM MovimentoMensagem"
        gSQL = gSQL & " WHERE [Grupo de Empresa] = " & pGrupoEmpresa
        gSQL = gSQL & "   AND [Empresa Geral] = " & pEmpresaGeral
        gSQL = gSQL & "   AND [Empresa Local] = " & pEmpresaLocal
        gSQL = gSQL & "   AND [Codigo do Remetente] = " & pCodigoRemetente
        gSQL = gSQL & "   AND [Empresa Geral do Destinatario] = " & pEmpresaGeralDestinatario
        gSQL = gSQL & "   AND [Codigo do Destinatario] = " & pCodigoDestinatario
        ' Sorting by the local sequence descending, combined with the Top 1 Localizar adds, picks
        ' the row with the highest local sequence for this sender and recipient.
        gSQL = gSQL & " ORDER BY [Codigo de Sequencia Local] DESC"

        ' Reads one row but does not copy it into the properties and keeps the reader open, so the
        ' two columns can be read here before closing.
        If Localizar(1, True, False, False) Then
            ' Both codes come from that same row: if it has local 7 and general 12, the new
            ' message gets general 13 and local 8. The general code is not the highest in the
            ' table, only the one stored with the highest local code.
            mCodigoSequenciaGeral = drTabela("Codigo de Sequencia Geral") + 1
            mCodigoSequenciaLocal = drTabela("Codigo de Sequencia Local") + 1
        End If
        ' Closed here because Localizar was told not to; the check covers a failed query that
        ' never created a reader.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()


    End Sub

    '*********************************************************************************
    '*
    '*  A T R I B U I   V A L O R 
    '*
    '*********************************************************************************
    Private Sub AtribuiValor()

        ' Copies each column of the row the reader is on into the matching property; Localizar
        ' calls this only after a successful Read, and every column here must be non-NULL for its
        ' conversion to succeed.
        GrupoEmpresa = drTabela("Grupo de Empresa")
        EmpresaGeral = drTabela("Empresa Geral")
        EmpresaLocal = drTabela("Empresa Local")
        CodigoRemetente = drTabela("Codigo do Remetente")
        EmpresaGeralDestinatario = drTabela("Empresa Geral do Destinatario")
        CodigoDestinatario = drTabela("Codigo do Destinatario")
        CodigoSequenciaGeral = drTabela("Codigo de Sequencia Geral")
        CodigoSequenciaLocal = drTabela("Codigo de Sequencia Local")
        EnviarComo = drTabela("Enviar Como")
        NomeRemetente = drTabela("Nome do Remetente")
        NomeDestinatario = drTabela("Nome do Destinatario")
        EmailRemetente = drTabela("Email do Remetente")
        EmailDestinatario = drTabela("Email do Destinatario")
        Assunto = drTabela("Assunto")
        Mensagem = drTabela("Mensagem")
        TipoMensagem = drTabela("Tipo de Mensagem")
        CriadoEm = drTabela("Criado Em")
        IPComputador = drTabela("IP Computador")
        IPInternet = drTabela("IP Internet")
        EnviadoEm = drTabela("Enviado Em")
        MensagemLida = drTabela("Mensagem Lida")
        ' This is the only column checked for NULL, since Incluir and Alterar can store it while
        ' unsynchronised rows may lack it.
        If IsDBNull(drTabela("Sincronizada com Servidor Em")) Then
            ' The string is converted to a Date holding midnight, so a NULL column yields a
            ' time-only value instead of a failed conversion.
            SincronizadacomServidorEm = "00:00:00"
        Else
            SincronizadacomServidorEm = drTabela("Sincronizada com Servidor Em")
        End If
        Status = drTabela("Status")

    End Sub

    '*********************************************************************************
    '*
    '*  L O C A L I Z A  
    '*
    '*********************************************************************************
    Private Function Localizar(ByVal pQtdRegistro As Int16, Optional ByVal pLeRegistro As Boolean = True, Optional ByVal pAtribuiValor As Boolean = True, Optional ByVal pFecha As Boolean = True) As Boolean
        ' Length of gSQL, needed to cut the text after its first six characters.
        Dim tam As Int16

        Localizar = False

        ' Localizar reads and rewrites the shared gSQL, so callers must place their SELECT there
        ' just before calling it.
        tam = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Splices the row limit in after the first six characters, assuming gSQL starts with
            ' SELECT: "SELECT [Grupo..." becomes "SELECT Top 1 [Grupo...". A value of zero or less
            ' leaves the query unlimited.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, tam - 6)
        End If

        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' With pFecha False the reader stays open on gConn after return and the caller must
            ' close it before gConn runs another command.
            drTabela = cmd.ExecuteReader()

            ' When reading is requested, the result is True only if the query returned at least
            ' one row.
            If pLeRegistro Then
                If drTabela.Read Then ' Lê registro
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' Without reading, success only means the query ran; the result is True even when
                ' no rows matched.
                Localizar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Skipped when the caller wants to read from drTabela itself, as
            ' MudaSequenciaGeralLocal does, which then closes the reader and disposes cmd.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try


    End Function

    '*********************************************************************************
    '*
    '*  P R E P A R A   S Q L 
    '*
    '*********************************************************************************
    Private Sub AdicionaParametro(ByVal pTipo As OleDbType, ByVal pValor As Object)

        ' A Nothing value is sent as an empty string rather than as NULL, so an unset string
        ' property such as IPInternet is stored as "". Value types arrive boxed and are never
        ' Nothing, so this only affects strings.
        cmd.Parameters.Add(New OleDbParameter("?", pTipo)).Value = If(pValor, CObj(""))

    End Sub

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        ' Trim makes the result start exactly with SELECT, which the six-character split in
        ' Localizar relies on, and removes the trailing space when the order string is empty.
        PreparaSQL = Trim("SELECT [Grupo de Empresa], [Empresa Geral], [Empresa Local], [Codigo do Remetente], [Empresa Geral do Destinatario], [Codigo do Destinatario], [Codigo de Sequencia Geral], [Codigo de Sequencia Local], [Enviar Como], [Nome do Remetente], [Nome do Destinatario], [Email do Remetente], [Email do Destinatario], Assunto, Mensagem, [Tipo de Mensagem], [Criado Em], [IP Computador], [IP Internet], [Enviado Em], [Mensagem Lida], [Sincronizada com Servidor Em], Status FROM MovimentoMensagem " & pCondicao & " " & pTipoOrdem)

    End Function


End Class
