Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cComposicaoCaixa

    ''' <summary>
    ''' Fields hold one Composicao_Caixa row; the Localizar methods overwrite them from the reader,
    ''' and Incluir and Alterar write them into the SQL text.
    ''' </summary>
    Private mCodigo As Short
    Private mNome As String
    Private mOrdem As Short
    Private mConfiguracao As String
    Private mAtivo As Boolean
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
    Public Property Codigo() As Short
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property
    Public Property Nome() As String
        Get
            Nome = mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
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
    Public Property Configuracao() As String
        Get
            Configuracao = mConfiguracao
        End Get
        Set(ByVal Value As String)
            mConfiguracao = Value
        End Set
    End Property
    Public Property Ativo() As Boolean
        Get
            Ativo = mAtivo
        End Get
        Set(ByVal Value As Boolean)
            mAtivo = Value
        End Set
    End Property

    ''' <summary>
    ''' Exact lookup by numeric code; every locate method passes 1 to Localizar so only the top row
    ''' is fetched.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal nCodigo As Short) As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Codigo = " & CStr(nCodigo)

        gSQL = PreparaSQL(Condicao, "")
        fRetorno = Localizar(1)

        LocalizarCodigo = fRetorno

    End Function

    ''' <summary>
    ''' Previous record: codes below mCodigo in descending order, top row only, load the nearest
    ''' lower code; at the first record it returns False and the fields stay as they were.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Codigo < " & CStr(mCodigo)

        gSQL = PreparaSQL(Condicao, "ORDER BY Codigo DESC")
        fRetorno = Localizar(1)

        LocalizarAnterior = fRetorno

    End Function

    ''' <summary>
    ''' No ORDER BY, so among duplicate names the row loaded is whichever the database returns
    ''' first.
    ''' </summary>
    Public Function LocalizarNome(ByVal nNome As String) As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Nome = " & PreparaTexto(nNome)

        gSQL = PreparaSQL(Condicao, "")
        fRetorno = Localizar(1)

        LocalizarNome = fRetorno

    End Function

    ''' <summary>
    ''' Lowest code above 0; a code of 0 or below is never reached by this method.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Codigo > " & CStr(0)

        gSQL = PreparaSQL(Condicao, "ORDER BY Codigo ASC")
        fRetorno = Localizar(1)

        LocalizarPrimeiro = fRetorno

    End Function

    ''' <summary>
    ''' Next record: codes above mCodigo in ascending order; needs mCodigo from an earlier locate.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Codigo > " & CStr(mCodigo)

        gSQL = PreparaSQL(Condicao, "ORDER BY Codigo ASC")
        fRetorno = Localizar(1)

        LocalizarProximo = fRetorno

    End Function

    ''' <summary>
    ''' Highest code below 9999; a row with code 9999 or more is not found here.
    ''' </summary>
    Public Function LocalizarUltimo() As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Codigo < " & CStr(9999)

        gSQL = PreparaSQL(Condicao, "ORDER BY Codigo DESC")
        fRetorno = Localizar(1)

        LocalizarUltimo = fRetorno

    End Function

    ''' <summary>
    ''' Inserts the current fields; the five calls match the column list by position, each taking
    ''' the value first and the text after it, with the last closing VALUES. Ativo is passed as its
    ''' CStr text.
    ''' </summary>
    Public Function Incluir() As Boolean

        Dim fRetorno As Boolean = False

        Try
            gSQL = "INSERT INTO Composicao_Caixa ( Codigo, Nome, Ordem, Configuracao, Ativo ) VALUES ( "
            sqlNumero(1, CStr(mCodigo), ", ")
            sqlTexto(1, mNome, ", ")
            sqlNumero(1, CStr(mOrdem), ", ")
            sqlTexto(1, mConfiguracao, ", ")
            sqlBoolean(1, CStr(mAtivo), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                fRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Incluir = fRetorno

    End Function

    ''' <summary>
    ''' Updates the row whose code is nCodigo, setting every column from the fields, so changing
    ''' Codigo before the call renumbers the record. True only when a row changed; a missing row
    ''' gives False with no message.
    ''' </summary>
    Public Function Alterar(ByVal nCodigo As Short) As Boolean

        Dim fRetorno As Boolean = False

        Try
            gSQL = "UPDATE Composicao_Caixa SET "
            sqlNumero(2, "Codigo = ", CStr(mCodigo))
            sqlTexto(2, ", Nome = ", mNome)
            sqlNumero(2, ", Ordem = ", CStr(mOrdem))
            sqlTexto(2, ", Configuracao = ", mConfiguracao)
            sqlBoolean(2, ", Ativo = ", CStr(mAtivo))
            gSQL = gSQL & " WHERE Codigo = " & CStr(nCodigo)
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                fRetorno = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Alterar = fRetorno

    End Function

    ''' <summary>
    ''' Deletes by code without touching the fields; True when at least one row was removed.
    ''' </summary>
    Public Function Excluir(ByVal nCodigo As Short) As Boolean

        Dim fRetorno As Boolean = False

        Try
            gSQL = "DELETE FROM Composicao_Caixa"
            gSQL = gSQL & " WHERE Codigo = " & CStr(nCodigo)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                fRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Excluir = fRetorno

    End Function


    ''' <summary>
    ''' Fills a DataSet table named Composicao_Caixa from the given query; on error a message is
    ''' shown and Nothing is returned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Composicao_Caixa")

            MontaDS = ds

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try

    End Function

    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String

        Dim fRetorno As String = ""

        fRetorno = Trim("SELECT Codigo, Nome, Ordem, Configuracao, Ativo FROM Composicao_Caixa " & xCondicao & " " & xTipoOrdem)

        PreparaSQL = fRetorno

    End Function

    ''' <summary>
    ''' Same TOP insertion as in cCombustivel: the first six characters, SELECT, are kept and " TOP
    ''' n" placed after them, giving "SELECT TOP 1 Codigo, ..." for n = 1. The reader stays open on
    ''' its first row in drTabela for AtribuiValor.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean

        Dim fRetorno As Boolean = False

        Dim i As Short = CShort(Len(gSQL))
        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, i - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If drTabela.Read() Then
                fRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

        AtualizaRecordset = fRetorno

    End Function

    ''' <summary>
    ''' Reads by column name with direct conversions; a value that cannot be converted raises an
    ''' exception that neither this method nor Localizar catches, so it reaches the caller of the
    ''' locate method.
    ''' </summary>
    Private Sub AtribuiValor()

        Codigo = CShort(drTabela("Codigo"))
        Nome = CStr(drTabela("Nome"))
        Ordem = CShort(drTabela("Ordem"))
        Configuracao = CStr(drTabela("Configuracao"))
        Ativo = CBool(drTabela("Ativo"))

    End Sub

    ''' <summary>
    ''' fRetorno is set before AtribuiValor, but an exception there leaves the function before it
    ''' returns; when no exception occurs, the reader is closed and the command disposed after every
    ''' lookup.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short) As Boolean

        Dim fRetorno As Boolean = False

        If AtualizaRecordset(xQtdRegistro) Then
            fRetorno = True
            AtribuiValor()
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()

        Localizar = fRetorno

    End Function

End Class
