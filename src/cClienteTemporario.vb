Imports System.Windows.Forms

Public Class cClienteTemporario
    ''' <summary>
    ''' Key fields of the row: every Localizar method filters on company and code, and
    ''' LocalizarAnterior, LocalizarProximo, LocalizarPrimeiro and ProximoCodigo read mEmpresa and
    ''' mCodigo directly, so these must be set before calling them.
    ''' </summary>
    Private mEmpresa As Integer
    Private mCodigo As Integer
    Private mRazaoSocial As String
    Private mEndereco As String
    Private mBairro As String
    Private mCidade As String
    Private mUF As String
    Private mCEP As String
    Private mTelefone As String
    Private mCNPJ As String
    Private mInscricaoEstadual As String
    Private mCPF As String
    Private mIdentidade As String
    Private mOrgaoEmissor As String
    Private mCodigoDefinitivo As Integer

    '- DbDataAdapter: Representa um conjunto de comandos de dados e uma conexão de banco de 
    '                 dados que são usados para preencher o DataSet e atualizar a base de dados
    Private daTabela As OleDb.OleDbDataAdapter

    '- Permite ler uma seqência de linhas da base de dados. Os dados são obtidos sequencialmente
    Dim drTabela As OleDb.OleDbDataReader

    '- Permite efetuar o acesso aos dados da base 
    Private cmd As OleDb.OleDbCommand

    Public Property Empresa() As Integer
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Integer)
            mEmpresa = Value
        End Set
    End Property
    Public Property Codigo() As Integer
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Integer)
            mCodigo = Value
        End Set
    End Property
    Public Property RazaoSocial() As String
        Get
            RazaoSocial = mRazaoSocial
        End Get
        Set(ByVal Value As String)
            mRazaoSocial = Value
        End Set
    End Property
    Public Property Endereco() As String
        Get
            Endereco = mEndereco
        End Get
        Set(ByVal Value As String)
            mEndereco = Value
        End Set
    End Property
    Public Property Bairro() As String
        Get
            Bairro = mBairro
        End Get
        Set(ByVal Value As String)
            mBairro = Value
        End Set
    End Property
    Public Property Cidade() As String
        Get
            Cidade = mCidade
        End Get
        Set(ByVal Value As String)
            mCidade = Value
        End Set
    End Property
    Public Property UF() As String
        Get
            UF = mUF
        End Get
        Set(ByVal Value As String)
            mUF = Value
        End Set
    End Property
    Public Property CEP() As String
        Get
            CEP = mCEP
        End Get
        Set(ByVal Value As String)
            mCEP = Value
        End Set
    End Property
    Public Property Telefone() As String
        Get
            Telefone = mTelefone
        End Get
        Set(ByVal Value As String)
            mTelefone = Value
        End Set
    End Property
    Public Property CNPJ() As String
        Get
            CNPJ = mCNPJ
        End Get
        Set(ByVal Value As String)
            mCNPJ = Value
        End Set
    End Property
    Public Property InscricaoEstadual() As String
        Get
            InscricaoEstadual = mInscricaoEstadual
        End Get
        Set(ByVal Value As String)
            mInscricaoEstadual = Value
        End Set
    End Property
    Public Property CPF() As String
        Get
            CPF = mCPF
        End Get
        Set(ByVal Value As String)
            mCPF = Value
        End Set
    End Property
    Public Property Identidade() As String
        Get
            Identidade = mIdentidade
        End Get
        Set(ByVal Value As String)
            mIdentidade = Value
        End Set
    End Property
    Public Property OrgaoEmissor() As String
        Get
            OrgaoEmissor = mOrgaoEmissor
        End Get
        Set(ByVal Value As String)
            mOrgaoEmissor = Value
        End Set
    End Property
    Public Property CodigoDefinitivo() As Integer
        Get
            CodigoDefinitivo = mCodigoDefinitivo
        End Get
        Set(ByVal Value As Integer)
            mCodigoDefinitivo = Value
        End Set
    End Property
    ''' <summary>
    ''' pEmpresa and pCodigo are the row's current key, so the SET list can also change Empresa and
    ''' Codigo and renumber the row. Returns True only when at least one row was updated; no match
    ''' or an exception is logged and returns False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Integer, ByVal pCodigo As Integer) As Boolean
        Alterar = False
        Try
            ' gSQL is built piece by piece: each sqlNumero or sqlTexto call extends it, with the
            ' column label passed before the value because the first argument is 2.
            gSQL = "UPDATE ClienteTemporario SET "
            Call sqlNumero(2, "Empresa = ", mEmpresa)
            Call sqlNumero(2, ", Codigo = ", mCodigo)
            Call sqlTexto(2, ", [Razao Social] = ", mRazaoSocial)
            Call sqlTexto(2, ", Endereco = ", mEndereco)
            Call sqlTexto(2, ", Bairro = ", mBairro)
            Call sqlTexto(2, ", Cidade = ", mCidade)
            Call sqlTexto(2, ", UF = ", mUF)
            Call sqlTexto(2, ", CEP = ", mCEP)
            Call sqlTexto(2, ", Telefone = ", mTelefone)
            Call sqlTexto(2, ", CNPJ = ", mCNPJ)
            Call sqlTexto(2, ", [Inscricao Estadual] = ", mInscricaoEstadual)
            Call sqlTexto(2, ", CPF = ", mCPF)
            Call sqlTexto(2, ", Identidade = ", mIdentidade)
            Call sqlTexto(2, ", [Orgao Emissor] = ", mOrgaoEmissor)
            Call sqlNumero(2, ", [Codigo Definitivo] = ", mCodigoDefinitivo)
            ' The WHERE clause uses the parameters, not the fields, so the row is found by its old
            ' key even after the fields were edited.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Codigo = " & pCodigo
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar", Err.Description, gSQL)
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Deletes the single row matching company and code. A key that matches nothing is logged and
    ''' returns False, the same as a database error.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Integer, ByVal pCodigo As Integer) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM ClienteTemporario"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Codigo = " & pCodigo
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Excluir - Não foi possível excluir", Err.Description, gSQL)
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Inserts all fifteen fields as a new row. Here the first argument to the helpers is 1, so
    ''' each value comes first and its trailing separator second.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO ClienteTemporario ( Empresa, Codigo, [Razao Social], Endereco, Bairro, Cidade, "
            gSQL &= "UF, CEP, Telefone, CNPJ, [Inscricao Estadual], CPF, "
            gSQL &= "Identidade, [Orgao Emissor], [Codigo Definitivo] ) VALUES ( "
            Call sqlNumero(1, mEmpresa, ", ")
            Call sqlNumero(1, mCodigo, ", ")
            Call sqlTexto(1, mRazaoSocial, ", ")
            Call sqlTexto(1, mEndereco, ", ")
            Call sqlTexto(1, mBairro, ", ")
            Call sqlTexto(1, mCidade, ", ")
            Call sqlTexto(1, mUF, ", ")
            Call sqlTexto(1, mCEP, ", ")
            Call sqlTexto(1, mTelefone, ", ")
            Call sqlTexto(1, mCNPJ, ", ")
            Call sqlTexto(1, mInscricaoEstadual, ", ")
            Call sqlTexto(1, mCPF, ", ")
            Call sqlTexto(1, mIdentidade, ", ")
            Call sqlTexto(1, mOrgaoEmissor, ", ")
            ' The last value closes the VALUES list with " )" instead of a comma.
            Call sqlNumero(1, mCodigoDefinitivo, " )")
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir", Err.Description, gSQL)
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Moves to the nearest lower code within the same company. It uses descending order plus Top
    ''' 1. With codes 3, 4 and 7 and a current code of 5, it loads 4. It returns False and leaves
    ''' the fields unchanged when no lower code exists.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim mCondicao As String
        mCondicao = " WHERE Empresa = " & mEmpresa & " AND Codigo < " & mCodigo
        LocalizarAnterior = False
        ' gSQL must hold the finished SELECT before Localizar runs, because Localizar reads and
        ' rewrites that shared variable.
        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo DESC")
        LocalizarAnterior = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Loads the row with this exact key into the fields. It returns False when there is none.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Integer, ByVal pCodigo As Integer) As Boolean
        Dim mCondicao As String
        mCondicao = " WHERE Empresa = " & pEmpresa & " AND Codigo = " & pCodigo
        LocalizarCodigo = False
        gSQL = PreparaSQL(mCondicao, "")
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Exact equality on Razao Social within the company. If several rows share the name, no order
    ''' is given, so which one Top 1 returns is up to the database.
    ''' </summary>
    Public Function LocalizarNome(ByVal pEmpresa As Integer, ByVal pNome As String) As Boolean
        Const mTipoOrdem = ""
        Dim mCondicao As String
        mCondicao = " WHERE Empresa = " & pEmpresa & " AND [Razao Social] = " & PreparaTexto(pNome)
        LocalizarNome = False
        gSQL = PreparaSQL(mCondicao, mTipoOrdem)
        LocalizarNome = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Uses the current mEmpresa, so Empresa must be set first. It loads the lowest code.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim mCondicao As String
        mCondicao = " WHERE Empresa = " & mEmpresa
        LocalizarPrimeiro = False
        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)
    End Function
    ''' <summary>
    ''' Mirror of LocalizarAnterior. It uses ascending order, so with codes 3, 4 and 7 and a current
    ''' code of 5, it loads 7.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim mCondicao As String
        mCondicao = " WHERE Empresa = " & mEmpresa & " AND Codigo > " & mCodigo
        LocalizarProximo = False
        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo ASC")
        LocalizarProximo = Localizar(1, True, True, True)
    End Function
    ''' <summary>
    ''' Unlike LocalizarPrimeiro, it takes the company as a parameter. The descending order with Top
    ''' 1 loads the highest code.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Integer) As Boolean
        Dim mCondicao As String
        mCondicao = " WHERE Empresa = " & pEmpresa
        LocalizarUltimo = False
        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo DESC")
        LocalizarUltimo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Fills a DataSet table named ClienteTemporario from any SELECT the caller supplies. On
    ''' failure it shows a message box, and the function returns Nothing because MontaDS is never
    ''' assigned on that path.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        '- Permite montar um DataSet da ClienteTemporario
        Dim mDataSet As New DataSet
        Try
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(mDataSet, "ClienteTemporario")
            MontaDS = mDataSet
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest code in the company plus one. If the highest is 7 it returns 8; if the
    ''' company has no rows it keeps the initial 1.
    ''' </summary>
    Public Function ProximoCodigo() As Integer
        '- Fornece o próximo código disponível
        Dim mCondicao As String
        mCondicao = " WHERE Empresa = " & mEmpresa
        ProximoCodigo = 1
        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo DESC")
        ' It reads the record but does not load it into the fields, which keeps the current
        ' record's values. It passes pFecha False so the reader stays open for the Item read
        ' below.
        If Localizar(1, True, False, False) Then
            ProximoCodigo = drTabela.Item("Codigo") + 1
        End If
        ' Because Localizar was told not to close, this method must close the reader and dispose
        ' the command itself.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Copies the reader's current row into the fields through the properties. It must run only
    ''' after a successful Read. The reader takes column names without the brackets that the SQL
    ''' text needs.
    ''' </summary>
    Private Sub AtribuiValor()
        '- Permite atribuir valores das variáveis
        Empresa = drTabela.Item("Empresa")
        Codigo = drTabela.Item("Codigo")
        RazaoSocial = drTabela.Item("Razao Social")
        Endereco = drTabela.Item("Endereco")
        Bairro = drTabela.Item("Bairro")
        Cidade = drTabela.Item("Cidade")
        UF = drTabela.Item("UF")
        CEP = drTabela.Item("CEP")
        Telefone = drTabela.Item("Telefone")
        CNPJ = drTabela.Item("CNPJ")
        InscricaoEstadual = drTabela.Item("Inscricao Estadual")
        CPF = drTabela.Item("CPF")
        Identidade = drTabela.Item("Identidade")
        OrgaoEmissor = drTabela.Item("Orgao Emissor")
        CodigoDefinitivo = drTabela.Item("Codigo Definitivo")
    End Sub

    ''' <summary>
    ''' Runs the SELECT in gSQL. pQtdRegistro limits the rows, pLeRegistro asks for the first row to
    ''' be read, and pAtribuiValor copies that row into the fields. pFecha closes the reader
    ''' afterwards. The result is True when the first row was read, or when the query simply ran if
    ''' no read was requested.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim mTamComando As Short
        Localizar = False
        ' Length is taken before the Top insertion, so the slice below covers exactly the original
        ' text after "SELECT".
        mTamComando = Len(gSQL)
        '- Prepara Top
        If pQtdRegistro > 0 Then
            ' Splices the row limit in after the first six characters. "SELECT Empresa, ..."
            ' becomes "SELECT Top 1 Empresa, ...". This relies on gSQL starting with SELECT, as
            ' PreparaSQL guarantees.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, mTamComando - 6)
        End If
        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then
                    If pAtribuiValor Then Call AtribuiValor()
                    Localizar = True
                End If
            Else
                Localizar = True
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Localizar - Erro inesperado", Err.Description, gSQL)
        Finally
            ' With pFecha False the reader is left open on its row, and the caller becomes
            ' responsible for closing it and the command.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Builds the column list shared by every lookup, then appends the condition and the ordering.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim mSQL As String
        '- Prepara uma SQL
        mSQL = Trim("SELECT Empresa," _
                    & " Codigo," _
                    & " [Razao Social]," _
                    & " Endereco," _
                    & " Bairro," _
                    & " Cidade," _
                    & " UF," _
                    & " CEP," _
                    & " Telefone," _
                    & " CNPJ," _
                    & " [Inscricao Estadual]," _
                    & " CPF," _
                    & " Identidade," _
                    & " [Orgao Emissor]," _
                    & " [Codigo Definitivo]" _
                    & " FROM ClienteTemporario " _
                    & pCondicao & " " _
                    & pTipoOrdem)
        ' Trim removes the trailing space left when the ordering is empty. For example,
        ' LocalizarCodigo's query ends with "Codigo = 5" rather than "Codigo = 5 ".
        PreparaSQL = mSQL
    End Function
End Class
