Imports System.Data.OleDb
Imports CadastroDLL.FuncoesDiversas


Public Class cFuncionario

    ''' <summary>
    ''' Values of one employee record held in memory. Each m field maps to one column of the
    ''' Funcionario table. Incluir, Alterar, AtribuiValor and PreparaSQL all list these columns in
    ''' the same order, so adding a field means editing all four.
    ''' </summary>
    Private mEmpresa As Short
    Private mCodigo As Short
    Private mNome As String
    Private mEndereco As String
    Private mBairro As String
    Private mCidade As String
    Private mUF As String
    Private mCEP As String
    Private mCPF As String
    Private mIdentidade As String
    Private mOrgaoEmissor As String
    Private mTelefone As String
    Private mCargo As String
    Private mSituacao As String
    ''' <summary>
    ''' Three parallel sets of personal-contact fields, suffixed 1 to 3, stored in the bracketed
    ''' "[Pessoal ... n]" columns. The suffix ties each name, address, district, city, phone and
    ''' relationship to the same contact.
    ''' </summary>
    Private mPessoalBairro1 As String
    Private mPessoalCidade1 As String
    Private mPessoalEndereco1 As String
    Private mPessoalNome1 As String
    Private mPessoalTelefone1 As String
    Private mPessoalGrauRelacionamento1 As String
    Private mPessoalNome2 As String
    Private mPessoalEndereco2 As String
    Private mPessoalBairro2 As String
    Private mPessoalCidade2 As String
    Private mPessoalTelefone2 As String
    Private mPessoalGrauRelacionamento2 As String
    Private mPessoalNome3 As String
    Private mPessoalEndereco3 As String
    Private mPessoalBairro3 As String
    Private mPessoalCidade3 As String
    Private mPessoalTelefone3 As String
    Private mPessoalGrauRelacionamento3 As String
    Private mPIS As String
    Private mCarteiraTrabalho As String
    Private mSerieCarteiraTrabalho As String
    Private mCNH As String
    Private mTituloEleitor As String
    Private mNumeroReservista As String
    Private mSexo As String
    Private mGrauInstrucao As String
    ''' <summary>
    ''' For these three dates, AtribuiValor stores CDate("00:00:00") when the column is DBNull.
    ''' After a lookup, a midnight time-only value therefore stands for "no date".
    ''' </summary>
    Private mDataNascimento As Date
    Private mDataAdmissao As Date
    Private mDataDemissao As Date
    Private mEstadoCivil As String
    Private mDependente As Short
    ''' <summary>
    ''' The only Decimal field; both Incluir and Alterar pass it to sqlValor rather than sqlNumero.
    ''' </summary>
    Private mSalarioBase As Decimal
    ''' <summary>
    ''' The five flags below are passed to sqlBoolean on insert and update, and read back from the
    ''' row without a DBNull check.
    ''' </summary>
    Private mAdicionalPericulosidade As Boolean
    Private mAdicionalNoturno As Boolean
    Private mCestaBasica As Boolean
    Private mValeTransporte As Boolean
    Private mSeguroVida As Boolean
    Private mPeriodo As Short
    Private mSenha As String
    Private mCodigoUsuario As Short

    ''' <summary>
    ''' Adapter created by the last MontaDS call; it is kept in this field and replaced on each
    ''' call.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Reader opened by AtualizaRecordset and read by AtribuiValor. Localizar closes it, so it is
    ''' only usable between those two calls.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Shared by every data method. Each one assigns a new command here and disposes it in its
    ''' Finally block, so two of these methods must not run at once on the same instance.
    ''' </summary>
    Private cmd As OleDbCommand


#Region " PROPRIEDADES "

    ''' <summary>
    ''' Empresa and Codigo together form the key that every lookup, update and delete filters on.
    ''' </summary>
    Public Property Empresa() As Short
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property Codigo() As Short
        Get
            Return mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property

    Public Property Nome() As String
        Get
            Return mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property

    Public Property Endereco() As String
        Get
            Return mEndereco
        End Get
        Set(ByVal Value As String)
            mEndereco = Value
        End Set
    End Property

    Public Property Bairro() As String
        Get
            Return mBairro
        End Get
        Set(ByVal Value As String)
            mBairro = Value
        End Set
    End Property

    Public Property Cidade() As String
        Get
            Return mCidade
        End Get
        Set(ByVal Value As String)
            mCidade = Value
        End Set
    End Property

    Public Property UF() As String
        Get
            Return mUF
        End Get
        Set(ByVal Value As String)
            mUF = Value
        End Set
    End Property

    Public Property CEP() As String
        Get
            Return mCEP
        End Get
        Set(ByVal Value As String)
            mCEP = Value
        End Set
    End Property

    Public Property CPF() As String
        Get
            Return mCPF
        End Get
        Set(ByVal Value As String)
            mCPF = Value
        End Set
    End Property

    Public Property Identidade() As String
        Get
            Return mIdentidade
        End Get
        Set(ByVal Value As String)
            mIdentidade = Value
        End Set
    End Property

    Public Property OrgaoEmissor() As String
        Get
            Return mOrgaoEmissor
        End Get
        Set(ByVal Value As String)
            mOrgaoEmissor = Value
        End Set
    End Property

    Public Property Telefone() As String
        Get
            Return mTelefone
        End Get
        Set(ByVal Value As String)
            mTelefone = Value
        End Set
    End Property

    Public Property Cargo() As String
        Get
            Return mCargo
        End Get
        Set(ByVal Value As String)
            mCargo = Value
        End Set
    End Property

    Public Property Situacao() As String
        Get
            Return mSituacao
        End Get
        Set(ByVal Value As String)
            mSituacao = Value
        End Set
    End Property

    Public Property PessoalBairro1() As String
        Get
            Return mPessoalBairro1
        End Get
        Set(ByVal Value As String)
            mPessoalBairro1 = Value
        End Set
    End Property

    Public Property PessoalCidade1() As String
        Get
            Return mPessoalCidade1
        End Get
        Set(ByVal Value As String)
            mPessoalCidade1 = Value
        End Set
    End Property

    Public Property PessoalEndereco1() As String
        Get
            Return mPessoalEndereco1
        End Get
        Set(ByVal Value As String)
            mPessoalEndereco1 = Value
        End Set
    End Property

    Public Property PessoalNome1() As String
        Get
            Return mPessoalNome1
        End Get
        Set(ByVal Value As String)
            mPessoalNome1 = Value
        End Set
    End Property

    Public Property PessoalTelefone1() As String
        Get
            Return mPessoalTelefone1
        End Get
        Set(ByVal Value As String)
            mPessoalTelefone1 = Value
        End Set
    End Property

    Public Property PessoalGrauRelacionamento1() As String
        Get
            Return mPessoalGrauRelacionamento1
        End Get
        Set(ByVal Value As String)
            mPessoalGrauRelacionamento1 = Value
        End Set
    End Property

    Public Property PessoalNome2() As String
        Get
            Return mPessoalNome2
        End Get
        Set(ByVal Value As String)
            mPessoalNome2 = Value
        End Set
    End Property

    Public Property PessoalEndereco2() As String
        Get
            Return mPessoalEndereco2
        End Get
        Set(ByVal Value As String)
            mPessoalEndereco2 = Value
        End Set
    End Property

    Public Property PessoalBairro2() As String
        Get
            Return mPessoalBairro2
        End Get
        Set(ByVal Value As String)
            mPessoalBairro2 = Value
        End Set
    End Property

    Public Property PessoalCidade2() As String
        Get
            Return mPessoalCidade2
        End Get
        Set(ByVal Value As String)
            mPessoalCidade2 = Value
        End Set
    End Property

    Public Property PessoalTelefone2() As String
        Get
            Return mPessoalTelefone2
        End Get
        Set(ByVal Value As String)
            mPessoalTelefone2 = Value
        End Set
    End Property

    Public Property PessoalGrauRelacionamento2() As String
        Get
            Return mPessoalGrauRelacionamento2
        End Get
        Set(ByVal Value As String)
            mPessoalGrauRelacionamento2 = Value
        End Set
    End Property

    Public Property PessoalNome3() As String
        Get
            Return mPessoalNome3
        End Get
        Set(ByVal Value As String)
            mPessoalNome3 = Value
        End Set
    End Property

    Public Property PessoalEndereco3() As String
        Get
            Return mPessoalEndereco3
        End Get
        Set(ByVal Value As String)
            mPessoalEndereco3 = Value
        End Set
    End Property

    Public Property PessoalBairro3() As String
        Get
            Return mPessoalBairro3
        End Get
        Set(ByVal Value As String)
            mPessoalBairro3 = Value
        End Set
    End Property

    Public Property PessoalCidade3() As String
        Get
            Return mPessoalCidade3
        End Get
        Set(ByVal Value As String)
            mPessoalCidade3 = Value
        End Set
    End Property

    Public Property PessoalTelefone3() As String
        Get
            Return mPessoalTelefone3
        End Get
        Set(ByVal Value As String)
            mPessoalTelefone3 = Value
        End Set
    End Property

    Public Property PessoalGrauRelacionamento3() As String
        Get
            Return mPessoalGrauRelacionamento3
        End Get
        Set(ByVal Value As String)
            mPessoalGrauRelacionamento3 = Value
        End Set
    End Property

    Public Property PIS() As String
        Get
            Return mPIS
        End Get
        Set(ByVal Value As String)
            mPIS = Value
        End Set
    End Property

    Public Property CarteiraTrabalho() As String
        Get
            Return mCarteiraTrabalho
        End Get
        Set(ByVal Value As String)
            mCarteiraTrabalho = Value
        End Set
    End Property

    Public Property SerieCarteiraTrabalho() As String
        Get
            Return mSerieCarteiraTrabalho
        End Get
        Set(ByVal Value As String)
            mSerieCarteiraTrabalho = Value
        End Set
    End Property

    Public Property CNH() As String
        Get
            Return mCNH
        End Get
        Set(ByVal Value As String)
            mCNH = Value
        End Set
    End Property

    Public Property TituloEleitor() As String
        Get
            Return mTituloEleitor
        End Get
        Set(ByVal Value As String)
            mTituloEleitor = Value
        End Set
    End Property

    Public Property NumeroReservista() As String
        Get
            Return mNumeroReservista
        End Get
        Set(ByVal Value As String)
            mNumeroReservista = Value
        End Set
    End Property

    Public Property Sexo() As String
        Get
            Return mSexo
        End Get
        Set(ByVal Value As String)
            mSexo = Value
        End Set
    End Property

    Public Property GrauInstrucao() As String
        Get
            Return mGrauInstrucao
        End Get
        Set(ByVal Value As String)
            mGrauInstrucao = Value
        End Set
    End Property

    Public Property DataNascimento() As Date
        Get
            Return mDataNascimento
        End Get
        Set(ByVal Value As Date)
            mDataNascimento = Value
        End Set
    End Property

    Public Property DataAdmissao() As Date
        Get
            Return mDataAdmissao
        End Get
        Set(ByVal Value As Date)
            mDataAdmissao = Value
        End Set
    End Property

    Public Property DataDemissao() As Date
        Get
            Return mDataDemissao
        End Get
        Set(ByVal Value As Date)
            mDataDemissao = Value
        End Set
    End Property

    Public Property EstadoCivil() As String
        Get
            Return mEstadoCivil
        End Get
        Set(ByVal Value As String)
            mEstadoCivil = Value
        End Set
    End Property

    Public Property Dependente() As Short
        Get
            Return mDependente
        End Get
        Set(ByVal Value As Short)
            mDependente = Value
        End Set
    End Property

    Public Property SalarioBase() As Decimal
        Get
            Return mSalarioBase
        End Get
        Set(ByVal Value As Decimal)
            mSalarioBase = Value
        End Set
    End Property

    Public Property AdicionalPericulosidade() As Boolean
        Get
            Return mAdicionalPericulosidade
        End Get
        Set(ByVal Value As Boolean)
            mAdicionalPericulosidade = Value
        End Set
    End Property

    Public Property AdicionalNoturno() As Boolean
        Get
            Return mAdicionalNoturno
        End Get
        Set(ByVal Value As Boolean)
            mAdicionalNoturno = Value
        End Set
    End Property

    Public Property CestaBasica() As Boolean
        Get
            Return mCestaBasica
        End Get
        Set(ByVal Value As Boolean)
            mCestaBasica = Value
        End Set
    End Property

    Public Property ValeTransporte() As Boolean
        Get
            Return mValeTransporte
        End Get
        Set(ByVal Value As Boolean)
            mValeTransporte = Value
        End Set
    End Property

    Public Property SeguroVida() As Boolean
        Get
            Return mSeguroVida
        End Get
        Set(ByVal Value As Boolean)
            mSeguroVida = Value
        End Set
    End Property

    Public Property Periodo() As Short
        Get
            Return mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
        End Set
    End Property

    Public Property Senha() As String
        Get
            Return mSenha
        End Get
        Set(ByVal Value As String)
            mSenha = Value
        End Set
    End Property

    Public Property CodigoUsuario() As Short
        Get
            Return mCodigoUsuario
        End Get
        Set(ByVal Value As Short)
            mCodigoUsuario = Value
        End Set
    End Property

