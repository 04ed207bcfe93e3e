' Objetivo: Classe Mala Direta
' Data	   : 21-02-2006

Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cMalaDireta
    ''' <summary>
    ''' Current record key: LocalizarAnterior and LocalizarProximo search relative to it, and
    ''' Incluir and Alterar write it as the stored Codigo.
    ''' </summary>
    Private mCodigo As Short
    Private mNomeRazaoSocial As String
    Private mEndereco As String
    Private mBairro As String
    Private mCidade As String
    Private mUnidadeFederativa As String
    Private mCEP As String
    Private mTelefone1 As String
    ''' <summary>
    ''' When the birth-date column is DBNull, AtribuiValor stores the time-only value 00:00:00 here,
    ''' which in .NET is Date.MinValue (01/01/0001), not Nothing.
    ''' </summary>
    Private mDataNascimento As Date
    Private mCPFCNPJ As String
    Private mTelefone2 As String
    Private mFax As String
    Private mPessoaparaContato As String
    Private mEmail As String

    ''' <summary>
    ''' Set by MontaDS and kept on the object after that call returns.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' AtualizaRecordset opens it and reads its first row, AtribuiValor copies from that row, and
    ''' Localizar closes it. Its values can only be used between those steps.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Every method that runs SQL shares this one command and replaces it with a new one on each
    ''' call.
    ''' </summary>
    Private cmd As OleDbCommand

    ' Propriedades
    Public Property Codigo() As Short
        Get
            Return mCodigo
        End Get
        Set(ByVal value As Short)
            mCodigo = value
        End Set
    End Property
    Public Property NomeRazaoSocial() As String
        Get
            Return mNomeRazaoSocial
        End Get
        Set(ByVal value As String)
            mNomeRazaoSocial = value
        End Set
    End Property
    Public Property Endereco() As String
        Get
            Return mEndereco
        End Get
        Set(ByVal value As String)
            mEndereco = value
        End Set
    End Property
    Public Property Bairro() As String
        Get
            Return mBairro
        End Get
        Set(ByVal value As String)
            mBairro = value
        End Set
    End Property
    Public Property Cidade() As String
        Get
            Return mCidade
        End Get
        Set(ByVal value As String)
            mCidade = value
        End Set
    End Property
    Public Property UnidadeFederativa() As String
        Get
            Return mUnidadeFederativa
        End Get
        Set(ByVal value As String)
            mUnidadeFederativa = value
        End Set
    End Property
    Public Property CEP() As String
        Get
            Return mCEP
        End Get
        Set(ByVal value As String)
            mCEP = value
        End Set
    End Property
    Public Property Telefone1() As String
        Get
            Return mTelefone1
        End Get
        Set(ByVal value As String)
            mTelefone1 = value
        End Set
    End Property
    Public Property DataNascimento() As Date
        Get
            Return mDataNascimento
        End Get
        Set(ByVal value As Date)
            mDataNascimento = value
        End Set
    End Property
    Public Property CPFCNPJ() As String
        Get
            Return mCPFCNPJ
        End Get
        Set(ByVal value As String)
            mCPFCNPJ = value
        End Set
    End Property
    Public Property Telefone2() As String
        Get
            Return mTelefone2
        End Get
        Set(ByVal value As String)
            mTelefone2 = value
        End Set
    End Property
    Public Property Fax() As String
        Get
            Return mFax
        End Get
        Set(ByVal value As String)
            mFax = value
        End Set
    End Property
    Public Property PessoaparaContato() As String
        Get
            Return mPessoaparaContato
        End Get
        Set(ByVal value As String)
            mPessoaparaContato = value
        End Set
    End Property
    Public Property Email() As String
        Get
            Return mEmail
        End Get
        Set(ByVal value As String)
            mEmail = value
        End Set
    End Property


    ' Função: LocalizarCodigo
    ' Objetivo: Localizar pelo Código passado
    Public Function LocalizarCodigo(ByVal nCodigo As Short) As Boolean
        Dim locCodigo As Boolean = False

        ' For nCodigo = 5 the clause is " WHERE Codigo = 5", and PreparaSQL adds nothing after it
        ' because the order argument is empty.
        Dim xMascara As String = " WHERE Codigo = " & nCodigo
        gSQL = PreparaSQL(xMascara, "")

        ' Returns True only when a row was read. If no row matches, the properties keep their
        ' earlier values.
        If Localizar(1) Then
            locCodigo = True
        End If
        Return locCodigo
    End Function
    ' Função: LocalizarAnterior
    ' Objetivo: Localizar pelo Código imediatamente Anterior ao atual
    Public Function LocalizarAnterior() As Boolean
        Dim locCodigo As Boolean = False

        ' Uses the key already loaded, not a parameter. With keys 3, 5 and 9 and a current key of
        ' 7, descending order plus TOP 1 picks 5.
        Dim xMascara As String = " WHERE Codigo < " & mCodigo
        ' The descending order is what makes TOP 1 return the nearest smaller key rather than the
        ' smallest one.
        gSQL = PreparaSQL(xMascara, "ORDER BY Codigo DESC")

        If Localizar(1) Then
            locCodigo = True
        End If

        Return locCodigo
    End Function
    ' Função: LocalizarNome
    ' Objetivo: Localizar pelo Nome passado
    Public Function LocalizarNome(ByVal nNome As String) As Boolean
        Dim locCodigo As Boolean = False

        ' If several rows share the name, TOP 1 with no ORDER BY picks one of them, and which one
        ' is not fixed.
        Dim xMascara As String = " WHERE [Nome Razao Social] = " & PreparaTexto(nNome)
        gSQL = PreparaSQL(xMascara, "")

        If Localizar(1) Then
            locCodigo = True
        End If

        Return locCodigo
    End Function
    ' Função: LocalizarPrimeiro
    ' Objetivo: Localizar pelo Primeiro Codigo
    Public Function LocalizarPrimeiro() As Boolean
        Dim locCodigo As Boolean = False

        ' Rows with Codigo of zero or less are never found as the first record.
        Dim xMascara As String = " WHERE Codigo > " & 0
        gSQL = PreparaSQL(xMascara, "ORDER BY Codigo ASC")

        If Localizar(1) Then
            locCodigo = True
        End If

        Return locCodigo
    End Function
    ' Função: LocalizarProximo
    ' Objetivo: Localizar pelo Codigo imediatamente Proximo ao atual
    Public Function LocalizarProximo() As Boolean
        Dim locCodigo As Boolean = False

        ' With keys 3, 5 and 9 and a current key of 7, ascending order plus TOP 1 picks 9. With a
        ' current key of 9 nothing is found and False is returned.
        Dim xMascara As String = " WHERE Codigo > " & mCodigo
        gSQL = PreparaSQL(xMascara, "ORDER BY Codigo ASC")

        If Localizar(1) Then
            locCodigo = True
        End If

        Return locCodigo
    End Function
    ' Função: LocalizarUltimo
    ' Objetivo: Localizar pelo Ultímo Código
    Public Function LocalizarUltimo() As Boolean
        Dim locCodigo As Boolean = False

        ' Only rows below 9999 count here, so a row with a key of 9999 or more is never returned
        ' as the last record, even though Short allows keys up to 32767.
        Dim xMascara As String = " WHERE Codigo < " & 9999
        gSQL = PreparaSQL(xMascara, "ORDER BY Codigo DESC")

        If Localizar(1) Then
            locCodigo = True
        End If

        Return locCodigo
    End Function
    ' Função: Incluir
    ' Objetivo: Incluir um registro no Banco de Dados
    ' com as informações contidas nas propriedades
    Public Function Incluir() As Boolean
        Dim bResultado As Boolean = False
        Try
            gSQL = "INSERT INTO Mala_Direta ( Codigo, [Nome Razao Social], Endereco, Bairro, Cidade, "
            gSQL &= "[Unidade Federativa], CEP, [Telefone 1], [Data de Nascimento], [CPF CNPJ], "
            gSQL &= "[Telefone 2], Fax, [Pessoa para Contato], Email ) VALUES ( "
            ' Chave Primária
            sqlNumero(1, mCodigo, ", ")

            ' Demais Itens
            sqlTexto(1, mNomeRazaoSocial, ", ")
            sqlTexto(1, mEndereco, ", ")
            sqlTexto(1, mBairro, ", ")
            sqlTexto(1, mCidade, ", ")
            sqlTexto(1, mUnidadeFederativa, ", ")
            sqlTexto(1, mCEP, ", ")
            sqlTexto(1, mTelefone1, ", ")
            sqlData(1, mDataNascimento, ", ")
            sqlTexto(1, mCPFCNPJ, ", ")
            sqlTexto(1, mTelefone2, ", ")
            sqlTexto(1, mFax, ", ")
            sqlTexto(1, mPessoaparaContato, ", ")
            sqlTexto(1, mEmail, " )")

            ' ExecuteNonQuery needs gConn to be open. If it is not, or the SQL fails, the Catch
            ' shows the error text and the function returns False.
            cmd = New OleDbCommand(gSQL, gConn)
            Dim nRegAfetado As Integer = cmd.ExecuteNonQuery()

            ' Success means the database reported at least one inserted row.
            If nRegAfetado > 0 Then
                bResultado = True
            End If
        Catch
            MessageBox.Show(Err.Description, _
                "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return bResultado
    End Function
    ' Função: Alterar
    ' Objetivo: Alterar um registro no Banco de Dados
    Public Function Alterar(ByVal nCodigo As Short) As Boolean
        Dim bResultado As Boolean = False
        Try
            gSQL = "UPDATE Mala_Direta SET "
            '	Chave Primária
            sqlNumero(2, "Codigo = ", mCodigo)

            ' Demais Itens
            sqlTexto(2, ", [Nome Razao Social] = ", mNomeRazaoSocial)
            sqlTexto(2, ", Endereco = ", mEndereco)
            sqlTexto(2, ", Bairro = ", mBairro)
            sqlTexto(2, ", Cidade = ", mCidade)
            sqlTexto(2, ", [Unidade Federativa] = ", mUnidadeFederativa)
            sqlTexto(2, ", CEP = ", mCEP)
            sqlTexto(2, ", [Telefone 1] = ", mTelefone1)
            sqlData(2, ", [Data de Nascimento] = ", mDataNascimento)
            sqlTexto(2, ", [CPF CNPJ] = ", mCPFCNPJ)
            sqlTexto(2, ", [Telefone 2] = ", mTelefone2)
            sqlTexto(2, ", Fax = ", mFax)
            sqlTexto(2, ", [Pessoa para Contato] = ", mPessoaparaContato)
            sqlTexto(2, ", Email = ", mEmail)

            ' The row is chosen by the parameter, not by the Codigo property. If no row has that
            ' key, zero rows are affected and the function returns False.
            gSQL &= " WHERE Codigo = " & nCodigo
            cmd = New OleDbCommand(gSQL, gConn)
            Dim nRegAfetado As Integer = cmd.ExecuteNonQuery()
            If nRegAfetado > 0 Then
                bResultado = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        Return bResultado
    End Function
    ' Função: Excluir
    ' Objetivo: Exclui um registro no Banco de Dados
    Public Function Excluir(ByVal nCodigo As Short) As Boolean
        Dim exc As Boolean = False
        Try
            gSQL = "DELETE FROM Mala_Direta"
            ' Deletes by the parameter only. The loaded properties, including mCodigo, are left
            ' unchanged after a delete.
            gSQL &= " WHERE Codigo = " & nCodigo
            cmd = New OleDbCommand(gSQL, gConn)
            Dim nRegAfetado As Integer = cmd.ExecuteNonQuery()
            If nRegAfetado > 0 Then
                exc = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
        Return exc
    End Function
    ' Função: MontaDS
    ' Objetivo: Monta um Dataset
    ' Parametro: pSQL, SQL passado pela ferramenta de pesquisa
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As DataSet = New DataSet()

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            ' The rows go into a table named "Mala_Direta" inside the new DataSet, whatever pSQL
            ' selects.
            daTabela.Fill(ds, "Mala_Direta")
            Return ds
        Catch
            ' On an error the message is shown, and the function ends without a Return, so the
            ' caller gets Nothing instead of a DataSet.
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function
    ' Função Privada: PreparaSQL
    ' Objetivo: Montar a SQL de Pesquisa
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        Dim xSQL As String
        ' For LocalizarCodigo(5) this gives "SELECT ... FROM Mala_Direta  WHERE Codigo = 5 ". The
        ' double space is harmless to the SQL, and Trim removes the trailing space left by an
        ' empty order argument.
        xSQL = "SELECT " & "Codigo, [Nome Razao Social], Endereco, Bairro, Cidade, [Unidade Federativa], CEP, [Telefone 1], [Data de Nascimento], [CPF CNPJ], [Telefone 2], Fax, [Pessoa para Contato], Email" & " FROM Mala_Direta " & xCondicao _
            & " " & xTipoOrdem
        ' The result always begins with the six letters "SELECT", which AtualizaRecordset relies
        ' on when it inserts TOP.
        Return Trim(xSQL)
    End Function
    ' Função Privada: AtualizaRecordset
    ' Objetivo: Executa a Query e Converte os dados para o RecordSet
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        Dim objReturn As Boolean = False

        Dim mTamanho As Short

        ' Len is converted to Short, so the SQL text must stay within 32767 characters for this
        ' conversion to succeed.
        mTamanho = CShort(Len(gSQL))

        If xQtdRegistro > 0 Then
            ' Splits the text after the first six characters. "SELECT Codigo, ..." becomes "SELECT
            ' TOP 1 Codigo, ...", and the length mTamanho - 6 takes exactly the rest of the
            ' string.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, mTamanho - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            ' The reader stays open after this method returns. Localizar is the one that closes
            ' it, after AtribuiValor has read from it.
            drTabela = cmd.ExecuteReader()
            ' Only the first row is read. Because every Localizar call passes 1, the query returns
            ' at most one row anyway.
            If drTabela.Read() = True Then objReturn = True
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return objReturn
    End Function
    ' Função Privada: AtribuiValor
    ' Objetivo: Tranfere os dados do Objeto drTabela para as Propriedades
    Private Sub AtribuiValor()
        ' Each column is converted straight from the current reader row. Only the birth date is
        ' checked for DBNull below, so every other column is copied without that check.
        Me.Codigo = CShort(drTabela("Codigo"))
        Me.NomeRazaoSocial = CStr(drTabela("Nome Razao Social"))
        Me.Endereco = CStr(drTabela("Endereco"))
        Me.Bairro = CStr(drTabela("Bairro"))
        Me.Cidade = CStr(drTabela("Cidade"))
        Me.UnidadeFederativa = CStr(drTabela("Unidade Federativa"))
        Me.CEP = CStr(drTabela("CEP"))
        Me.Telefone1 = CStr(drTabela("Telefone 1"))
        If IsDBNull(drTabela("Data de Nascimento")) Then
            Me.DataNascimento = CDate("00:00:00")
        Else
            Me.DataNascimento = CDate(drTabela("Data de Nascimento"))
        End If
        Me.CPFCNPJ = CStr(drTabela("CPF CNPJ"))
        Me.Telefone2 = CStr(drTabela("Telefone 2"))
        Me.Fax = CStr(drTabela("Fax"))
        Me.PessoaparaContato = CStr(drTabela("Pessoa para Contato"))
        Me.Email = CStr(drTabela("Email"))
    End Sub
    ' Função Privada: Localizar
    ' Objetivo: Executar o SELECT do Banco de Dados e
    ' Acessar os dados e passar para o Objeto
    Private Function Localizar(ByVal xQtdRegistro As Short) As Boolean
        Dim loc As Boolean = False

        ' Properties are assigned only when a row was read, which keeps the previous record in
        ' place when a search fails.
        If AtualizaRecordset(xQtdRegistro) = True Then
            loc = True
            AtribuiValor()
        End If
        ' The reader is closed here in every case, found or not. It can be Nothing if
        ' ExecuteReader threw before assigning it.
        If Not drTabela Is Nothing Then drTabela.Close()
        ' Cancel and Dispose run after the reader is closed and its values have already been
        ' copied into the properties.
        cmd.Cancel()
        cmd.Dispose()
        Return loc
    End Function
End Class
