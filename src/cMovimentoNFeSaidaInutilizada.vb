Option Strict Off
Option Explicit On
Imports System.Data.OleDb
''' <summary>
''' Each instance holds one row of MovimentoNFeSaidaInutilizada in its private fields. The key is
''' Empresa, Data, Serie and Numero, which is the set of columns used in every WHERE clause that
''' targets a single row.
''' </summary>
Public Class cMovimentoNFeSaidaInutilizada

    'Estrutura da Tabela MovimentoNFeSaidaInutilizada
    Private mEmpresa As Short
    Private mData As Date
    Private mSerie As String
    Private mNumero As Integer
    Private mDataInutilizacao As Date
    Private mJustificativa As String
    Private mNumeroNFe As String
    Private mNumeroProtocolo As Long
    Private mEtapaConcluida As Short

    'Propriedades do controle do ADO
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared between Localizar and the navigation methods. When Localizar is called with pFecha
    ''' False, this reader and cmd stay open so that the caller can go on reading and must then
    ''' close them itself.
    ''' </summary>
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

    Public Property Serie() As String
        Get
            Serie = mSerie
        End Get
        Set(ByVal Value As String)
            mSerie = Value
        End Set
    End Property

    Public Property Numero() As Integer
        Get
            Numero = mNumero
        End Get
        Set(ByVal Value As Integer)
            mNumero = Value
        End Set
    End Property

    Public Property DataInutilizacao() As Date
        Get
            DataInutilizacao = mDataInutilizacao
        End Get
        Set(ByVal Value As Date)
            mDataInutilizacao = Value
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

    Public Property NumeroNFe() As String
        Get
            NumeroNFe = mNumeroNFe
        End Get
        Set(ByVal Value As String)
            mNumeroNFe = Value
        End Set
    End Property

    Public Property NumeroProtocolo() As Long
        Get
            NumeroProtocolo = mNumeroProtocolo
        End Get
        Set(ByVal Value As Long)
            mNumeroProtocolo = Value
        End Set
    End Property

    Public Property EtapaConcluida() As Short
        Get
            EtapaConcluida = mEtapaConcluida
        End Get
        Set(ByVal Value As Short)
            mEtapaConcluida = Value
        End Set
    End Property

    ''' <summary>
    ''' The SET list is built from the current field values, while the WHERE clause uses the
    ''' parameters. This lets the key columns themselves be changed: the parameters locate the old
    ''' row and the fields carry the new values.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
        'Altera um registro na tabela MovimentoNFeSaidaInutilizada
        Dim Ret As Boolean = False
        Try
            gSQL = "UPDATE MovimentoNFeSaidaInutilizada SET "
            ' Mode 2 of the sql helpers is called with the column prefix first and the value
            ' second. The calls append to gSQL in order, so the leading comma on every later
            ' column is what separates the assignments.
            sqlNumero(2, "Empresa = ", Me.mEmpresa.ToString)
            sqlData(2, ", Data = ", Me.mData.ToString)
            sqlTexto(2, ", Serie = ", Me.mSerie)
            sqlNumero(2, ", Numero = ", Me.mNumero.ToString)
            sqlData(2, ", [Data da Inutilizacao] = ", Me.mDataInutilizacao.ToString)
            sqlTexto(2, ", Justificativa = ", Me.mJustificativa)
            sqlTexto(2, ", [Numero da NFe] = ", Me.mNumeroNFe)
            sqlNumero(2, ", [Numero do Protocolo] = ", Me.mNumeroProtocolo.ToString)
            sqlNumero(2, ", [Etapa Concluida] = ", Me.mEtapaConcluida.ToString)
            gSQL = gSQL + " WHERE Empresa = " & pEmpresa
            gSQL = gSQL + " AND Data = " & PreparaData(pData)
            gSQL = gSQL + " AND Serie = " & PreparaTexto(pSerie)
            gSQL = gSQL + " AND Numero = " & pNumero
            cmd = New OleDbCommand(gSQL, gConn)
            ' Success means at least one row was affected. Zero rows (no row with that key) is
            ' logged as a failure and returns False.
            If cmd.ExecuteNonQuery > 0 Then
                Ret = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar" & " - Erro ao alterar registro.", "Err.Description", gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Alterar" & " - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' Runs on every path, including after an exception, so each call builds and releases
            ' its own command.
            cmd.Dispose()
        End Try
        Return Ret
    End Function

    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
        'Exclui um registro de MovimentoNFeSaidaInutilizada
        Dim Ret As Boolean = False
        Try
            ' Deletes by the full key. Because all four parts are compared, at most the rows
            ' matching that exact combination are removed.
            gSQL = "DELETE FROM MovimentoNFeSaidaInutilizada"
            gSQL = gSQL + " WHERE Empresa = " & pEmpresa
            gSQL = gSQL + " AND Data = " & PreparaData(pData)
            gSQL = gSQL + " AND Serie = " & PreparaTexto(pSerie)
            gSQL = gSQL + " AND Numero = " & pNumero
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Ret = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir" & " - Erro ao excluir registro.", "Err.Description", gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Excluir" & " - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
        Return Ret
    End Function

    Public Function Incluir() As Boolean
        'Inclui regitro na tabela MovimentoNFeSaidaInutilizada
        Dim Ret As Boolean = False
        Try
            gSQL = "INSERT INTO MovimentoNFeSaidaInutilizada ( Empresa, Data, Serie, Numero, [Data da Inutilizacao], "
            gSQL = gSQL & "Justificativa, [Numero da NFe], [Numero do Protocolo], [Etapa Concluida] ) VALUES ( "
            ' Mode 1 passes the value first and the separator second. The calls must stay in the
            ' same order as the column list above, and the last one supplies " )" to close the
            ' VALUES list.
            sqlNumero(1, Me.Empresa.ToString, ", ")
            sqlData(1, Me.Data.ToString, ", ")
            sqlTexto(1, Me.Serie, ", ")
            sqlNumero(1, Me.Numero.ToString, ", ")
            sqlData(1, Me.DataInutilizacao.ToString, ", ")
            sqlTexto(1, Me.Justificativa, ", ")
            sqlTexto(1, Me.NumeroNFe, ", ")
            sqlTexto(1, Me.NumeroProtocolo, ", ")
            sqlNumero(1, Me.EtapaConcluida.ToString, " )")
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Ret = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir" & " - Erro ao incluir registro.", "Err.Description", gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Incluir" & " - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Moves to the record just before the current one in Data, Serie, Numero order, using the
    ''' field values as the current position. If the current row is not found, or it is the first,
    ''' the method returns False and the fields are left as they were.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        'Localiza o registro ANTERIOR na tabela MovimentoNFeSaidaInutilizada
        Dim Ret As Boolean
        Dim xCondicao As String
        Dim xAchou As Boolean
        xAchou = False
        Ret = False
        xCondicao = " WHERE Empresa = " & mEmpresa
        ' Only rows up to the current date are fetched, in descending order, so the current row
        ' appears before the ones that precede it.
        xCondicao = xCondicao + " AND Data <= " & PreparaData(mData)
        gSQL = PreparaSQL(xCondicao, "ORDER BY Data DESC, Serie DESC, Numero DESC")
        ' Arguments 0, False, False, False mean no TOP clause and no row read, and the reader is
        ' left open for the loop below.
        If Me.Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If Not xAchou Then
                    ' The rows are skipped until the current one is matched. The next row read is
                    ' then the previous record. For example, with rows (D1,1,5) and (D1,1,6) and
                    ' current (D1,1,6), the descending scan reads 6 first, then loads 5.
                    If drTabela("Data") = mData And drTabela("Serie") = mSerie And drTabela("Numero") = mNumero Then
                        xAchou = True
                    End If
                Else
                    Ret = True
                    Call AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        ' Closes what Localizar left open. This is needed because Localizar did not close the
        ' reader or dispose the command in this mode.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
        Return Ret
    End Function

    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
        'Localiza um registro na tabela MovimentoNFeSaidaInutilizada
        Dim Ret As Boolean = False
        Dim xCondicao As String
        xCondicao = " WHERE Empresa = " & pEmpresa
        xCondicao = xCondicao + " AND Data = " & PreparaData(pData)
        xCondicao = xCondicao + " AND Serie = " & PreparaTexto(pSerie)
        xCondicao = xCondicao + " AND Numero = " & pNumero
        gSQL = PreparaSQL(xCondicao, "")
        ' Top 1, read, load into fields, and close. Returns True only when a row with the exact
        ' key exists.
        Ret = Localizar(1, True, True, True)
        Return Ret
    End Function

    Public Function LocalizarPrimeiro() As Boolean
        'Localiza o PRIMEIRO registro da tabela MovimentoNFeSaidaInutilizada
        Dim Ret As Boolean = False
        Dim xCondicao As String
        ' Filters by the mEmpresa field, unlike LocalizarUltimo, which takes it as a parameter.
        ' Empresa must therefore be set before calling.
        xCondicao = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(xCondicao, "ORDER BY Data ASC, Serie ASC, Numero ASC")
        Ret = Localizar(1, True, True, True)
        Return Ret
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior. It fetches rows on or after the current date in ascending
    ''' order, finds the current row, and loads the one after it. If the current row is not found or
    ''' it is the last, it returns False.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim Ret As Boolean
        Dim xCondicao As String
        Dim xAchou As Boolean
        xAchou = False
        Ret = False
        xCondicao = " WHERE Empresa = " & mEmpresa
        xCondicao = xCondicao + " AND Data >= " & PreparaData(mData)
        gSQL = PreparaSQL(xCondicao, "ORDER BY Data ASC, Serie ASC, Numero ASC")
        If Me.Localizar(0, False, False, False) Then
            Do While drTabela.Read
                If Not xAchou Then
                    If drTabela("Data") = mData And drTabela("Serie") = mSerie And drTabela("Numero") = mNumero Then
                        xAchou = True
                    End If
                Else
                    Ret = True
                    Call AtribuiValor()
                    Exit Do
                End If
            Loop
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
        Return Ret
    End Function

    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        'Localiza o ULTIMO registro na tabela MovimentoNFeSaidaInutilizada
        Dim Ret As Boolean = False
        Dim xCondicao As String
        xCondicao = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(xCondicao, "ORDER BY Data DESC, Serie DESC, Numero DESC")
        Ret = Localizar(1, True, True, True)
        Return Ret
    End Function

    ''' <summary>
    ''' Runs whatever SQL is passed and fills a table named MovimentoNFeSaidaInutilizada. On error
    ''' it logs and returns an empty DataSet, so callers see a failure the same way as a query with
    ''' no rows.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        'Monta o um DataSet com dados da tabela MovimentoNFeSaidaInutilizada
        Dim nDS As DataSet = New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(nDS, "MovimentoNFeSaidaInutilizada")
            Return nDS
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":MontaDS" & " - Erro não identificado.", Err.Description, pSQL)
            nDS = New DataSet
            Return nDS
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Copies the current reader row into the fields. It must only be called while drTabela is
    ''' positioned on a row.
    ''' </summary>
    Private Sub AtribuiValor()
        'Carrega os campos de MovimentoNFeSaidaInutilizada nas propriedades da classe
        Dim xLocal As Short
        Try
            ' xLocal records which column was being read and is logged if an exception occurs.
            ' Fields assigned before the failure keep their new values, and the later ones keep
            ' their old values.
            xLocal = 1
            Me.Empresa = drTabela("Empresa")
            xLocal = 2
            Me.Data = drTabela("Data")
            xLocal = 3
            Me.Serie = drTabela("Serie")
            xLocal = 4
            Me.Numero = drTabela("Numero")
            xLocal = 5
            If IsDBNull(drTabela("Data da Inutilizacao")) Then
                ' A NULL date becomes a time-only value, which VB places on the minimum date at
                ' midnight, instead of failing the assignment.
                Me.DataInutilizacao = CDate("00:00:00")
            Else
                Me.DataInutilizacao = drTabela("Data da Inutilizacao")
            End If
            xLocal = 6
            ' ToString turns a DBNull into an empty string, so NULL text columns never raise here.
            Me.Justificativa = drTabela("Justificativa").ToString
            xLocal = 7
            Me.NumeroNFe = drTabela("Numero da NFe").ToString
            xLocal = 8
            ' Assigned without a NULL check, so a NULL here raises an exception. The exception is
            ' logged with xLocal 8, and the last two fields remain unchanged.
            Me.NumeroProtocolo = drTabela("Numero do Protocolo")
            xLocal = 9
            Me.EtapaConcluida = drTabela("Etapa Concluida")
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":AtribuiValor" & " - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
        End Try
    End Sub

    ''' <summary>
    ''' Shared query runner for the Localizar methods. pQtdRegistro adds a TOP clause when above
    ''' zero, pLeRegistro reads the first row, pAtribuiValor loads that row into the fields, and
    ''' pFecha closes the reader and command afterwards.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        'Localiza um ou mais registros de acordo com a Cláusula WHERE passada como parâmetro
        Dim Ret As Boolean = False
        Dim xLen As Short
        xLen = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Inserts TOP right after the first six characters, which assumes gSQL starts with
            ' SELECT as PreparaSQL builds it. For example, "SELECT Empresa, ..." with a value of 1
            ' becomes "SELECT Top 1 Empresa, ...".
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, xLen - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                If drTabela.Read Then
                    Ret = True
                    If pAtribuiValor Then
                        Call AtribuiValor()
                    End If
                End If
            Else
                ' Without reading, success only means the query executed. The caller decides what
                ' to do with the open reader.
                Ret = True
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Localizar" & " - Erro não identificado.", Err.Description, gSQL)
        Finally
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
        Return Ret
    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        'Monta a Cláusula SELECT para retornar dados da tabela MovimentoNFeSaidaInutilizada
        Dim sSQL As String
        sSQL = "SELECT Empresa, Data, Serie, Numero, [Data da Inutilizacao], Justificativa, [Numero da NFe], [Numero do Protocolo], [Etapa Concluida] FROM MovimentoNFeSaidaInutilizada " & pCondicao & " " & pTipoOrdem
        ' Trim removes the trailing space left when pTipoOrdem is empty, as in LocalizarCodigo.
        PreparaSQL = Trim(sSQL)
    End Function
End Class
