Imports System.Data.OleDb
Imports System.Windows.Forms
Imports CadastroDLL.FuncoesDiversas

''' <summary>
''' Holds one Bancos row (Codigo and Nome) and moves through the table by code. Each search builds a
''' SELECT in gSQL, and Localizar limits it to one row and copies that row into the fields.
''' </summary>
Public Class cBanco

#Region " Declara Variaveis "
    Private mCodigo				As Short
    Private mNome				As String

    Private daTabela 			As OleDbDataAdapter
    Private drTabela 			As OleDbDataReader
    Private cmd	 				As OleDbCommand
#End Region

#Region " Propriedades "
    Property Codigo() As Short
        Get
            Return mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property
    Property Nome() As String
        Get
            Return mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property
#End Region

#Region " Localizar "
    ' Localiza pelo Codigo do Banco
    Public Function LocalizarCodigo(ByVal nCodigo As Short) As Boolean
        Dim retorno As Boolean = False

        Dim mCondicao As String = " WHERE Codigo = " & CStr(nCodigo)

        gSQL = PreparaSQL(mCondicao)

        retorno = Localizar()

        Return retorno
    End Function

    ' Localiza pelo Codigo do Anterior
    Public Function LocalizarAnterior() As Boolean
        Dim retorno As Boolean = False

        ' Uses the current mCodigo as the reference, so a row should be loaded first. With codes
        ' 1, 5 and 9 and mCodigo 5, this loads 1, while LocalizarProximo loads 9.
        Dim mCondicao As String = " WHERE Codigo < " & CStr(mCodigo)

        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo DESC")

        retorno = Localizar()

        Return retorno
    End Function

    ' Localiza pelo Nome do Banco
    Public Function LocalizarNome(ByVal nNome As String) As Boolean
        Dim retorno As Boolean = False

        gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(nNome))

        retorno = Localizar()

        Return retorno
    End Function

    ' Localiza o Primeiro Banco
    Public Function LocalizarPrimeiro() As Boolean
        Dim retorno As Boolean = False

        ' Codes of zero or below are never reached by this search, nor by LocalizarProximo
        ' starting from them.
        Dim mCondicao As String = " WHERE Codigo > 0"

        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo ASC")

        retorno = Localizar()

        Return retorno
    End Function

    ' Localiza o Proximo Banco
    Public Function LocalizarProximo() As Boolean
        Dim retorno As Boolean = False

        Dim mCondicao As String = " WHERE Codigo > " & CStr(mCodigo)

        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo ASC")

        retorno = Localizar()

        Return retorno
    End Function

    ' Localiza o Ultimo Banco
    Public Function LocalizarUltimo() As Boolean
        Dim retorno As Boolean = False

        ' Codes of 9999 or above are left out, so the row loaded is the highest code below 9999.
        Dim mCondicao As String = " WHERE Codigo < " & CStr(9999)

        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo DESC")

        retorno = Localizar()

        Return retorno
    End Function
#End Region

#Region " Incluir, Excluir, Alterar "
    ' ** Incluir **
    Public Function Incluir() As Boolean
        Dim retorno As Boolean = False

        Try
            ' Codigo is taken from the field; nothing here assigns a new code.
            gSQL = "INSERT INTO Bancos ( Codigo, Nome ) VALUES ( "
            sqlNumero(1, CStr(mCodigo), ", ")
            sqlTexto(1, mNome, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If (cmd.ExecuteNonQuery > 0) Then
                retorno = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return retorno
    End Function

    ' ** Alterar **
    Public Function Alterar(ByVal nCodigo As Short) As Boolean
        Dim retorno As Boolean = False

        Try
            gSQL = "UPDATE Bancos SET "
            ' Sets Codigo from the field while WHERE uses nCodigo, so a bank can be renumbered.
            ' Returns True only if a row with code nCodigo existed.
            sqlNumero(2, "Codigo = ", CStr(mCodigo))
            sqlTexto(2, ", Nome = ", mNome)
            gSQL += " WHERE Codigo = " & CStr(nCodigo)

            cmd = New OleDbCommand(gSQL, gConn)
            If (cmd.ExecuteNonQuery > 0) Then
                retorno = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return retorno
    End Function

    ' ** Excluir **
    Public Function Excluir(ByVal nCodigo As Short) As Boolean
        Dim retorno As Boolean = False

        Try
            gSQL = "DELETE FROM Bancos"
            gSQL += " WHERE Codigo = " & CStr(nCodigo)

            cmd = New OleDbCommand(gSQL, gConn)
            If (cmd.ExecuteNonQuery > 0) Then
                retorno = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return retorno
    End Function
#End Region

#Region " MontaDS "
    ' Monta DataSet
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet()

        Try
            ' Fills a table named Bancos from the caller's SQL. On error the message is shown and
            ' the function returns Nothing, since the Catch has no Return.
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Bancos")

            Return ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region " PreparaSQL "
    Private Function PreparaSQL(ByVal xCondicao As String, Optional ByVal xTipoOrdem As String = "") As String
        Dim retorno As String

        ' Trim removes the trailing space left when xTipoOrdem is empty.
        retorno = Trim("SELECT Codigo, Nome FROM Bancos " & xCondicao & " " & xTipoOrdem)

        Return retorno
    End Function
#End Region

#Region " AtualizaRecordset "
    ''' <summary>
    ''' When it returns True, drTabela is left open and positioned on the first row, which
    ''' AtribuiValor relies on; closing the reader is left to Localizar.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        Dim retorno As Boolean = False
        Dim tamSQL As Short = Len(gSQL)

        If xQtdRegistro > 0 Then
            ' The first six characters are SELECT, so the limit lands right after it: "SELECT
            ' Codigo, Nome ..." becomes "SELECT TOP 1 Codigo, Nome ...".
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, tamSQL - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If drTabela.Read = True Then
                retorno = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return retorno
    End Function
#End Region

#Region " Atribui Valor "
    ' Atribui as Propriedades da Classe os valores dos campos da tabela
    Private Sub AtribuiValor()
        Codigo = drTabela("Codigo")
        Nome = drTabela("Nome")
    End Sub
#End Region

#Region " Localizar "
    ''' <summary>
    ''' Copies the row into the fields only when one was found; with no match, Codigo and Nome keep
    ''' their previous values, so the current position is unchanged. The reader is closed and the
    ''' command disposed in both cases.
    ''' </summary>
    Private Function Localizar() As Boolean
        Dim retorno As Boolean = False
        If AtualizaRecordset(1) Then
            retorno = True
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
        Return retorno
    End Function
#End Region

End Class