#End Region

#Region " METODOS "

    ''' <summary>
    ''' Writes every in-memory field over the row whose key is nEmpresa and nCodigo. Because the SET
    ''' list also includes Empresa and Codigo from the fields, passing the old key here while the
    ''' fields hold new values moves the record to a new key. Returns True when at least one row
    ''' changed, and False when no row matched or an error occurred.
    ''' </summary>
    Public Function Alterar(ByVal nEmpresa As Short, ByVal nCodigo As Short) As Boolean

        ' Default result, kept if the command fails or matches no row.
        Alterar = False

        Try

            ' The statement is built in the shared gSQL string. Each sql* helper call gets mode 2
            ' and the text that goes before the value. Only the first prefix lacks a leading
            ' comma, so the call order must keep "Empresa = " first for the SET list to be valid.
            gSQL = "UPDATE Funcionario SET "
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlNumero(2, ", Codigo = ", mCodigo)
            sqlTexto(2, ", Nome = ", mNome)
            sqlTexto(2, ", Endereco = ", mEndereco)
            sqlTexto(2, ", Bairro = ", mBairro)
            sqlTexto(2, ", Cidade = ", mCidade)
            sqlTexto(2, ", UF = ", mUF)
            sqlTexto(2, ", CEP = ", mCEP)
            sqlTexto(2, ", CPF = ", mCPF)
            sqlTexto(2, ", Identidade = ", mIdentidade)
            sqlTexto(2, ", [Orgao Emissor] = ", mOrgaoEmissor)
            sqlTexto(2, ", Telefone = ", mTelefone)
            sqlTexto(2, ", Cargo = ", mCargo)
            sqlTexto(2, ", Situacao = ", mSituacao)
            sqlTexto(2, ", [Pessoal Bairro 1] = ", mPessoalBairro1)
            sqlTexto(2, ", [Pessoal Cidade 1] = ", mPessoalCidade1)
            sqlTexto(2, ", [Pessoal Endereco 1] = ", mPessoalEndereco1)
            sqlTexto(2, ", [Pessoal Nome 1] = ", mPessoalNome1)
            sqlTexto(2, ", [Pessoal Telefone 1] = ", mPessoalTelefone1)
            sqlTexto(2, ", [Pessoal Grau Relacionamento 1] = ", mPessoalGrauRelacionamento1)
            sqlTexto(2, ", [Pessoal Nome 2] = ", mPessoalNome2)
            sqlTexto(2, ", [Pessoal Endereco 2] = ", mPessoalEndereco2)
            sqlTexto(2, ", [Pessoal Bairro 2] = ", mPessoalBairro2)
            sqlTexto(2, ", [Pessoal Cidade 2] = ", mPessoalCidade2)
            sqlTexto(2, ", [Pessoal Telefone 2] = ", mPessoalTelefone2)
            sqlTexto(2, ", [Pessoal Grau Relacionamento 2] = ", mPessoalGrauRelacionamento2)
            sqlTexto(2, ", [Pessoal Nome 3] = ", mPessoalNome3)
            sqlTexto(2, ", [Pessoal Endereco 3] = ", mPessoalEndereco3)
            sqlTexto(2, ", [Pessoal Bairro 3] = ", mPessoalBairro3)
            sqlTexto(2, ", [Pessoal Cidade 3] = ", mPessoalCidade3)
            sqlTexto(2, ", [Pessoal Telefone 3] = ", mPessoalTelefone3)
            sqlTexto(2, ", [Pessoal Grau Relacionamento 3] = ", mPessoalGrauRelacionamento3)
            sqlTexto(2, ", PIS = ", mPIS)
            sqlTexto(2, ", [Carteira de Trabalho] = ", mCarteiraTrabalho)
            sqlTexto(2, ", [Serie da Carteira de Trabalho] = ", mSerieCarteiraTrabalho)
            sqlTexto(2, ", CNH = ", mCNH)
            sqlTexto(2, ", [Titulo de Eleitor] = ", mTituloEleitor)
            sqlTexto(2, ", [Numero da Reservista] = ", mNumeroReservista)
            sqlTexto(2, ", Sexo = ", mSexo)
            sqlTexto(2, ", [Grau de Instrucao] = ", mGrauInstrucao)
            sqlData(2, ", [Data de Nascimento] = ", mDataNascimento)
            sqlData(2, ", [Data de Admissao] = ", mDataAdmissao)
            sqlData(2, ", [Data de Demissao] = ", mDataDemissao)
            sqlTexto(2, ", [Estado Civil] = ", mEstadoCivil)
            sqlNumero(2, ", Dependente = ", mDependente)
            sqlValor(2, ", [Salario Base] = ", mSalarioBase)
            sqlBoolean(2, ", [Adicional de Periculosidade] = ", mAdicionalPericulosidade)
            sqlBoolean(2, ", [Adicional Noturno] = ", mAdicionalNoturno)
            sqlBoolean(2, ", [Cesta Basica] = ", mCestaBasica)
            sqlBoolean(2, ", [Vale Transporte] = ", mValeTransporte)
            sqlBoolean(2, ", [Seguro de Vida] = ", mSeguroVida)
            sqlNumero(2, ", Periodo = ", mPeriodo)
            sqlTexto(2, ", Senha = ", mSenha)
            sqlNumero(2, ", [Codigo do Usuario] = ", mCodigoUsuario)
            ' Key values are concatenated as plain numbers. For nEmpresa 1 and nCodigo 25, the
            ' tail is " WHERE Empresa = 1 AND Codigo = 25".
            gSQL &= " WHERE Empresa = " & nEmpresa
            gSQL &= " AND Codigo = " & nCodigo

            ' Runs on the shared gConn connection, which must already be open; nothing in this
            ' class opens or closes it.
            cmd = New OleDbCommand(gSQL, gConn)

            ' ExecuteNonQuery returns the number of affected rows. Zero means no row had that key,
            ' which leaves the result False without any message.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If

        Catch
            ' Any exception from building or running the statement ends here. The error text is
            ' shown to the user and the function returns False, so callers only see the Boolean.
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on success and failure alike, releasing the command held in the shared cmd
            ' field.
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Removes the row with the given key, independent of the in-memory fields, which keep their
    ''' values after the deletion. Returns True only when a row was actually deleted.
    ''' </summary>
    Public Function Excluir(ByVal nEmpresa As Short, ByVal nCodigo As Short) As Boolean

        Excluir = False

        Try

            gSQL = "DELETE FROM Funcionario"
            gSQL &= " WHERE Empresa = " & nEmpresa
            gSQL &= " AND Codigo = " & nCodigo

            cmd = New OleDbCommand(gSQL, gConn)

            ' A key with no row deletes nothing and returns False silently. Errors show a message
            ' box and also return False.
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Inserts a new row from the current field values. The key comes from mEmpresa and mCodigo, so
    ''' both must be set before calling. Returns True when the insert affected a row.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try

            ' The column list here and the value calls below must stay in exactly the same order,
            ' because the database matches values to columns by position only.
            gSQL = "INSERT INTO Funcionario ( Empresa, Codigo, Nome, Endereco, Bairro, "
            gSQL &= "Cidade, UF, CEP, CPF, Identidade, "
            gSQL &= "[Orgao Emissor], Telefone, Cargo, Situacao, [Pessoal Bairro 1], "
            gSQL &= "[Pessoal Cidade 1], [Pessoal Endereco 1], [Pessoal Nome 1], [Pessoal Telefone 1], [Pessoal Grau Relacionamento 1], "
            gSQL &= "[Pessoal Nome 2], [Pessoal Endereco 2], [Pessoal Bairro 2], [Pessoal Cidade 2], [Pessoal Telefone 2], "
            gSQL &= "[Pessoal Grau Relacionamento 2], [Pessoal Nome 3], [Pessoal Endereco 3], [Pessoal Bairro 3], [Pessoal Cidade 3], "
            gSQL &= "[Pessoal Telefone 3], [Pessoal Grau Relacionamento 3], PIS, [Carteira de Trabalho], [Serie da Carteira de Trabalho], "
            gSQL &= "CNH, [Titulo de Eleitor], [Numero da Reservista], Sexo, [Grau de Instrucao], "
            gSQL &= "[Data de Nascimento], [Data de Admissao], [Data de Demissao], [Estado Civil], Dependente, "
            gSQL &= "[Salario Base], [Adicional de Periculosidade], [Adicional Noturno], [Cesta Basica], [Vale Transporte], "
            gSQL &= "[Seguro de Vida], Periodo, Senha, [Codigo do Usuario] ) VALUES ( "

            ' Mode 1 passes the value first and the text that follows it second, the reverse of
            ' Alterar's mode 2 calls. Every value is followed by ", " except the last one.
            sqlNumero(1, mEmpresa, ", ")
            sqlNumero(1, mCodigo, ", ")
            sqlTexto(1, mNome, ", ")
            sqlTexto(1, mEndereco, ", ")
            sqlTexto(1, mBairro, ", ")
            sqlTexto(1, mCidade, ", ")
            sqlTexto(1, mUF, ", ")
            sqlTexto(1, mCEP, ", ")
            sqlTexto(1, mCPF, ", ")
            sqlTexto(1, mIdentidade, ", ")
            sqlTexto(1, mOrgaoEmissor, ", ")
            sqlTexto(1, mTelefone, ", ")
            sqlTexto(1, mCargo, ", ")
            sqlTexto(1, mSituacao, ", ")
            sqlTexto(1, mPessoalBairro1, ", ")
            sqlTexto(1, mPessoalCidade1, ", ")
            sqlTexto(1, mPessoalEndereco1, ", ")
            sqlTexto(1, mPessoalNome1, ", ")
            sqlTexto(1, mPessoalTelefone1, ", ")
            sqlTexto(1, mPessoalGrauRelacionamento1, ", ")
            sqlTexto(1, mPessoalNome2, ", ")
            sqlTexto(1, mPessoalEndereco2, ", ")
            sqlTexto(1, mPessoalBairro2, ", ")
            sqlTexto(1, mPessoalCidade2, ", ")
            sqlTexto(1, mPessoalTelefone2, ", ")
            sqlTexto(1, mPessoalGrauRelacionamento2, ", ")
            sqlTexto(1, mPessoalNome3, ", ")
            sqlTexto(1, mPessoalEndereco3, ", ")
            sqlTexto(1, mPessoalBairro3, ", ")
            sqlTexto(1, mPessoalCidade3, ", ")
            sqlTexto(1, mPessoalTelefone3, ", ")
            sqlTexto(1, mPessoalGrauRelacionamento3, ", ")
            sqlTexto(1, mPIS, ", ")
            sqlTexto(1, mCarteiraTrabalho, ", ")
            sqlTexto(1, mSerieCarteiraTrabalho, ", ")
            sqlTexto(1, mCNH, ", ")
            sqlTexto(1, mTituloEleitor, ", ")
            sqlTexto(1, mNumeroReservista, ", ")
            sqlTexto(1, mSexo, ", ")
            sqlTexto(1, mGrauInstrucao, ", ")
            sqlData(1, mDataNascimento, ", ")
            sqlData(1, mDataAdmissao, ", ")
            sqlData(1, mDataDemissao, ", ")
            sqlTexto(1, mEstadoCivil, ", ")
            sqlNumero(1, mDependente, ", ")
            sqlValor(1, mSalarioBase, ", ")
            sqlBoolean(1, mAdicionalPericulosidade, ", ")
            sqlBoolean(1, mAdicionalNoturno, ", ")
            sqlBoolean(1, mCestaBasica, ", ")
            sqlBoolean(1, mValeTransporte, ", ")
            sqlBoolean(1, mSeguroVida, ", ")
            sqlNumero(1, mPeriodo, ", ")
            sqlTexto(1, mSenha, ", ")
            ' The final separator " )" closes the VALUES list. A new column must be added before
            ' this call, and the closing text moved to the new last call.
            sqlNumero(1, mCodigoUsuario, " )")

            ' Executes whatever gSQL holds after the helper calls. A duplicate key or a type
            ' mismatch reported by the database lands in the Catch below.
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

    ''' <summary>
    ''' Moves to the record just before the current one within the same Empresa, starting from
    ''' mEmpresa and mCodigo. Example: with codes 3, 7 and 12 and mCodigo 7, the filter "Codigo &lt;
    ''' 7" sorted descending and limited to one row yields 3. On success all fields are overwritten
    ''' with that record; with no match they stay unchanged and False is returned.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        LocalizarAnterior = False

        Dim mCondicao As String
        mCondicao = " WHERE Empresa = " & mEmpresa
        mCondicao &= " AND Codigo < " & mCodigo

        ' Sorting on Empresa cannot change the result because the filter fixes it. The descending
        ' Codigo order is what makes TOP 1 the nearest lower code.
        gSQL = PreparaSQL(mCondicao, "ORDER BY Empresa DESC, Codigo DESC")
        LocalizarAnterior = Localizar()

    End Function

    ''' <summary>
    ''' Loads the record with the exact key. Returns False and leaves the fields untouched when no
    ''' such record exists.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal nEmpresa As Short, ByVal nCodigo As Short) As Boolean

        LocalizarCodigo = False

        Dim mCondicao As String

        mCondicao = " WHERE Empresa = " & nEmpresa
        mCondicao &= " AND Codigo = " & nCodigo
        ' An empty order string is passed here; Trim in PreparaSQL removes the trailing space it
        ' leaves.
        gSQL = PreparaSQL(mCondicao, "")
        LocalizarCodigo = Localizar()

    End Function

    ''' <summary>
    ''' Looks up an exact name within one Empresa. If several employees share the name, only the
    ''' first row the database returns is loaded, and no ORDER BY fixes which one that is.
    ''' </summary>
    Public Function LocalizarNome(ByVal nEmpresa As Short, ByVal nNome As String) As Boolean

        LocalizarNome = False

        Dim mCondicao As String

        mCondicao = " WHERE Empresa = " & nEmpresa
        ' The name goes through PreparaTexto, whereas the numeric keys are appended as plain
        ' numbers.
        mCondicao &= " AND Nome = " & PreparaTexto(nNome)
        gSQL = PreparaSQL(mCondicao, "")
        LocalizarNome = Localizar()

    End Function

    ''' <summary>
    ''' Loads the lowest code of the current mEmpresa, so Empresa must be set before calling.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        LocalizarPrimeiro = False

        Dim mCondicao As String
        mCondicao = " WHERE Empresa = " & mEmpresa
        ' Codes of zero or below are excluded, so a record with Codigo 0 is never returned as the
        ' first.
        mCondicao &= " AND Codigo > 0"
        gSQL = PreparaSQL(mCondicao, "ORDER BY Empresa ASC, Codigo ASC")
        LocalizarPrimeiro = Localizar()

    End Function

    ''' <summary>
    ''' Loads the next higher code after mCodigo in mEmpresa. With codes 3, 7 and 12 and mCodigo 7,
    ''' it returns 12. Called again at 12, it returns False and the fields keep record 12, so
    ''' repeated calls stop at the last record.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        LocalizarProximo = False

        Dim mCondicao As String

        mCondicao = " WHERE Empresa = " & mEmpresa
        mCondicao &= " AND Codigo > " & mCodigo
        gSQL = PreparaSQL(mCondicao, "ORDER BY Empresa ASC, Codigo ASC")
        LocalizarProximo = Localizar()

    End Function

    ''' <summary>
    ''' Unlike the other navigation calls, this one takes Empresa from the parameter. After a
    ''' success mEmpresa is replaced by it, since AtribuiValor copies the row's Empresa.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean

        LocalizarUltimo = False

        Dim mCondicao As String

        mCondicao = " WHERE Empresa = " & nEmpresa
        ' Only codes below 9999 count, so a record coded 9999 or higher (Short allows up to 32767)
        ' is never reported as the last.
        mCondicao &= " AND Codigo < " & 9999
        gSQL = PreparaSQL(mCondicao, "ORDER BY Empresa DESC, Codigo DESC")
        LocalizarUltimo = Localizar()

    End Function

    ''' <summary>
    ''' Runs any SELECT text supplied by the caller and returns its rows in a DataSet whose table is
    ''' named "Funcionario". It neither touches gSQL nor changes the field values.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim dsTabela As New DataSet

        Try

            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "Funcionario")
            Return dsTabela

        Catch
            ' On error a message is shown and no Return follows, so the function ends returning
            ' Nothing. Callers must test for that before using the result.
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Copies the current row of drTabela into the fields, so AtualizaRecordset must already have
    ''' positioned the reader on a row. Columns are read by name, so each must appear in the select
    ''' list of PreparaSQL with exactly these spellings.
    ''' </summary>
    Private Sub AtribuiValor()

        ' Values are converted implicitly to each field's type. A DBNull in any column other than
        ' the three dates raises a cast error. That error passes through Localizar, which has no
        ' Catch, to the caller, and the fields assigned before that column are already
        ' overwritten.
        mEmpresa = drTabela("Empresa")
        mCodigo = drTabela("Codigo")
        mNome = drTabela("Nome")
        mEndereco = drTabela("Endereco")
        mBairro = drTabela("Bairro")
        mCidade = drTabela("Cidade")
        mUF = drTabela("UF")
        mCEP = drTabela("CEP")
        mCPF = drTabela("CPF")
        mIdentidade = drTabela("Identidade")
        mOrgaoEmissor = drTabela("Orgao Emissor")
        mTelefone = drTabela("Telefone")
        mCargo = drTabela("Cargo")
        mSituacao = drTabela("Situacao")
        mPessoalBairro1 = drTabela("Pessoal Bairro 1")
        mPessoalCidade1 = drTabela("Pessoal Cidade 1")
        mPessoalEndereco1 = drTabela("Pessoal Endereco 1")
        mPessoalNome1 = drTabela("Pessoal Nome 1")
        mPessoalTelefone1 = drTabela("Pessoal Telefone 1")
        mPessoalGrauRelacionamento1 = drTabela("Pessoal Grau Relacionamento 1")
        mPessoalNome2 = drTabela("Pessoal Nome 2")
        mPessoalEndereco2 = drTabela("Pessoal Endereco 2")
        mPessoalBairro2 = drTabela("Pessoal Bairro 2")
        mPessoalCidade2 = drTabela("Pessoal Cidade 2")
        mPessoalTelefone2 = drTabela("Pessoal Telefone 2")
        mPessoalGrauRelacionamento2 = drTabela("Pessoal Grau Relacionamento 2")
        mPessoalNome3 = drTabela("Pessoal Nome 3")
        mPessoalEndereco3 = drTabela("Pessoal Endereco 3")
        mPessoalBairro3 = drTabela("Pessoal Bairro 3")
        mPessoalCidade3 = drTabela("Pessoal Cidade 3")
        mPessoalTelefone3 = drTabela("Pessoal Telefone 3")
        mPessoalGrauRelacionamento3 = drTabela("Pessoal Grau Relacionamento 3")
        mPIS = drTabela("PIS")
        mCarteiraTrabalho = drTabela("Carteira de Trabalho")
        mSerieCarteiraTrabalho = drTabela("Serie da Carteira de Trabalho")
        mCNH = drTabela("CNH")
        mTituloEleitor = drTabela("Titulo de Eleitor")
        mNumeroReservista = drTabela("Numero da Reservista")
        mSexo = drTabela("Sexo")
        mGrauInstrucao = drTabela("Grau de Instrucao")
        ' The three dates are the only columns guarded against DBNull. A null becomes a midnight
        ' time-only Date instead of raising an error.
        If IsDBNull(drTabela("Data de Nascimento")) Then
            mDataNascimento = CDate("00:00:00")
        Else
            mDataNascimento = drTabela("Data de Nascimento")
        End If
        If IsDBNull(drTabela("Data de Admissao")) Then
            mDataAdmissao = CDate("00:00:00")
        Else
            mDataAdmissao = drTabela("Data de Admissao")
        End If
        If IsDBNull(drTabela("Data de Demissao")) Then
            mDataDemissao = CDate("00:00:00")
        Else
            mDataDemissao = drTabela("Data de Demissao")
        End If
        mEstadoCivil = drTabela("Estado Civil")
        ' Dependente, Periodo and Codigo do Usuario are narrowed to Short here, so the stored
        ' numbers must fit in -32768 to 32767.
        mDependente = drTabela("Dependente")
        mSalarioBase = drTabela("Salario Base")
        mAdicionalPericulosidade = drTabela("Adicional de Periculosidade")
        mAdicionalNoturno = drTabela("Adicional Noturno")
        mCestaBasica = drTabela("Cesta Basica")
        mValeTransporte = drTabela("Vale Transporte")
        mSeguroVida = drTabela("Seguro de Vida")
        mPeriodo = drTabela("Periodo")
        mSenha = drTabela("Senha")
        mCodigoUsuario = drTabela("Codigo do Usuario")

    End Sub

    ''' <summary>
    ''' Opens a reader over gSQL, optionally limited to xQtdRegistro rows, and reports whether a
    ''' first row exists. The reader is left open on that row for AtribuiValor, and closing it is
    ''' left to the caller.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean

        AtualizaRecordset = False

        Dim pTamSQL As Short

        ' The length is taken before gSQL is rewritten, so the Mid below copies the whole original
        ' tail.
        pTamSQL = Len(gSQL)

        ' Zero or a negative count leaves the query without a row limit.
        If xQtdRegistro > 0 Then
            ' Inserts the row limit right after the first six characters, which assumes gSQL
            ' begins with SELECT. Example: "SELECT Empresa, ..." with a count of 1 becomes "SELECT
            ' TOP 1 Empresa, ...". Mid from position 7 keeps the original space before Empresa.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, pTamSQL - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            ' Read moves to the first row. True here means AtribuiValor has a row to copy.
            If drTabela.Read = True Then
                AtualizaRecordset = True
            Else
                AtualizaRecordset = False
            End If

        Catch
            ' Errors are shown and the function returns False, so Localizar skips AtribuiValor and
            ' keeps the current field values.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Common tail of every Localizar* method. It expects gSQL already built by PreparaSQL, runs it
    ''' limited to one row, and copies that row into the fields when found. It then always closes
    ''' the reader and the command, so no reader stays open on gConn.
    ''' </summary>
    Private Function Localizar() As Boolean

        Localizar = False

        Try
            ' Fields are overwritten only when a row was read; a miss or an error leaves the
            ' previous record in memory.
            If AtualizaRecordset(1) Then
                Localizar = True
                AtribuiValor()
            End If
        Finally
            ' The reader is checked for Nothing because it stays Nothing when no reader was ever
            ' opened on this instance.
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Builds the single SELECT used by every lookup. xCondicao must begin with " WHERE", and
    ''' xTipoOrdem is either empty or a complete ORDER BY clause.
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String

        ' The column list matches the names AtribuiValor reads. The text always starts with
        ' "SELECT", which AtualizaRecordset relies on when it inserts TOP after the sixth
        ' character. Trim drops the trailing space left when xTipoOrdem is empty.
        PreparaSQL = Trim("SELECT Empresa, Codigo, Nome, Endereco, Bairro, Cidade, UF, CEP, CPF, Identidade, [Orgao Emissor], " & _
          "Telefone, Cargo, Situacao, [Pessoal Bairro 1], [Pessoal Cidade 1], [Pessoal Endereco 1], [Pessoal Nome 1], " & _
          "[Pessoal Telefone 1], [Pessoal Grau Relacionamento 1], [Pessoal Nome 2], [Pessoal Endereco 2], [Pessoal Bairro 2], " & _
          "[Pessoal Cidade 2], [Pessoal Telefone 2], [Pessoal Grau Relacionamento 2], [Pessoal Nome 3], [Pessoal Endereco 3], " & _
          "[Pessoal Bairro 3], [Pessoal Cidade 3], [Pessoal Telefone 3], [Pessoal Grau Relacionamento 3], PIS, " & _
          "[Carteira de Trabalho], [Serie da Carteira de Trabalho], CNH, [Titulo de Eleitor], [Numero da Reservista], Sexo, " & _
          "[Grau de Instrucao], [Data de Nascimento], [Data de Admissao], [Data de Demissao], [Estado Civil], Dependente, " & _
          "[Salario Base], [Adicional de Periculosidade], [Adicional Noturno], [Cesta Basica], [Vale Transporte], " & _
          "[Seguro de Vida], Periodo, Senha, [Codigo do Usuario] " & _
          "FROM Funcionario " & xCondicao & " " & xTipoOrdem)

    End Function

#End Region

End Class
