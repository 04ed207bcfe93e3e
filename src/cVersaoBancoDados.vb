' Keeps one row of the VersaoBancoDados table in its fields: a Versao and Ordem key, SQL command
' text, a description and an Atualizado flag. The Localizar methods build a query in the shared
' gSQL string and pass it to Localizar, which loads the first matching row into the fields.
' Incluir, Alterar and Excluir write the fields back, or delete a row, over the shared gConn
' connection. AtualizaVersaoBD copies rows newer than the latest local key from a second database,
' and ExisteAtualizacao and LocalizarPrimeiroAtualizar find the rows still flagged False. Every
' method reuses the cmd and drTabela fields, so each call must finish before the next starts.
Imports System.Windows.Forms

Public Class cVersaoBancoDados

    Private mVersao As String
    Private mOrdem As Short
    Private mStringComando As String
    Private mDescricao As String
    ''' <summary>
    ''' False on the rows that AtualizaVersaoBD copies in, which is the value ExisteAtualizacao and
    ''' LocalizarPrimeiroAtualizar search for.
    ''' </summary>
    Private mAtualizado As Boolean

    ' Variaveis Utilizadas para uso de DataSet
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Shared by Localizar, AtribuiValor and AtualizaVersaoBD, so only one reader per instance can
    ''' be in use at a time.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand

    Public Property Versao() As String
        Get
            Return mVersao
        End Get
        Set(ByVal value As String)
            mVersao = value
        End Set
    End Property

    Public Property Ordem() As Short
        Get
            Return mOrdem
        End Get
        Set(ByVal value As Short)
            mOrdem = value
        End Set
    End Property

    Public Property StringComando() As String
        Get
            Return mStringComando
        End Get
        Set(ByVal value As String)
            mStringComando = value
        End Set
    End Property

    Public Property Descricao() As String
        Get
            Return mDescricao
        End Get
        Set(ByVal value As String)
            mDescricao = value
        End Set
    End Property

    Public Property Atualizado() As Boolean
        Get
            Return mAtualizado
        End Get
        Set(ByVal value As Boolean)
            mAtualizado = value
        End Set
    End Property

    ''' <summary>
    ''' Writes all five fields over the row found by the key passed in, so the fields may hold a new
    ''' key. It returns True only if at least one row changed; on an error it shows a message and
    ''' returns False.
    ''' </summary>
    Public Function Alterar(ByVal pVersao As String, ByVal pOrdem As Int16) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE VersaoBancoDados SET "
            ' Mode 2 puts the label first and the value last, unlike the mode 1 calls in Incluir.
            sqlTexto(2, "Versao = ", mVersao)
            sqlNumero(2, ", Ordem = ", mOrdem)
            sqlTexto(2, ", [String de Comando] = ", mStringComando)
            sqlTexto(2, ", Descricao = ", mDescricao)
            sqlBoolean(2, ", Atualizado = ", mAtualizado)
            gSQL = gSQL & " WHERE Versao = " & PreparaTexto(pVersao)
            gSQL = gSQL & " AND Ordem = " & pOrdem

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Copies rows newer than the local latest key from a second database into the local table.
    ''' With pAtualiza False it inserts nothing and only returns True on finding the first newer
    ''' row. Failure to open the source returns False, and any later error is swallowed.
    ''' </summary>
    Public Function AtualizaVersaoBD(ByVal pAtualiza As Boolean) As Boolean
        Dim mConnBanco As OleDb.OleDbConnection
        Dim mInsereDado As Boolean
        Dim mCommand As OleDb.OleDbCommand
        Dim mVersaoAtual As String
        Dim mOrdemAtual As Int16

        ' A separate Jet connection is used for the source table, while reads of the local key and
        ' the inserts go through gConn.
        mConnBanco = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Persist Security Info=False;Data Source=C:\Cerrado.Net\sgp_data.mdb")
        mInsereDado = False
        AtualizaVersaoBD = False
        Try
            mConnBanco.Open()
        Catch
            Exit Function
        End Try
        Try
            'Pega Versão e Ordem Atual
            gSQL = "SELECT TOP 1 Versao, Ordem FROM VersaoBancoDados" & _
                   " ORDER BY Versao DESC, Ordem DESC"
            ' The DESC ordering makes TOP 1 return the highest Versao and, within it, the highest
            ' Ordem. Versao is text, so it is compared by character order ("1.10" sorts before
            ' "1.9").
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If drTabela.Read Then
                mVersaoAtual = CStr(drTabela("Versao"))
                mOrdemAtual = CShort(drTabela("Ordem"))
            End If
            drTabela.Close()
            cmd.Dispose()

            gSQL = "SELECT Versao, Ordem, [String de Comando], Descricao, Atualizado"
            gSQL = gSQL & "  FROM VersaoBancoDados"
            ' Rows of older versions are excluded here; rows of the same Versao with a lower Ordem
            ' are skipped by the loop.
            gSQL = gSQL & " WHERE Versao >= " & PreparaTexto(mVersaoAtual)
            gSQL = gSQL & " ORDER BY Versao, Ordem"

            mCommand = New OleDb.OleDbCommand(gSQL, mConnBanco)
            drTabela = mCommand.ExecuteReader()

            Do While drTabela.Read()
                ' Until the flag is set, rows are skipped. Example: the local latest key is
                ' ("2",3) and the source holds ("2",1), ("2",3), ("2",4), ("3",1). ("2",1) is
                ' skipped, ("2",3) sets the flag without being copied, and ("2",4) and ("3",1) are
                ' inserted. If ("2",3) were missing from the source, ("2",4) would also be
                ' skipped, and copying would start at ("3",1).
                If mInsereDado = False Then
                    If drTabela("Versao") = mVersaoAtual And drTabela("Ordem") = mOrdemAtual Then
                        mInsereDado = True
                    ElseIf drTabela("Versao") > mVersaoAtual Then
                        mInsereDado = True
                        ' A first row from a later Versao is itself new, so it is copied at once,
                        ' unlike the matching row above.
                        If pAtualiza = True Then
                            'Carrega dados da classe 
                            mVersao = CStr(drTabela("Versao"))
                            mOrdem = CShort(drTabela("Ordem"))
                            mStringComando = CStr(drTabela("String de Comando"))
                            mDescricao = CStr(drTabela("Descricao"))
                            ' Incluir overwrites gSQL and cmd but not drTabela, so the source
                            ' reader stays usable. After the loop, the fields hold the last row
                            ' copied.
                            mAtualizado = CBool(False)
                            ' Insere dados na tabela "VersaoBancoDados" 
                            If Incluir() Then
                                AtualizaVersaoBD = True
                            End If
                        Else
                            AtualizaVersaoBD = True
                            Exit Do
                        End If
                    End If
                Else
                    If pAtualiza = True Then
                        'Carrega dados da classe 
                        mVersao = CStr(drTabela("Versao"))
                        mOrdem = CShort(drTabela("Ordem"))
                        mStringComando = CStr(drTabela("String de Comando"))
                        mDescricao = CStr(drTabela("Descricao"))
                        mAtualizado = CBool(False)
                        ' Insere dados na tabela "VersaoBancoDados" 
                        If Incluir() Then
                            ' The result is True if any single insert succeeded, even if others
                            ' failed.
                            AtualizaVersaoBD = True
                        End If
                    Else
                        AtualizaVersaoBD = True
                        Exit Do
                    End If
                End If
            Loop

            drTabela.Close()
            mCommand.Cancel()
            mCommand.Dispose()

        Catch
        Finally
            mConnBanco.Close()
            mConnBanco.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes by key and returns True only when a row was removed. Errors show a message and
    ''' return False.
    ''' </summary>
    Public Function Excluir(ByVal pVersao As String, ByVal pOrdem As Int16) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM VersaoBancoDados"
            gSQL = gSQL & " WHERE Versao = " & PreparaTexto(pVersao)
            gSQL = gSQL & " AND Ordem = " & pOrdem

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs any command text on gConn. It returns True whenever no exception occurs, even if no
    ''' rows were affected, and shows the failing text otherwise.
    ''' </summary>
    Public Function ExecutaComandoSQL(ByVal pStringSQL As String) As Boolean
        ExecutaComandoSQL = False
        Try
            cmd = New OleDb.OleDbCommand(pStringSQL, gConn)
            cmd.ExecuteNonQuery()
            ExecutaComandoSQL = True
        Catch
            MessageBox.Show("Erro ao Executar o seguinte comando:" & Chr(10) & pStringSQL, "Erro de Integridade!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds gSQL by hand rather than through PreparaSQL. Localizar reads one row without copying
    ''' it, so the fields stay unchanged and the result only tells whether any row is still flagged
    ''' False.
    ''' </summary>
    Public Function ExisteAtualizacao() As Boolean
        ExisteAtualizacao = False
        gSQL = ""
        gSQL = gSQL & "SELECT [String de Comando]"
        gSQL = gSQL & "  FROM VersaoBancoDados"
        gSQL = gSQL & " WHERE Atualizado = " & PreparaBooleano(False)
        gSQL = gSQL & " ORDER BY Versao ASC, Ordem ASC"

        ExisteAtualizacao = Localizar(1, True, False, True)

    End Function

    ''' <summary>
    ''' The value-first mode 1 calls append the fields in column order, and each call passes the
    ''' separator that follows its value.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO VersaoBancoDados ( Versao, Ordem, [String de Comando], Descricao, Atualizado ) VALUES ( "
            sqlTexto(1, mVersao, ", ")
            sqlNumero(1, mOrdem, ", ")
            sqlTexto(1, mStringComando, ", ")
            sqlTexto(1, mDescricao, ", ")
            sqlBoolean(1, mAtualizado, " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False
        Dim mCondicao As String

        ' An earlier Ordem within the same Versao, or any row of an earlier Versao.
        mCondicao = " WHERE (Versao = " & PreparaTexto(mVersao) & " AND Ordem < " & mOrdem & ")"
        mCondicao = mCondicao & " OR Versao < " & PreparaTexto(mVersao)

        ' The fields must already hold a loaded row, because the condition is built from mVersao
        ' and mOrdem.
        gSQL = PreparaSQL(mCondicao, "ORDER BY Versao DESC, Ordem DESC")
        LocalizarAnterior = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Loads the row with exactly this key. The empty ordering string leaves nothing after the
    ''' condition once PreparaSQL trims.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pVersao As String, ByVal pOrdem As Int16) As Boolean
        LocalizarCodigo = False
        Dim mCondicao As String

        mCondicao = " WHERE Versao = " & PreparaTexto(pVersao)
        mCondicao = mCondicao & " AND Ordem = " & pOrdem

        gSQL = PreparaSQL(mCondicao, "")
        LocalizarCodigo = Localizar(1, True, True, True)

    End Function

    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False
        Dim mCondicao As String

        mCondicao = ""

        gSQL = PreparaSQL(mCondicao, "ORDER BY Versao ASC, Ordem ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Loads the lowest-keyed row whose Atualizado is False.
    ''' </summary>
    Public Function LocalizarPrimeiroAtualizar() As Boolean
        LocalizarPrimeiroAtualizar = False
        Dim mCondicao As String

        mCondicao = " WHERE Atualizado = " & PreparaBooleano(False)

        gSQL = PreparaSQL(mCondicao, "ORDER BY Versao ASC, Ordem ASC")
        LocalizarPrimeiroAtualizar = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Like LocalizarAnterior, this depends on the key of the row currently loaded.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False
        Dim mCondicao As String

        ' A later Ordem within the same Versao, or any row of a later Versao.
        mCondicao = " WHERE (Versao = " & PreparaTexto(mVersao) & " AND Ordem > " & mOrdem & ")"
        mCondicao = mCondicao & " OR Versao > " & PreparaTexto(mVersao)

        gSQL = PreparaSQL(mCondicao, "ORDER BY Versao ASC, Ordem ASC")
        LocalizarProximo = Localizar(1, True, True, True)

    End Function

    Public Function LocalizarUltimo(ByVal pVersao As String, ByVal pOrdem As Int16) As Boolean
        LocalizarUltimo = False
        Dim mCondicao As String

        ' As in LocalizarPrimeiro, the whole table is read, so the last version is found; the key
        ' passed in does not narrow it.
        mCondicao = ""

        gSQL = PreparaSQL(mCondicao, "ORDER BY Versao DESC, Ordem DESC")
        LocalizarUltimo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Fills a DataSet table named "VersaoBancoDados" from any query on gConn. On error, the
    ''' function is never assigned, so it returns Nothing after showing a message.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "VersaoBancoDados")
            MontaDS = ds

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Needs drTabela positioned on a row. It goes through the property setters to copy that row
    ''' into the fields.
    ''' </summary>
    Private Sub AtribuiValor()
        Versao = CStr(drTabela("Versao"))
        Ordem = CShort(drTabela("Ordem"))
        StringComando = CStr(drTabela("String de Comando"))
        Descricao = CStr(drTabela("Descricao"))
        Atualizado = CBool(drTabela("Atualizado"))

    End Sub

    ''' <summary>
    ''' Runs gSQL and, when asked, reads the first row and loads it into the fields. It returns
    ''' False when no row matches or an error is logged. Passing pLeRegistro False returns True
    ''' without reading.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, _
    ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim mTamanhoString As Int16

        Localizar = False

        ' The length is converted to Short, so gSQL must stay under 32768 characters.
        mTamanhoString = CShort(Len(gSQL))

        If pQtdRegistro > 0 Then
            ' Inserts the TOP clause after the first six characters, so gSQL must begin with
            ' SELECT. For example, "SELECT Versao, ..." becomes "SELECT Top 1 Versao, ...".
            gSQL = Mid$(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid$(gSQL, 7, mTamanhoString - 6)
        End If

        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If pLeRegistro = True Then
                If drTabela.Read = True Then
                    Localizar = True
                    If pAtribuiValor = True Then
                        AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Localizar - Erro ao localizar", Err.Description, gSQL)
        Finally
            ' With pFecha False, the reader and command are left open for the caller, and the next
            ' call that sets drTabela or cmd replaces them.
            If pFecha = True Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' pCondicao must begin with a space and WHERE, or be empty. Trim drops the trailing space left
    ''' when pTipoOrdem is empty, so for LocalizarCodigo the query ends with the Ordem value.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim xSQL As String

        xSQL = Trim("SELECT Versao, Ordem, [String de Comando], Descricao, Atualizado" & _
                    " FROM VersaoBancoDados " & _
                    pCondicao & _
                    " " & pTipoOrdem)

        PreparaSQL = xSQL

    End Function
End Class
