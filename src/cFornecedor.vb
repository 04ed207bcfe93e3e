Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
''' <summary>
''' Holds one supplier record, keyed by Empresa and Codigo, and moves it between the private fields
''' and the Fornecedor table through an OleDb connection and SQL text that live outside the class.
''' Each Localizar method builds a WHERE and ORDER BY clause and passes it to PreparaSQL. Localizar
''' then runs the query through AtualizaRecordset, which adds TOP 1, and AtribuiValor copies the row
''' into the fields. Incluir, Alterar and Excluir write the current fields, or delete by key,
''' through the shared gSQL string. IncluiDeOutraEmpresa chains the read and insert paths to copy
''' one company's suppliers into another.
''' </summary>
Public Class cFornecedor
    ''' <summary>
    ''' Together with mCodigo, this is the cursor that LocalizarAnterior, LocalizarPrimeiro and
    ''' LocalizarProximo read, so navigation always stays within the current company.
    ''' </summary>
    Private mEmpresa As Short
    Private mCodigo As Short
    Private mNome As String
    Private mEndereco As String
    Private mBairro As String
    Private mCidade As String
    Private mUF As String
    Private mCEP As String
    Private mTelefone As String
    Private mTelefone2 As String
    Private mFax As String
    Private mVendedor As String
    Private mCGC As String
    Private mInscricaoEstadual As String
    Private mCodigoConta As Short
    Private mContaContabil As String
    ''' <summary>
    ''' When the column is null, AtribuiValor sets this from CDate("00:00:00"), a time-only value
    ''' whose date part is the default date.
    ''' </summary>
    Private mDataAlteracao As Date
    Private mInativo As Boolean

    ''' <summary>
    ''' Only MontaDS uses this adapter; it is replaced on each call.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' The one reader is shared by AtualizaRecordset, AtribuiValor, Localizar and
    ''' IncluiDeOutraEmpresa. AtribuiValor reads whatever row it is positioned on, so it must be on
    ''' a row when AtribuiValor is called.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Shared by the write methods and AtualizaRecordset. Each creates a new command here and
    ''' disposes it when done.
    ''' </summary>
    Private cmd As OleDbCommand


Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

Property Codigo() As Short
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property

Property Nome() As String
        Get
            Nome = mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property

Property Endereco() As String
        Get
            Endereco = mEndereco
        End Get
        Set(ByVal Value As String)
            mEndereco = Value
        End Set
    End Property

Property Bairro() As String
        Get
            Bairro = mBairro
        End Get
        Set(ByVal Value As String)
            mBairro = Value
        End Set
    End Property

Property Cidade() As String
        Get
            Cidade = mCidade
        End Get
        Set(ByVal Value As String)
            mCidade = Value
        End Set
    End Property

Property UF() As String
        Get
            UF = mUF
        End Get
        Set(ByVal Value As String)
            mUF = Value
        End Set
    End Property

Property CEP() As String
        Get
            CEP = mCEP
        End Get
        Set(ByVal Value As String)
            mCEP = Value
        End Set
    End Property

Property Telefone() As String
        Get
            Telefone = mTelefone
        End Get
        Set(ByVal Value As String)
            mTelefone = Value
        End Set
    End Property

Property Telefone2() As String
        Get
            Telefone2 = mTelefone2
        End Get
        Set(ByVal Value As String)
            mTelefone2 = Value
        End Set
    End Property

Property Fax() As String
        Get
            Fax = mFax
        End Get
        Set(ByVal Value As String)
            mFax = Value
        End Set
    End Property

Property Vendedor() As String
        Get
            Vendedor = mVendedor
        End Get
        Set(ByVal Value As String)
            mVendedor = Value
        End Set
    End Property

Property CGC() As String
        Get
            CGC = mCGC
        End Get
        Set(ByVal Value As String)
            mCGC = Value
        End Set
    End Property

Property InscricaoEstadual() As String
        Get
            InscricaoEstadual = mInscricaoEstadual
        End Get
        Set(ByVal Value As String)
            mInscricaoEstadual = Value
        End Set
    End Property

Property CodigoConta() As Short
        Get
            CodigoConta = mCodigoConta
        End Get
        Set(ByVal Value As Short)
            mCodigoConta = Value
        End Set
    End Property

Property ContaContabil() As String
        Get
            ContaContabil = mContaContabil
        End Get
        Set(ByVal Value As String)
            mContaContabil = Value
        End Set
    End Property

Property DataAlteracao() As Date
        Get
            DataAlteracao = mDataAlteracao
        End Get
        Set(ByVal Value As Date)
            mDataAlteracao = Value
        End Set
    End Property

Property Inativo() As Boolean
        Get
            Inativo = mInativo
        End Get
        Set(ByVal Value As Boolean)
            mInativo = Value
        End Set
    End Property


'########## Inicia Rotinas de Pesquisa ##########
Function LocalizarCodigo(ByVal nEmpresa As Short, ByVal nCodigo As Short) As Boolean
        LocalizarCodigo = False

        Dim sCondicao As String
        ' Numbers are joined straight into the SQL text. Localizar adds TOP 1, so at most one row
        ' is loaded; on no match it returns False and the fields keep their previous values.
        sCondicao = " WHERE Empresa = " & nEmpresa
        sCondicao = sCondicao & " AND Codigo = " & nCodigo

        gSQL = PreparaSQL(sCondicao, "")
        LocalizarCodigo = Localizar()
    End Function

    Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False

        Dim sCondicao As String
        sCondicao = " WHERE Empresa = " & mEmpresa
        sCondicao = sCondicao & " AND Codigo < " & mCodigo

        ' Descending order plus TOP 1 gives the nearest lower code. For example, at code 7 with
        ' codes 3, 5 and 9 on file, it loads 5.
        gSQL = PreparaSQL(sCondicao, "ORDER BY Empresa DESC, Codigo DESC")
        LocalizarAnterior = Localizar()
    End Function

    Function LocalizarNome(ByVal nEmpresa As Short, ByVal nNome As String) As Boolean
        LocalizarNome = False

        Dim sCondicao As String
        sCondicao = " WHERE Empresa = " & nEmpresa
        ' The name is wrapped by PreparaTexto before it is joined into the SQL, and it must match
        ' exactly because the test is =, not LIKE.
        sCondicao = sCondicao & " AND Nome = " & PreparaTexto(nNome)

        gSQL = PreparaSQL(sCondicao, "")
        LocalizarNome = Localizar()
    End Function

    Function LocalizarCNPJ(ByVal nEmpresa As Short, ByVal nCNPJ As String) As Boolean
        LocalizarCNPJ = False

        Dim sCondicao As String
        sCondicao = " WHERE Empresa = " & nEmpresa
        sCondicao = sCondicao & " AND CGC = " & PreparaTexto(nCNPJ)

        gSQL = PreparaSQL(sCondicao, "")
        LocalizarCNPJ = Localizar()
    End Function

    Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False

        Dim sCondicao As String
        sCondicao = " WHERE Empresa = " & mEmpresa
        ' Codigo > 0 leaves out rows with zero or negative codes, so those are never reached by
        ' first/next navigation.
        sCondicao = sCondicao & " AND Codigo > 0"

        gSQL = PreparaSQL(sCondicao, "ORDER BY Empresa ASC, Codigo ASC")
        LocalizarPrimeiro = Localizar()
    End Function

    Function LocalizarProximo() As Boolean
        LocalizarProximo = False

        Dim sCondicao As String
        sCondicao = " WHERE Empresa = " & mEmpresa
        ' Ascending order plus TOP 1 gives the nearest higher code. If there is none, it returns
        ' False and the current record stays loaded.
        sCondicao = sCondicao & " AND Codigo > " & mCodigo

        gSQL = PreparaSQL(sCondicao, "ORDER BY Empresa ASC, Codigo ASC")
        LocalizarProximo = Localizar()
    End Function

    Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean
        LocalizarUltimo = False

        Dim sCondicao As String
        sCondicao = " WHERE Empresa = " & nEmpresa
        ' Codes at or above 9999 are left out. With codes 12 and 9999 on file, this loads 12.
        sCondicao = sCondicao & " AND Codigo < " & 9999

        gSQL = PreparaSQL(sCondicao, "ORDER BY Empresa DESC, Codigo DESC")
        LocalizarUltimo = Localizar()
    End Function


    '########## Inicia Rotinas de Inclusão, Alteração e Exclusão ##########
    Function Incluir() As Boolean
        Incluir = False

        Try
            gSQL = "INSERT INTO Fornecedor ( Empresa, Codigo, Nome, Endereco, Bairro, "
            gSQL = gSQL & "Cidade, UF, CEP, Telefone, [Telefone 2], "
            gSQL = gSQL & "Fax, Vendedor, CGC, [Inscricao Estadual], [Codigo da Conta], "
            gSQL = gSQL & "[Conta Contabil], [Data da Alteracao], Inativo) VALUES ( "

            ' Each call passes mode 1, a field value and the separator that follows it, in the
            ' same order as the column list above. Adding a column means adding it in both places,
            ' and the last call closes the parenthesis.
            sqlNumero(1, mEmpresa, ", ")
            sqlNumero(1, mCodigo, ", ")
            sqlTexto(1, mNome, ", ")
            sqlTexto(1, mEndereco, ", ")
            sqlTexto(1, mBairro, ", ")
            sqlTexto(1, mCidade, ", ")
            sqlTexto(1, mUF, ", ")
            sqlTexto(1, mCEP, ", ")
            sqlTexto(1, mTelefone, ", ")
            sqlTexto(1, mTelefone2, ", ")
            sqlTexto(1, mFax, ", ")
            sqlTexto(1, mVendedor, ", ")
            sqlTexto(1, mCGC, ", ")
            sqlTexto(1, mInscricaoEstadual, ", ")
            sqlNumero(1, mCodigoConta, ", ")
            sqlTexto(1, mContaContabil, ", ")
            ' The date goes over as text from Date.ToString, whose format follows the current
            ' culture.
            sqlDataHora(1, mDataAlteracao.ToString, ", ")
            sqlBoolean(1, mInativo, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            ' It succeeds only when a row was inserted. A failure such as a duplicate key goes to
            ' the Catch, shows a message and returns False.
            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    Function Alterar(ByVal nEmpresa As Short, ByVal nCodigo As Short) As Boolean
        Alterar = False

        Try
            gSQL = "UPDATE Fornecedor SET "

            ' Mode 2 passes the column label, with a leading comma on every field except the
            ' first, followed by the value.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlNumero(2, ", Codigo = ", mCodigo)
            sqlTexto(2, ", Nome = ", mNome)
            sqlTexto(2, ", Endereco = ", mEndereco)
            sqlTexto(2, ", Bairro = ", mBairro)
            sqlTexto(2, ", Cidade = ", mCidade)
            sqlTexto(2, ", UF = ", mUF)
            sqlTexto(2, ", CEP = ", mCEP)
            sqlTexto(2, ", Telefone = ", mTelefone)
            sqlTexto(2, ", [Telefone 2] = ", mTelefone2)
            sqlTexto(2, ", Fax = ", mFax)
            sqlTexto(2, ", Vendedor = ", mVendedor)
            sqlTexto(2, ", CGC = ", mCGC)
            sqlTexto(2, ", [Inscricao Estadual] = ", mInscricaoEstadual)
            sqlNumero(2, ", [Codigo da Conta] = ", mCodigoConta)
            sqlTexto(2, ", [Conta Contabil] = ", mContaContabil)
            sqlDataHora(2, ", [Data da Alteracao] = ", mDataAlteracao.ToString)
            sqlBoolean(2, ", Inativo = ", mInativo)

            ' The WHERE uses the parameters, not the fields, so a record can be re-keyed. Pass the
            ' old Empresa and Codigo and set the fields to the new ones.
            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Codigo = " & nCodigo

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    Function Excluir(ByVal nEmpresa As Short, ByVal nCodigo As Short) As Boolean
        Excluir = False

        Try
            gSQL = "DELETE FROM Fornecedor"
            gSQL = gSQL & " WHERE Empresa = " & nEmpresa
            gSQL = gSQL & " AND Codigo = " & nCodigo

            cmd = New OleDbCommand(gSQL, gConn)
            ' Deleting a key that does not exist raises no error; it just returns False because no
            ' row was affected.
            If cmd.ExecuteNonQuery() > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function


    '########## Inicia Rotinas de Tratamento de Dados ##########
    Function MontaDS(ByVal pSQL As String) As DataSet
        ' On failure the message is shown and the function returns Nothing, since MontaDS is never
        ' assigned.
        Dim ds As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Fornecedor")
            MontaDS = ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function


Function IncluiDeOutraEmpresa(ByVal pEmpresaOrigem As Short, ByVal pEmpresaDestino As Short) As Boolean
        Dim cmdInclui As OleDbCommand
        cmdInclui = New OleDbCommand("", gConn)

        IncluiDeOutraEmpresa = False

        Dim sCodigo As Integer
        Dim sSQL As String
        sSQL = "SELECT * FROM Fornecedor WHERE Empresa = " & pEmpresaOrigem & " ORDER BY Codigo"

        ' Walks the source company in ascending code order, one row per query, using the last
        ' copied code as the lower bound. With codes 1, 2 and 5 it queries > 0, > 1, > 2 and > 5,
        ' and the fourth query finds nothing and ends the loop.
        sCodigo = 0

        Try
            ' 99999 is only a loop-exit marker and is set either when the source runs out or when
            ' an insert fails.
            Do While sCodigo <> 99999
                sSQL = "SELECT TOP 1 * FROM Fornecedor WHERE Empresa = " & pEmpresaOrigem & " AND Codigo > " & sCodigo & " ORDER BY Codigo"

                cmdInclui.CommandText = sSQL
                drTabela = cmdInclui.ExecuteReader()

                If drTabela.Read() = True Then
                    AtribuiValor()
                    ' The source code is saved before Empresa is changed. Codigo itself is not
                    ' changed, so the copy keeps the same code under the destination company.
                    sCodigo = Codigo
                    Empresa = pEmpresaDestino
                    ' The reader is closed before Incluir so the connection is free for the INSERT
                    ' command.
                    drTabela.Close()
                    If Not (Incluir()) Then
                        ' Rows already copied stay in the destination, and the function returns
                        ' False.
                        MessageBox.Show("Não foi possível incluir o fornecedor=" & Codigo, "Registro Existente", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        sCodigo = 99999
                    End If
                Else
                    drTabela.Close()
                    sCodigo = 99999
                    ' True is returned only when every source row has been inserted. Afterwards
                    ' the object holds the last copied record with the destination company.
                    IncluiDeOutraEmpresa = True
                End If
            Loop
        Catch
            MessageBox.Show(Err.Description, "Erro: IncluiDeOutraEmpresa", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        cmdInclui.Dispose()
    End Function

    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        ' The column names here must match the ones AtribuiValor reads by name. Trim removes the
        ' trailing space left when no ORDER BY is given.
        PreparaSQL = Trim("SELECT Empresa, Codigo, Nome, Endereco, Bairro, Cidade, UF, CEP, Telefone, [Telefone 2], Fax, Vendedor, CGC, [Inscricao Estadual], [Codigo da Conta], [Conta Contabil], [Data da Alteracao], Inativo FROM Fornecedor " & xCondicao & " " & xTipoOrdem)
    End Function

    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        AtualizaRecordset = False

        Dim xTamanho As Short
        xTamanho = Len(gSQL)

        If xQtdRegistro > 0 Then
            ' " TOP n" is inserted after the first six characters, which must be "SELECT". For
            ' example, "SELECT Empresa, …" becomes "SELECT TOP 1 Empresa, …".
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, xTamanho - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            ' The reader is left open on the first row for the caller to read and close.
            drTabela = cmd.ExecuteReader()

            If drTabela.Read() Then
                AtualizaRecordset = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Sub AtribuiValor()
        Dim xLocal As Short

        Try
            ' xLocal records which field was being read, so the log shows where a conversion
            ' failed. Fields before that point hold the new row, and later ones keep their old
            ' values.
            xLocal = 1
            Empresa = drTabela("Empresa")
            xLocal = 2
            Codigo = drTabela("Codigo")
            xLocal = 3
            ' Convert.ToString turns a null column into an empty string. The numeric and boolean
            ' fields are assigned directly under Option Strict Off, so a null there raises an
            ' error and is logged.
            Nome = Convert.ToString(drTabela("Nome"))
            xLocal = 4
            Endereco = Convert.ToString(drTabela("Endereco"))
            xLocal = 5
            Bairro = Convert.ToString(drTabela("Bairro"))
            xLocal = 6
            Cidade = Convert.ToString(drTabela("Cidade"))
            xLocal = 7
            UF = Convert.ToString(drTabela("UF"))
            xLocal = 8
            CEP = Convert.ToString(drTabela("CEP"))
            xLocal = 9
            Telefone = Convert.ToString(drTabela("Telefone"))
            xLocal = 10
            Telefone2 = Convert.ToString(drTabela("Telefone 2"))
            xLocal = 11
            Fax = Convert.ToString(drTabela("Fax"))
            xLocal = 12
            Vendedor = Convert.ToString(drTabela("Vendedor"))
            xLocal = 13
            CGC = Convert.ToString(drTabela("CGC"))
            xLocal = 14
            InscricaoEstadual = Convert.ToString(drTabela("Inscricao Estadual"))
            xLocal = 15
            CodigoConta = drTabela("Codigo da Conta")
            xLocal = 16
            ContaContabil = Convert.ToString(drTabela("Conta Contabil"))
            xLocal = 17
            If IsDBNull(drTabela("Data da Alteracao")) Then
                DataAlteracao = CDate("00:00:00")
            Else
                DataAlteracao = drTabela("Data da Alteracao")
            End If
            xLocal = 18
            Inativo = drTabela("Inativo")
        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
        End Try
    End Sub

    Private Function Localizar() As Boolean
        Localizar = False

        ' AtribuiValor runs while the reader is still on the found row, before it is closed.
        If AtualizaRecordset(1) Then
            Localizar = True
            AtribuiValor()
        End If

        ' The reader and command are released whether or not a row was found, so each Localizar
        ' call starts from a fresh command.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
    End Function
End Class
