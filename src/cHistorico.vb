Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Windows.Forms.MessageBox

''' <summary>
''' Holds one Historico row, keyed by Empresa and Codigo, in its properties. Statements are built as
''' text in the shared gSQL string and run on gConn. Errors are shown in a message box rather than
''' raised, and the method returns False.
''' </summary>
Public Class cHistorico

#Region " Declaração "

    Private mEmpresa As Short
    Private mCodigo As Short
    Private mNatureza As String
    Private mNome As String

    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Opened by AtualizaRecordset and closed by Localizar after the row is copied.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

#End Region

#Region " Métodos/Funções "

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property Codigo() As Short
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property

    Public Property Natureza() As String
        Get
            Natureza = mNatureza
        End Get
        Set(ByVal Value As String)
            mNatureza = Value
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

    ''' <summary>
    ''' Loads the row with this company and code; False if none exists.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal nEmpresa As Short, _
                                    ByVal nCodigo As Short) As Boolean
        LocalizarCodigo = False

        Dim xCondicao As String

        xCondicao = " WHERE Empresa = " & nEmpresa & _
                    " AND Codigo = " & nCodigo

        gSQL = PreparaSQL(xCondicao, "")

        LocalizarCodigo = Localizar()
    End Function

    ''' <summary>
    ''' Loads the nearest lower code in the same company, taking the highest of the lower codes with
    ''' TOP 1. Example: with codes 1, 4 and 9 and current 9, it loads 4. At the lowest code it
    ''' returns False and the properties stay as they were.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False

        Dim xCondicao As String

        xCondicao = " WHERE Empresa = " & mEmpresa & _
                    " AND Codigo < " & mCodigo

        gSQL = PreparaSQL(xCondicao, "ORDER BY Empresa DESC, Codigo DESC")

        LocalizarAnterior = Localizar()
    End Function

    ''' <summary>
    ''' Finds a company row by exact name, with the name passed through PreparaTexto. Without an
    ''' ORDER BY, the database decides which match TOP 1 returns.
    ''' </summary>
    Public Function LocalizarNome(ByVal nEmpresa As Short, _
                                  ByVal nNome As String) As Boolean
        LocalizarNome = False

        Dim xCondicao As String

        xCondicao = " WHERE Empresa = " & nEmpresa & _
                    " AND Nome = " & PreparaTexto(nNome)

        gSQL = PreparaSQL(xCondicao, "")

        LocalizarNome = Localizar()
    End Function

    ''' <summary>
    ''' First row of the company in code order; Codigo &gt; 0 leaves out code 0 and negative codes.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False

        Dim xCondicao As String

        xCondicao = " WHERE Empresa = " & mEmpresa
        xCondicao = xCondicao & " AND Codigo > 0"

        gSQL = PreparaSQL(xCondicao, "ORDER BY Empresa ASC, Codigo ASC")

        LocalizarPrimeiro = Localizar()
    End Function

    ''' <summary>
    ''' Nearest higher code in the same company, lowest first with TOP 1; False at the last code.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False

        Dim xCondicao As String

        xCondicao = " WHERE Empresa = " & mEmpresa & _
                    " AND Codigo > " & mCodigo

        gSQL = PreparaSQL(xCondicao, "ORDER BY Empresa ASC, Codigo ASC")

        LocalizarProximo = Localizar()
    End Function

    ''' <summary>
    ''' Highest code of the given company below 9999, so codes of 9999 or more are never returned
    ''' here. The company comes from the parameter, while LocalizarPrimeiro uses the Empresa
    ''' property.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean
        LocalizarUltimo = False

        Dim xCondicao As String

        xCondicao = " WHERE Empresa = " & nEmpresa
        xCondicao = xCondicao & " AND Codigo < " & 9999

        gSQL = PreparaSQL(xCondicao, "ORDER BY Empresa DESC, Codigo DESC")

        LocalizarUltimo = Localizar()
    End Function

    ''' <summary>
    ''' Inserts a row from the four properties; True if a row was added.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO Historico ( Empresa, Codigo, Natureza, Nome ) VALUES ( "
            sqlNumero(1, mEmpresa, ", ")
            sqlNumero(1, mCodigo, ", ")
            sqlTexto(1, mNatureza, ", ")
            sqlTexto(1, mNome, " )")

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch
            Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Updates the row keyed by the parameters with all four property values, key columns included,
    ''' so a row is rekeyed by setting the new key in the properties and passing the old one here.
    ''' </summary>
    Public Function Alterar(ByVal nEmpresa As Short, _
                            ByVal nCodigo As Short) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE Historico SET "
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlNumero(2, ", Codigo = ", mCodigo)
            sqlTexto(2, ", Natureza = ", mNatureza)
            sqlTexto(2, ", Nome = ", mNome)
            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Codigo = " & nCodigo

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch
            Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row keyed by company and code; True only if a row was removed.
    ''' </summary>
    Public Function Excluir(ByVal nEmpresa As Short, _
                            ByVal nCodigo As Short) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Historico"
            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Codigo = " & nCodigo

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch
            Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Fills a DataSet table named Historico from any query; on error it shows the message and
    ''' returns Nothing, since the return value is left unassigned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet

        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Historico")
            MontaDS = ds
        Catch
            Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Function

#End Region

#Region " Rotinas Diversas "

    ''' <summary>
    ''' Trim drops the trailing space left when the order is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, _
                                ByVal xTipoOrdem As String) As String

        PreparaSQL = "SELECT Empresa, Codigo, Natureza, Nome FROM Historico " & _
                      xCondicao & _
                     " " & xTipoOrdem
        PreparaSQL = Trim(PreparaSQL)
    End Function

    ''' <summary>
    ''' Runs gSQL and leaves the reader on its first row, returning True only if a row exists; the
    ''' caller reads the row and closes the reader.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        Dim xTamSQL As Short
        AtualizaRecordset = False
        'Obtendo o tamanho do comando SQL a ser executado
        xTamSQL = Len(gSQL)

        'Verificando se é necessário alterar o comando SQL com o parÂmetro quantidade de registro
        If xQtdRegistro > 0 Then
            ' The first six characters are the word SELECT, and TOP goes after them: with 1,
            ' SELECT Empresa, ... becomes SELECT TOP 1 Empresa, ...
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, xTamSQL - 6)
        End If

        'Adequando o recordset de acordo com o SQL a ser executado
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If drTabela.Read Then
                AtualizaRecordset = True
            End If
        Catch
            Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Sub AtribuiValor()
        ' Reads the current reader row, converting each column to its property's type on
        ' assignment.
        Empresa = drTabela("Empresa")
        Codigo = drTabela("Codigo")
        Natureza = drTabela("Natureza")
        Nome = drTabela("Nome")
    End Sub

    ''' <summary>
    ''' Fetches one row with the query in gSQL and copies it into the properties; Finally releases
    ''' the reader and command whether or not a row was found.
    ''' </summary>
    Private Function Localizar() As Boolean
        Localizar = False
        Try
            If AtualizaRecordset(1) Then
                Localizar = True
                AtribuiValor()
            End If
        Finally
            If Not drTabela Is Nothing Then drTabela.Close()
            If Not cmd Is Nothing Then
                cmd.Cancel()
                cmd.Dispose()
            End If
        End Try
    End Function

#End Region

End Class
