Imports System.data
Imports System.data.OleDb
Imports System.Array
Imports System.Math


''' <summary>
''' Stores and queries rows of the SolicitacaoFuncaoAutomacao table through the OleDb connection
''' held in the shared gConn, one row per request keyed by NSU. Most database methods write their
''' statement into the shared gSQL string. They then either run it directly or pass it to the
''' private Localizar, which cuts the select down to its first row and, for LocalizarNSU, copies
''' that row into the properties through AtribuiValor. The command and the reader are kept in
''' instance fields, so a caller that asks Localizar to leave the reader open must read from it and
''' close it itself. Failures are logged with CriaLogRN and reported as False, an empty string or an
''' empty DataSet, except in ProximoRegistro, which rethrows.
''' </summary>
Public Class cSolicitacaoFuncaoAutomacao

    ''' <summary>
    ''' Key of the row. Incluir replaces it with the value from ProximoRegistro, and Alterar writes
    ''' it back into the NSU column.
    ''' </summary>
    Private mNSU As Integer
    Private mNumeroControleSolicitacao As Integer
    ''' <summary>
    ''' When the column is null, AtribuiValor fills this and the other date and time fields with the
    ''' value converted from "00:00:00". After LocalizarNSU, that midnight value is what stands for
    ''' an unset time.
    ''' </summary>
    Private mDataSolicitacao As DateTime
    Private mHoraSolicitacao As DateTime
    Private mTipoOperacao As String
    Private mCodigoEmpresa As Integer
    Private mIPComputadorAC As String
    Private mIPInternetAC As String
    Private mSegurancaEstabelecimento As String
    Private mCodigoUsuario As Integer
    Private mVersaoAC As String
    Private mVersaoHost As String
    Private mTexto As String
    Private mHoraAnalise As DateTime
    Private mHoraAprovacao As DateTime
    Private mHoraCancelamentoHost As DateTime
    Private mHoraConfirmacaoAC As DateTime
    Private mHoraCancelamentoAC As DateTime
    Private mMensagem As String

    ''' <summary>
    ''' Used only by MontaDS and built again on each call.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Reader left by Localizar. After a call with pFecha False it stays open until the caller
    ''' closes it, as BuscaMensagem and ProximoRegistro do.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Shared by every method and replaced on each call. The Finally blocks dispose whichever
    ''' command is current at that moment.
    ''' </summary>
    Private cmd As OleDbCommand

    Public Property NSU() As Integer
        Get
            NSU = mNSU
        End Get
        Set(ByVal Value As Integer)
            mNSU = Value
        End Set
    End Property

    Public Property NumeroControleSolicitacao() As Integer
        Get
            NumeroControleSolicitacao = mNumeroControleSolicitacao
        End Get
        Set(ByVal Value As Integer)
            mNumeroControleSolicitacao = Value
        End Set
    End Property

    Public Property DataSolicitacao() As DateTime
        Get
            DataSolicitacao = mDataSolicitacao
        End Get
        Set(ByVal Value As DateTime)
            mDataSolicitacao = Value
        End Set
    End Property

    Public Property HoraSolicitacao() As DateTime
        Get
            HoraSolicitacao = mHoraSolicitacao
        End Get
        Set(ByVal Value As DateTime)
            mHoraSolicitacao = Value
        End Set
    End Property

    Public Property TipoOperacao() As String
        Get
            TipoOperacao = mTipoOperacao
        End Get
        Set(ByVal Value As String)
            mTipoOperacao = Value
        End Set
    End Property

    Public Property CodigoEmpresa() As Integer
        Get
            CodigoEmpresa = mCodigoEmpresa
        End Get
        Set(ByVal Value As Integer)
            mCodigoEmpresa = Value
        End Set
    End Property

    Public Property IPComputadorAC() As String
        Get
            IPComputadorAC = mIPComputadorAC
        End Get
        Set(ByVal Value As String)
            mIPComputadorAC = Value
        End Set
    End Property

    Public Property IPInternetAC() As String
        Get
            IPInternetAC = mIPInternetAC
        End Get
        Set(ByVal Value As String)
            mIPInternetAC = Value
        End Set
    End Property

    Public Property SegurancaEstabelecimento() As String
        Get
            SegurancaEstabelecimento = mSegurancaEstabelecimento
        End Get
        Set(ByVal Value As String)
            mSegurancaEstabelecimento = Value
        End Set
    End Property

    Public Property CodigoUsuario() As Integer
        Get
            CodigoUsuario = mCodigoUsuario
        End Get
        Set(ByVal Value As Integer)
            mCodigoUsuario = Value
        End Set
    End Property

    Public Property VersaoAC() As String
        Get
            VersaoAC = mVersaoAC
        End Get
        Set(ByVal Value As String)
            mVersaoAC = Value
        End Set
    End Property

    Public Property VersaoHost() As String
        Get
            VersaoHost = mVersaoHost
        End Get
        Set(ByVal Value As String)
            mVersaoHost = Value
        End Set
    End Property

    Public Property Texto() As String
        Get
            Texto = mTexto
        End Get
        Set(ByVal Value As String)
            mTexto = Value
        End Set
    End Property

    Public Property HoraAnalise() As DateTime
        Get
            HoraAnalise = mHoraAnalise
        End Get
        Set(ByVal Value As DateTime)
            mHoraAnalise = Value
        End Set
    End Property

    Public Property HoraAprovacao() As DateTime
        Get
            HoraAprovacao = mHoraAprovacao
        End Get
        Set(ByVal Value As DateTime)
            mHoraAprovacao = Value
        End Set
    End Property

    Public Property HoraCancelamentoHost() As DateTime
        Get
            HoraCancelamentoHost = mHoraCancelamentoHost
        End Get
        Set(ByVal Value As DateTime)
            mHoraCancelamentoHost = Value
        End Set
    End Property

    Public Property HoraConfirmacaoAC() As DateTime
        Get
            HoraConfirmacaoAC = mHoraConfirmacaoAC
        End Get
        Set(ByVal Value As DateTime)
            mHoraConfirmacaoAC = Value
        End Set
    End Property

    Public Property HoraCancelamentoAC() As DateTime
        Get
            HoraCancelamentoAC = mHoraCancelamentoAC
        End Get
        Set(ByVal Value As DateTime)
            mHoraCancelamentoAC = Value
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

    ''' <summary>
    ''' Overwrites every column of the row whose NSU equals pNSU with the current property values,
    ''' and returns True when at least one row changed.
    ''' </summary>
    Public Function Alterar(ByVal pNSU As Integer) As Boolean

        ' This False stays in place when no row matches or when an exception occurs. Exit Function
        ' inside Catch still runs the Finally block.
        Alterar = False

        Try

            ' The mode-2 calls receive the column text before the value. Every fragment after the
            ' first starts with a comma, so the first column in the list must stay comma-free if
            ' the order is changed.
            gSQL = "UPDATE SolicitacaoFuncaoAutomacao SET "
            sqlNumero(2, "NSU = ", mNSU.ToString)
            sqlNumero(2, ", [Numero de Controle de Solicitacao] = ", mNumeroControleSolicitacao.ToString)
            sqlData(2, ", [Data da Solicitacao] = ", mDataSolicitacao.ToString)
            sqlHora(2, ", [Hora da Solicitacao] = ", mHoraSolicitacao.ToString)
            sqlTexto(2, ", [Tipo de Operacao] = ", mTipoOperacao)
            sqlNumero(2, ", [Codigo da Empresa] = ", mCodigoEmpresa.ToString)
            sqlTexto(2, ", [IP Computador AC] = ", mIPComputadorAC)
            sqlTexto(2, ", [IP Internet AC] = ", mIPInternetAC)
            sqlTexto(2, ", [Seguranca do Estabelecimento] = ", mSegurancaEstabelecimento)
            sqlNumero(2, ", [Codigo do Usuario] = ", mCodigoUsuario.ToString)
            sqlTexto(2, ", [Versao AC] = ", mVersaoAC)
            sqlTexto(2, ", [Versao Host] = ", mVersaoHost)
            sqlTexto(2, ", Texto = ", mTexto)
            sqlHora(2, ", [Hora da Analise] = ", mHoraAnalise.ToString)
            sqlHora(2, ", [Hora da Aprovacao] = ", mHoraAprovacao.ToString)
            sqlHora(2, ", [Hora Cancelamento Host] = ", mHoraCancelamentoHost.ToString)
            sqlHora(2, ", [Hora da Confirmacao AC] = ", mHoraConfirmacaoAC.ToString)
            sqlHora(2, ", [Hora do Cancelamento AC] = ", mHoraCancelamentoAC.ToString)
            sqlTexto(2, ", Mensagem = ", mMensagem)
            ' The row is chosen by pNSU, while the NSU column takes mNSU. For example, pNSU 7 with
            ' mNSU 9 renumbers row 7 as 9.
            gSQL = gSQL + " WHERE NSU = " & pNSU

            cmd = New OleDbCommand(gSQL, gConn)

            ' Zero affected rows means no row has this NSU. That case is logged and returns False
            ' instead of raising.
            If cmd.ExecuteNonQuery > 0 Then

                Alterar = True

            Else

                CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", Err.Description, gSQL)

            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the Mensagem column of the row with this NSU, or "" when no row matches.
    ''' </summary>
    Public Function BuscaMensagem(ByVal pNSU As Integer) As String

        BuscaMensagem = ""

        gSQL = "SELECT Mensagem"
        gSQL += "  FROM SolicitacaoFuncaoAutomacao"
        gSQL = gSQL + " WHERE NSU = " & pNSU

        ' pFecha is False so that the reader is still open for the read below. The reader and the
        ' command are therefore closed here by hand.
        If Localizar(1, True, False, False) Then

            BuscaMensagem = drTabela("Mensagem")

        End If

        ' The reader can be Nothing when ExecuteReader failed inside Localizar.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Stamps the analysis time and host version once per row. It returns True only for the call
    ''' that fills a still-null time.
    ''' </summary>
    Public Function DefineHoraAnalise(ByVal pNSU As Integer, ByVal pHoraAnalise As DateTime, ByVal pVersaoHost As String) As Boolean

        DefineHoraAnalise = False

        Try

            gSQL = "UPDATE SolicitacaoFuncaoAutomacao SET "
            sqlHora(2, "[Hora da Analise] = ", pHoraAnalise.ToString)
            sqlTexto(2, ", [Versao Host] = ", pVersaoHost)
            gSQL = gSQL + " WHERE NSU = " & pNSU
            ' Because of this guard, a second call matches no row. It returns False and logs the
            ' attempt, and the first stamp is kept.
            gSQL += "   AND [Hora da Analise] IS NULL"

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then

                DefineHoraAnalise = True

            Else

                CriaLogRN(Me.GetType.Name & ":DefineHoraAnalise - Não foi possível alterar.", Err.Description, gSQL)

            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":DefineHoraAnalise - Erro inesperado", Err.Description, gSQL)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Stamps the approval time and host version once per row. A repeated call finds the time
    ''' already set, returns False and logs.
    ''' </summary>
    Public Function DefineHoraAprovacao(ByVal pNSU As Integer, ByVal pHoraAprovacao As DateTime, ByVal pVersaoHost As String) As Boolean

        DefineHoraAprovacao = False

        Try

            gSQL = "UPDATE SolicitacaoFuncaoAutomacao SET "
            sqlHora(2, "[Hora da Aprovacao] = ", pHoraAprovacao.ToString)
            sqlTexto(2, ", [Versao Host] = ", pVersaoHost)
            gSQL = gSQL + " WHERE NSU = " & pNSU
            gSQL += "   AND [Hora da Aprovacao] IS NULL"

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then

                DefineHoraAprovacao = True

            Else

                CriaLogRN(Me.GetType.Name & ":DefineHoraAprovacao - Não foi possível alterar.", Err.Description, gSQL)

            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":DefineHoraAprovacao - Erro inesperado", Err.Description, gSQL)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Unlike the other time stamps, this one has no IS NULL guard. Each call overwrites the time
    ''' and returns True whenever the row exists.
    ''' </summary>
    Public Function DefineHoraCancelamentoAC(ByVal pNSU As Integer, ByVal pHoraCancelamentoAC As DateTime) As Boolean

        DefineHoraCancelamentoAC = False

        Try

            gSQL = "UPDATE SolicitacaoFuncaoAutomacao SET "
            sqlHora(2, "[Hora do Cancelamento AC] = ", pHoraCancelamentoAC.ToString)
            gSQL = gSQL + " WHERE NSU = " & pNSU

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then

                DefineHoraCancelamentoAC = True

            Else

                CriaLogRN(Me.GetType.Name & ":DefineHoraCancelamentoAC - Não foi possível alterar.", Err.Description, gSQL)

            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":DefineHoraCancelamentoAC - Erro inesperado", Err.Description, gSQL)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Stamps the host cancellation time and host version only while that time is still null.
    ''' Otherwise it returns False and logs.
    ''' </summary>
    Public Function DefineHoraCancelamentoHost(ByVal pNSU As Integer, ByVal pHoraCancelamentoHost As DateTime, ByVal pVersaoHost As String) As Boolean

        DefineHoraCancelamentoHost = False

        Try

            gSQL = "UPDATE SolicitacaoFuncaoAutomacao SET "
            sqlHora(2, "[Hora Cancelamento Host] = ", pHoraCancelamentoHost.ToString)
            sqlTexto(2, ", [Versao Host] = ", pVersaoHost)
            gSQL = gSQL + " WHERE NSU = " & pNSU
            gSQL += "   AND [Hora Cancelamento Host] IS NULL"

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then

                DefineHoraCancelamentoHost = True

            Else

                CriaLogRN(Me.GetType.Name & ":DefineHoraCancelamentoHost - Não foi possível alterar.", Err.Description, gSQL)

            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":DefineHoraCancelamentoHost - Erro inesperado", Err.Description, gSQL)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Stamps the confirmation time only while it is null, so only the first confirmation per row
    ''' returns True.
    ''' </summary>
    Public Function DefineHoraConfirmacaoAC(ByVal pNSU As Integer, ByVal pHoraConfirmacaoAC As DateTime) As Boolean

        DefineHoraConfirmacaoAC = False

        Try

            gSQL = "UPDATE SolicitacaoFuncaoAutomacao SET "
            sqlHora(2, "[Hora da Confirmacao AC] = ", pHoraConfirmacaoAC.ToString)
            gSQL = gSQL + " WHERE NSU = " & pNSU
            gSQL += "   AND [Hora da Confirmacao AC] IS NULL"

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then

                DefineHoraConfirmacaoAC = True

            Else

                CriaLogRN(Me.GetType.Name & ":DefineHoraConfirmacaoAC - Não foi possível alterar.", Err.Description, gSQL)

            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":DefineHoraConfirmacaoAC - Erro inesperado", Err.Description, gSQL)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Overwrites Mensagem with no condition. It returns False only when no row has this NSU.
    ''' </summary>
    Public Function DefineMensagem(ByVal pNSU As Integer, ByVal pMensagem As String) As Boolean

        DefineMensagem = False

        Try

            gSQL = "UPDATE SolicitacaoFuncaoAutomacao SET "
            sqlTexto(2, "Mensagem = ", pMensagem)
            gSQL = gSQL + " WHERE NSU = " & pNSU

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then

                DefineMensagem = True

            Else

                CriaLogRN(Me.GetType.Name & ":DefineMensagem - Não foi possível alterar.", Err.Description, gSQL)

            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":DefineMensagem - Erro inesperado", Err.Description, gSQL)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the row with this NSU. A missing row gives zero affected rows and so returns False
    ''' with a log entry.
    ''' </summary>
    Public Function Excluir(ByVal pNSU As Integer) As Boolean

        Excluir = False

        Try

            gSQL = "DELETE FROM SolicitacaoFuncaoAutomacao"
            gSQL = gSQL + " WHERE NSU = " & pNSU

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then

                Excluir = True

            Else

                CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", Err.Description, gSQL)

            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row under a freshly computed NSU.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try

            ' This must run before gSQL is built, because ProximoRegistro overwrites gSQL and cmd.
            ' With the table's highest NSU at 41, the row is inserted as 42, and this object's NSU
            ' becomes 42 for later Alterar or Define calls.
            mNSU = ProximoRegistro()

            ' The column list must match the value calls below one for one and in the same order.
            gSQL = "INSERT INTO SolicitacaoFuncaoAutomacao ( NSU, [Numero de Controle de Solicitacao], [Data da Solicitacao], [Hora da Solicitacao], [Tipo de Operacao], "
            gSQL += "[Codigo da Empresa], [IP Computador AC], [IP Internet AC], [Seguranca do Estabelecimento], [Codigo do Usuario], "
            gSQL += "[Versao AC], [Versao Host], Texto, [Hora da Analise], [Hora da Aprovacao], "
            gSQL += "[Hora Cancelamento Host], [Hora da Confirmacao AC], [Hora do Cancelamento AC], Mensagem ) VALUES ( "
            ' The mode-1 calls receive the value first and the separator second. The last call
            ' closes the list with " )".
            sqlNumero(1, NSU.ToString, ", ")
            sqlNumero(1, NumeroControleSolicitacao.ToString, ", ")
            sqlData(1, DataSolicitacao.ToString, ", ")
            sqlHora(1, HoraSolicitacao.ToString, ", ")
            sqlTexto(1, TipoOperacao, ", ")
            sqlNumero(1, CodigoEmpresa.ToString, ", ")
            sqlTexto(1, IPComputadorAC, ", ")
            sqlTexto(1, IPInternetAC, ", ")
            sqlTexto(1, SegurancaEstabelecimento, ", ")
            sqlNumero(1, CodigoUsuario.ToString, ", ")
            sqlTexto(1, VersaoAC, ", ")
            sqlTexto(1, VersaoHost, ", ")
            sqlTexto(1, Texto, ", ")
            sqlHora(1, HoraAnalise.ToString, ", ")
            sqlHora(1, HoraAprovacao.ToString, ", ")
            sqlHora(1, HoraCancelamentoHost.ToString, ", ")
            sqlHora(1, HoraConfirmacaoAC.ToString, ", ")
            sqlHora(1, HoraCancelamentoAC.ToString, ", ")
            sqlTexto(1, Mensagem, " )")

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then

                Incluir = True

            Else

                CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "Err.Description", gSQL)

            End If

        Catch
            ' An error rethrown by ProximoRegistro also ends here, so nothing is inserted.
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns True when at least one open request exists. An open request has neither side's
    ''' cancellation time nor a confirmation time, and is still missing its analysis time or its
    ''' approval time. For example, a row with analysis set and approval null qualifies. Only NSU is
    ''' selected and nothing is copied into the properties, so the result only says whether such a
    ''' row exists.
    ''' </summary>
    Public Function LocalizarAnalise() As Boolean

        LocalizarAnalise = False

        gSQL = "SELECT NSU"
        gSQL += "  FROM SolicitacaoFuncaoAutomacao"
        gSQL += " WHERE [Hora do Cancelamento AC] IS NULL"
        gSQL += "   AND [Hora da Confirmacao AC] IS NULL"
        gSQL += "   AND [Hora Cancelamento Host] IS NULL"
        gSQL += "   AND ([Hora da Analise] IS NULL"
        gSQL += "    OR [Hora da Aprovacao] IS NULL)"
        gSQL += " ORDER BY NSU ASC"

        LocalizarAnalise = Localizar(1, True, False, True)

    End Function

    ''' <summary>
    ''' Uses the same filter as LocalizarAnalise, but sorts by request date and then time rather
    ''' than by NSU. The result is still only whether a matching row exists.
    ''' </summary>
    Public Function LocalizarAnaliseEOuAprovacao() As Boolean

        LocalizarAnaliseEOuAprovacao = False

        gSQL = "SELECT NSU"
        gSQL += "  FROM SolicitacaoFuncaoAutomacao"
        gSQL += " WHERE [Hora do Cancelamento AC] IS NULL"
        gSQL += "   AND [Hora da Confirmacao AC] IS NULL"
        gSQL += "   AND [Hora Cancelamento Host] IS NULL"
        gSQL += "   AND ([Hora da Analise] IS NULL"
        gSQL += "    OR [Hora da Aprovacao] IS NULL)"
        gSQL += " ORDER BY [Data da Solicitacao] ASC, [Hora da Solicitacao] ASC"

        LocalizarAnaliseEOuAprovacao = Localizar(1, True, False, True)

    End Function

    ''' <summary>
    ''' Loads every column of the row with this NSU into the properties. When no row matches, it
    ''' returns False and the properties keep their earlier values.
    ''' </summary>
    Public Function LocalizarNSU(ByVal pNSU As Integer) As Boolean

        LocalizarNSU = False

        Dim sCondicao As String = " WHERE NSU = " & pNSU
        ' With pNSU 5, this produces the full column select followed by " WHERE NSU = 5".
        ' Localizar then turns it into "SELECT Top 1 NSU, ...".
        gSQL = PreparaSQL(sCondicao, "")

        LocalizarNSU = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Runs the caller's SQL unchanged, with no Top inserted and gSQL untouched. The rows go into a
    ''' DataTable named after this table.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        MontaDS = New DataSet

        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)

            daTabela.Fill(MontaDS, "SolicitacaoFuncaoAutomacao")

            Exit Function

        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
            ' A new DataSet replaces the one Fill may have partly filled before failing.
            MontaDS = New DataSet
            Exit Function
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Next key is the highest NSU plus one, or 1 when the table is empty. For example, a highest
    ''' NSU of 41 gives 42.
    ''' </summary>
    Public Function ProximoRegistro() As Integer

        ProximoRegistro = 1

        Try

            gSQL = "SELECT NSU"
            gSQL += "  FROM SolicitacaoFuncaoAutomacao"
            gSQL += " ORDER BY NSU DESC"

            ' Localizar adds Top 1, so the descending order yields only the maximum. pFecha False
            ' leaves the reader open for the read below.
            If Localizar(1, True, False, False) Then

                ProximoRegistro = drTabela("NSU") + 1

            End If

            ' Closed here because Localizar was asked not to close them.
            drTabela.Close()
            cmd.Dispose()

        Catch Except As Exception

            CriaLogRN(Me.GetType.Name & ":ProximoRegistro - Erro inesperado", Err.Description, gSQL)
            ' Rethrown so that Incluir's Catch stops the insert instead of using the default 1.
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the row exists and its approval time is set. A missing row and a null
    ''' time both give False.
    ''' </summary>
    Public Function VerificaSeEstaAprovado(ByVal pNSU As Integer) As Boolean

        VerificaSeEstaAprovado = False

        gSQL = "SELECT NSU"
        gSQL += "  FROM SolicitacaoFuncaoAutomacao"
        gSQL = gSQL + " WHERE NSU = " & pNSU
        gSQL += "   AND NOT [Hora da Aprovacao] IS NULL"

        VerificaSeEstaAprovado = Localizar(1, True, False, True)

    End Function

    ''' <summary>
    ''' Returns True only when the row exists and its analysis time is set.
    ''' </summary>
    Public Function VerificaSeEstaEmAnalise(ByVal pNSU As Integer) As Boolean

        VerificaSeEstaEmAnalise = False

        gSQL = "SELECT NSU"
        gSQL += "  FROM SolicitacaoFuncaoAutomacao"
        gSQL = gSQL + " WHERE NSU = " & pNSU
        gSQL += "   AND NOT [Hora da Analise] IS NULL"

        VerificaSeEstaEmAnalise = Localizar(1, True, False, True)

    End Function

    ''' <summary>
    ''' Returns True only when the row exists and its host cancellation time is set.
    ''' </summary>
    Public Function VerificaSeEstaCanceladoHost(ByVal pNSU As Integer) As Boolean

        VerificaSeEstaCanceladoHost = False

        gSQL = "SELECT NSU"
        gSQL += "  FROM SolicitacaoFuncaoAutomacao"
        gSQL = gSQL + " WHERE NSU = " & pNSU
        gSQL += "   AND NOT [Hora Cancelamento Host] IS NULL"

        VerificaSeEstaCanceladoHost = Localizar(1, True, False, True)

    End Function

    ''' <summary>
    ''' Copies the current reader row into the properties. Localizar calls it only after Read has
    ''' succeeded.
    ''' </summary>
    Private Sub AtribuiValor()

        ' Records the step reached, so the log shows which column failed. For example, "xLocal=13"
        ' points to Texto.
        Dim xLocal As Int16

        Try

            xLocal = 1
            NSU = drTabela("NSU")
            xLocal = 2
            NumeroControleSolicitacao = drTabela("Numero de Controle de Solicitacao")
            xLocal = 3
            ' A null date or time is replaced with the midnight value converted from "00:00:00",
            ' because a DateTime property cannot hold DBNull.
            If IsDBNull(drTabela("Data da Solicitacao")) Then
                DataSolicitacao = "00:00:00"
            Else
                DataSolicitacao = drTabela("Data da Solicitacao")
            End If
            xLocal = 4
            If IsDBNull(drTabela("Hora da Solicitacao")) Then
                HoraSolicitacao = "00:00:00"
            Else
                HoraSolicitacao = drTabela("Hora da Solicitacao")
            End If
            xLocal = 5
            ' Text and number columns are read without a DBNull check. A null here raises, jumps
            ' to the Catch block, and leaves the remaining properties with their earlier values.
            TipoOperacao = drTabela("Tipo de Operacao")
            xLocal = 6
            CodigoEmpresa = drTabela("Codigo da Empresa")
            xLocal = 7
            IPComputadorAC = drTabela("IP Computador AC")
            xLocal = 8
            IPInternetAC = drTabela("IP Internet AC")
            xLocal = 9
            SegurancaEstabelecimento = drTabela("Seguranca do Estabelecimento")
            xLocal = 10
            CodigoUsuario = drTabela("Codigo do Usuario")
            xLocal = 11
            VersaoAC = drTabela("Versao AC")
            xLocal = 12
            VersaoHost = drTabela("Versao Host")
            xLocal = 13
            Texto = drTabela("Texto")
            xLocal = 14
            If IsDBNull(drTabela("Hora da Analise")) Then
                HoraAnalise = "00:00:00"
            Else
                HoraAnalise = drTabela("Hora da Analise")
            End If
            xLocal = 15
            If IsDBNull(drTabela("Hora da Aprovacao")) Then
                HoraAprovacao = "00:00:00"
            Else
                HoraAprovacao = drTabela("Hora da Aprovacao")
            End If
            xLocal = 16
            If IsDBNull(drTabela("Hora Cancelamento Host")) Then
                HoraCancelamentoHost = "00:00:00"
            Else
                HoraCancelamentoHost = drTabela("Hora Cancelamento Host")
            End If
            xLocal = 17
            If IsDBNull(drTabela("Hora da Confirmacao AC")) Then
                HoraConfirmacaoAC = "00:00:00"
            Else
                HoraConfirmacaoAC = drTabela("Hora da Confirmacao AC")
            End If
            xLocal = 18
            If IsDBNull(drTabela("Hora do Cancelamento AC")) Then
                HoraCancelamentoAC = "00:00:00"
            Else
                HoraCancelamentoAC = drTabela("Hora do Cancelamento AC")
            End If
            xLocal = 19
            Mensagem = drTabela("Mensagem")

        Catch Except As Exception

            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)

        End Try

    End Sub

    ''' <summary>
    ''' pQtdRegistro limits the rows through Top, pLeRegistro reads the first row, pAtribuiValor
    ''' loads it into the properties, and pFecha closes the reader and command afterwards. It
    ''' returns True when a row was read, or when reading was not asked for.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Localizar = False

        ' The length is taken before the rewrite, and the Mid below uses it to copy the rest of
        ' the statement.
        Dim mLen As Short = Len(gSQL)

        If pQtdRegistro > 0 Then

            ' Assumes gSQL starts with the six letters SELECT. For example, "SELECT NSU  FROM ..."
            ' becomes "SELECT Top 1 NSU  FROM ...".
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, mLen - 6)

        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)

            drTabela = cmd.ExecuteReader()

            ' When no read is asked for, True means only that the query ran without an exception.
            If pLeRegistro Then
                If drTabela.Read() Then

                    Localizar = True

                    If pAtribuiValor Then
                        AtribuiValor()
                    End If

                End If
            Else

                Localizar = True
            End If

        Catch
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
            Exit Function
        Finally
            ' With pFecha False, the reader and command stay open, and the caller becomes
            ' responsible for closing them.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds a select of every column. The result starts with SELECT, so Localizar can insert Top
    ''' into it. Trim removes the trailing space left when pTipoOrdem is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT NSU, " &
                "[Numero de Controle de Solicitacao], " &
                "[Data da Solicitacao], " &
                "[Hora da Solicitacao], " &
                "[Tipo de Operacao], " &
                "[Codigo da Empresa], " &
                "[IP Computador AC], " &
                "[IP Internet AC], " &
                "[Seguranca do Estabelecimento], " &
                "[Codigo do Usuario], " &
                "[Versao AC], " &
                "[Versao Host], " &
                "Texto, " &
                "[Hora da Analise], " &
                "[Hora da Aprovacao], " &
                "[Hora Cancelamento Host], " &
                "[Hora da Confirmacao AC], " &
                "[Hora do Cancelamento AC], " &
                "Mensagem " &
                "FROM SolicitacaoFuncaoAutomacao " &
                pCondicao &
                " " & pTipoOrdem)

    End Function

End Class
