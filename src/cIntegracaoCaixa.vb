' Keeps one row of the Integracao_Caixa table, keyed by company and integration name, in memory
' and moves it to and from the database through the shared connection gConn. The properties hold
' the current row. The Localizar methods build a SELECT, cut it to one row and copy the fields
' into that state, so next and previous browsing works from the current name. Incluir, Alterar and
' Excluir write from that state or by key. IncluiDeOutraEmpresa walks one company's rows in name
' order and re-inserts each under another company. Errors are shown in a message box, and the
' method returns False.
Option Explicit On 
Option Strict On

Imports CadastroDLL.FuncoesDiversas
Imports System.Data.Oledb
Imports System.Windows.Forms

Public Class cIntegracaoCaixa
    Private mEmpresa As Short
    Private mNomeIntegracao As String
    Private mContaDebito As String
    Private mContaCredito As String
    Private mHistoricoPadrao As Short
    '
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' The reader and command are shared. AtualizaRecordset opens them, and Localizar copies the
    ''' row and then closes them. IncluiDeOutraEmpresa also reuses drTabela.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
    '
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(Value As Short)
            mEmpresa = Value
        End Set
    End Property
    '
    Public Property NomeIntegracao() As String
        Get
            NomeIntegracao = mNomeIntegracao
        End Get
        Set(Value As String)
            mNomeIntegracao = Value
        End Set
    End Property
    '
    Public Property ContaDebito() As String
        Get
            ContaDebito = mContaDebito
        End Get
        Set(Value As String)
            mContaDebito = Value
        End Set
    End Property
    '
    Public Property ContaCredito() As String
        Get
            ContaCredito = mContaCredito
        End Get
        Set(Value As String)
            mContaCredito = Value
        End Set
    End Property
    '
    Public Property HistoricoPadrao() As Short
        Get
            HistoricoPadrao = mHistoricoPadrao
        End Get
        Set(Value As Short)
            mHistoricoPadrao = Value
        End Set
    End Property
    '
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pNomeIntegracao As String) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE Integracao_Caixa SET "
            ' The SET values come from the current properties, while the WHERE uses the
            ' parameters. So passing the old name here while NomeIntegracao holds a new one
            ' renames the record.
            Call sqlTexto(2, "[Nome da Integracao] = ", mNomeIntegracao)
            Call sqlTexto(2, ", [Conta Debito] = ", mContaDebito)
            Call sqlTexto(2, ", [Conta Credito] = ", mContaCredito)
            Call sqlNumero(2, ", [Historico Padrao] = ", CStr(mHistoricoPadrao))
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND [Nome da Integracao] = " & PreparaTexto(pNomeIntegracao)
            '
            cmd = New OleDbCommand(gSQL, gConn)
            ' Returns True when at least one row matched the company and name. When no row
            ' matches, it returns False without showing a message.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
            '
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
    '
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pNomeIntegracao As String) As Boolean
        Excluir = False
        Try
            gSQL = ""
            gSQL = gSQL & "DELETE"
            gSQL = gSQL & "  FROM Integracao_Caixa"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND [Nome da Integracao] = " & PreparaTexto(pNomeIntegracao)
            '
            cmd = New OleDbCommand(gSQL, gConn)
            ' Returns False when no row had that company and name.
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
            '
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
    '
    Public Function IncluiDeOutraEmpresa(ByVal pEmpresaOrigem As Short, ByVal pEmpresaDestino As Short) As Boolean
        ' This local command hides the class field. Incluir, called in the loop, uses the field
        ' command instead, so the two do not dispose each other.
        Dim cmd As New OleDbCommand("", gConn)
        Dim SQL As String
        '
        IncluiDeOutraEmpresa = False
        Dim pNomeIntegracao As String = ""
        Try
            ' Each pass fetches the first origin name that sorts after the last one copied. The
            ' loop ends when that string is set as a stop marker. This happens either when no row
            ' is left or when an insert fails.
            While pNomeIntegracao <> "ZZZZZZZZZZ"
                SQL = "SELECT TOP 1 * FROM Integracao_Caixa WHERE Empresa = " & pEmpresaOrigem & " AND [Nome da Integracao] > " & PreparaTexto(pNomeIntegracao) & " ORDER BY [Nome da Integracao]"
                cmd.CommandText = SQL
                drTabela = cmd.ExecuteReader
                If drTabela.Read Then
                    ' Loading the row overwrites this object's properties. After the call, the
                    ' object holds the last copied row with Empresa set to the destination.
                    Call AtribuiValor()
                    pNomeIntegracao = NomeIntegracao
                    Empresa = pEmpresaDestino
                    ' The reader is closed before Incluir runs another command on the same
                    ' connection.
                    drTabela.Close()
                    If Not Incluir() Then
                        MessageBox.Show("Não foi possível incluir Integração Caixa=" & NomeIntegracao, "Registro Existente", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' The copy stops at the first failed insert, and the function returns
                        ' False. Rows already inserted stay in place.
                        pNomeIntegracao = "ZZZZZZZZZZ"
                    End If
                Else
                    drTabela.Close()
                    pNomeIntegracao = "ZZZZZZZZZZ"
                    ' True is set only when the origin has no more rows. An origin with no rows at
                    ' all also returns True, with nothing copied.
                    IncluiDeOutraEmpresa = True
                End If
            End While
        Catch
            MessageBox.Show(Err.Description, "Erro: IncluiDeOutraEmpresa", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If Not drTabela Is Nothing Then drTabela.Close()
        End Try
        cmd.Dispose()
    End Function
    '
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO Integracao_Caixa ( Empresa, [Nome da Integracao], [Conta Debito]"
            gSQL = gSQL & ", [Conta Credito], [Historico Padrao] ) VALUES ( "
            ' The values are passed in the same order as the column list above: Empresa, name,
            ' debit account, credit account, default history.
            Call sqlNumero(1, CStr(mEmpresa), ", ")
            Call sqlTexto(1, mNomeIntegracao, ", ")
            Call sqlTexto(1, mContaDebito, ", ")
            Call sqlTexto(1, mContaCredito, ", ")
            Call sqlNumero(1, CStr(mHistoricoPadrao), " )")
            '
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
    '
    Public Function LocalizarAnterior() As Boolean
        Dim xSQL As String = ""
        '
        LocalizarAnterior = False
        xSQL = xSQL & "WHERE Empresa = " & mEmpresa
        ' The search looks for the largest name below the current one, because the results are
        ' sorted DESC and only one row is taken.
        xSQL = xSQL & "  AND [Nome da Integracao] < " & PreparaTexto(mNomeIntegracao)
        gSQL = PreparaSQL(xSQL, "ORDER BY [Nome da Integracao] DESC")
        LocalizarAnterior = Localizar(1)
    End Function
    '
    Public Function LocalizarNome(ByVal pEmpresa As Short, ByVal pNomeIntegracao As String) As Boolean
        Dim xSQL As String = ""
        '
        LocalizarNome = False
        xSQL = xSQL & "WHERE Empresa = " & pEmpresa
        xSQL = xSQL & "  AND [Nome da Integracao] = " & PreparaTexto(pNomeIntegracao)
        gSQL = PreparaSQL(xSQL, "")
        LocalizarNome = Localizar(1)
    End Function
    '
    Public Function LocalizarPrimeiro() As Boolean
        Dim xSQL As String = ""
        '
        LocalizarPrimeiro = False
        xSQL = xSQL & "WHERE Empresa = " & mEmpresa
        ' The search starts with names that sort after a single space, and takes the lowest one in
        ' ascending order.
        xSQL = xSQL & "  AND [Nome da Integracao] > " & PreparaTexto(" ")
        gSQL = PreparaSQL(xSQL, "ORDER BY [Nome da Integracao] ASC")
        LocalizarPrimeiro = Localizar(1)
    End Function
    '
    Public Function LocalizarProximo() As Boolean
        Dim xSQL As String = ""
        '
        LocalizarProximo = False
        xSQL = xSQL & "WHERE Empresa = " & mEmpresa
        xSQL = xSQL & "  AND [Nome da Integracao] > " & PreparaTexto(mNomeIntegracao)
        gSQL = PreparaSQL(xSQL, "ORDER BY [Nome da Integracao] ASC")
        LocalizarProximo = Localizar(1)
    End Function
    '
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        Dim xSQL As String = ""
        '
        LocalizarUltimo = False
        xSQL = xSQL & "WHERE Empresa = " & pEmpresa
        ' Names that do not sort below this nine-letter bound are never returned as the last
        ' record.
        xSQL = xSQL & "  AND [Nome da Integracao] < " & PreparaTexto("ZZZZZZZZZ")
        gSQL = PreparaSQL(xSQL, "ORDER BY [Nome da Integracao] DESC")
        LocalizarUltimo = Localizar(1)
    End Function
    '
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Integracao_Caixa")
            MontaDS = ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function
    '
    Private Sub AtribuiValor()
        ' The column names must match those in PreparaSQL. A NULL in any column makes the
        ' conversion throw.
        Empresa = CShort(drTabela.Item("Empresa"))
        NomeIntegracao = CStr(drTabela.Item("Nome da Integracao"))
        ContaDebito = CStr(drTabela.Item("Conta Debito"))
        ContaCredito = CStr(drTabela.Item("Conta Credito"))
        HistoricoPadrao = CShort(drTabela.Item("Historico Padrao"))
    End Sub
    '
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        Dim xLen As Short
        '
        AtualizaRecordset = False
        ' gSQL must begin with the six-letter word SELECT. With xQtdRegistro = 1, "SELECT Empresa,
        ' ..." becomes "SELECT TOP 1 Empresa, ...", because the text from the seventh character
        ' onward is appended after the TOP clause.
        xLen = CShort(Len(gSQL))
        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, xLen - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            ' The reader is left open on its first row for the caller, so the caller must close
            ' it.
            If drTabela.Read Then
                AtualizaRecordset = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    '
    Private Function Localizar(ByVal xQtdRegistro As Short) As Boolean
        Localizar = False
        Try
            ' The fields must be copied before the Finally block closes the reader. There is no
            ' Catch here, so a conversion error in AtribuiValor reaches the caller after the
            ' cleanup runs.
            If AtualizaRecordset(xQtdRegistro) Then
                Localizar = True
                AtribuiValor()
            End If
        Finally
            If Not drTabela Is Nothing Then drTabela.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try
    End Function
    '
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        Dim xSQL As String
        '
        xSQL = Trim("SELECT Empresa, [Nome da Integracao], [Conta Debito], [Conta Credito], [Historico Padrao] FROM Integracao_Caixa " & xCondicao & " " & xTipoOrdem)
        PreparaSQL = xSQL
    End Function
End Class
