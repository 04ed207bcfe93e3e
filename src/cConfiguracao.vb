' Keeps one company's row of the Configuracao table in memory and moves it to and from the
' database over the shared connection gConn. LocalizarCodigo gets its SELECT from PreparaSQL.
' Localizar runs that SELECT with a TOP clause inserted, and AtribuiValor copies the first row
' into the fields. Alterar and Incluir write every field back, and Excluir deletes the row.
' ProximaSolicitacaoTEF advances a per-company counter in the table and reads it back. Every
' method builds its statement in the shared string gSQL and keeps its command in the cmd field, so
' calls on one instance have to run one after another. Database errors are shown in a message box
' and come back as False or as a default result instead of being thrown.
Option Explicit

Public Class cConfiguracao
    ''' <summary>
    ''' Key of the row. Alterar writes it into the Empresa column even though it locates the row by
    ''' its argument, Incluir inserts it, and ProximaSolicitacaoTEF compares it with its argument to
    ''' decide whether to refresh the counter field.
    ''' </summary>
    Private mEmpresa As Short
    ''' <summary>
    ''' The Short fields hold values from -32768 to 32767. AtribuiValor fills them by implicit
    ''' conversion of the column values, so a stored value outside that range cannot be loaded.
    ''' </summary>
    Private mQuantidadePeriodos As Short
    Private mQuantidadeBico As Short
    Private mPularBomba As Short
    Private mCustoDuplicata As Decimal
    Private mValorSuperior As Decimal
    Private mValorEsquerda As Decimal
    Private mExtenso1Superior As Decimal
    Private mExtenso1Esquerda As Decimal
    Private mExtenso2Superior As Decimal
    Private mExtenso2Esquerda As Decimal
    Private mFavorecidoSuperior As Decimal
    Private mFavorecidoEsquerda As Decimal
    Private mCidadeSuperior As Decimal
    Private mCidadeEsquerda As Decimal
    Private mDiaSuperior As Decimal
    Private mDiaEsquerda As Decimal
    Private mMesSuperior As Decimal
    Private mMesEsquerda As Decimal
    Private mAnoSuperior As Decimal
    Private mAnoEsquerda As Decimal
    ''' <summary>
    ''' This, mMensagemCobranca and mNomeclaturaCaixa are the only fields sent as OleDb parameters
    ''' instead of through the sql helpers. Alterar and Incluir send a Nothing value as an empty
    ''' string.
    ''' </summary>
    Private mOutrasConfiguracoes As String
    Private mMensagemCobranca As String
    Private mQuantidadeIlha As Short
    Private mProgramacaoAntiga As Boolean
    ''' <summary>
    ''' The eight closing hours are loaded as midnight when their column is NULL, so after loading a
    ''' NULL hour cannot be told apart from a stored 00:00:00.
    ''' </summary>
    Private mHoraFechamento1 As Date
    Private mHoraFechamento2 As Date
    Private mHoraFechamento3 As Date
    Private mHoraFechamento4 As Date
    Private mHoraFechamento5 As Date
    Private mHoraFechamento6 As Date
    Private mHoraFechamento7 As Date
    Private mHoraFechamento8 As Date
    Private mImprimirReducaoZ As Boolean
    Private mQuantidadeViasTEF As Short
    ''' <summary>
    ''' Changed by AtribuiValor and also by ProximaSolicitacaoTEF, which copies the new counter here
    ''' when it is called for the company this instance holds.
    ''' </summary>
    Private mControleSolicitacaoTEF As Integer
    Private mIntegraMovimentoBombaCaixa As Boolean
    Private mAlteraAberturaBomba As Boolean
    Private mAlteraPrecoMovimentoBomba As Boolean
    Private mECFBaixaEstoque As Boolean
    Private mNomeclaturaCaixa As String
    Private mAlteracaoCaixaPeloResponsavel As Boolean
    Private mAlteraPrecoProdutoPelaVenda As Boolean
    Private mInverteEncerrantenaPlanilha As Boolean
    Private mIdentificaFuncionarioaCadaCupom As Boolean
    Private mRelacaoNotasnoCaixa As Boolean
    Private mBloqueiaVendaPeloEstoque As Boolean
    Private mBloqueiaVendaPeloSubEstoque As Boolean
    Private mNumeroDuplicata As Integer
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Reader shared by Localizar, AtribuiValor and ProximaSolicitacaoTEF. Localizar leaves it open
    ''' when its pFecha argument is False, and the caller must then close it.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader

    ''' <summary>
    ''' Each database method creates a new command in this field before running, so the field only
    ''' ever refers to the command of the latest call.
    ''' </summary>
    Private cmd As OleDb.OleDbCommand

    ''' <summary>
    ''' The properties only pass values through to the fields. Nothing reaches the database until
    ''' Alterar or Incluir runs.
    ''' </summary>
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property QuantidadePeriodos() As Short
        Get
            QuantidadePeriodos = mQuantidadePeriodos
        End Get
        Set(ByVal Value As Short)
            mQuantidadePeriodos = Value
        End Set
    End Property

    Public Property QuantidadeBico() As Short
        Get
            QuantidadeBico = mQuantidadeBico
        End Get
        Set(ByVal Value As Short)
            mQuantidadeBico = Value
        End Set
    End Property

    Public Property PularBomba() As Short
        Get
            PularBomba = mPularBomba
        End Get
        Set(ByVal Value As Short)
            mPularBomba = Value
        End Set
    End Property

    Public Property CustoDuplicata() As Decimal
        Get
            CustoDuplicata = mCustoDuplicata
        End Get
        Set(ByVal Value As Decimal)
            mCustoDuplicata = Value
        End Set
    End Property

    ''' <summary>
    ''' Each Superior/Esquerda pair is a pair of Decimal values. The pairs are written with sqlValor
    ''' and loaded without any NULL check.
    ''' </summary>
    Public Property ValorSuperior() As Decimal
        Get
            ValorSuperior = mValorSuperior
        End Get
        Set(ByVal Value As Decimal)
            mValorSuperior = Value
        End Set
    End Property

    Public Property ValorEsquerda() As Decimal
        Get
            ValorEsquerda = mValorEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mValorEsquerda = Value
        End Set
    End Property

    Public Property Extenso1Superior() As Decimal
        Get
            Extenso1Superior = mExtenso1Superior
        End Get
        Set(ByVal Value As Decimal)
            mExtenso1Superior = Value
        End Set
    End Property

    Public Property Extenso1Esquerda() As Decimal
        Get
            Extenso1Esquerda = mExtenso1Esquerda
        End Get
        Set(ByVal Value As Decimal)
            mExtenso1Esquerda = Value
        End Set
    End Property

    Public Property Extenso2Superior() As Decimal
        Get
            Extenso2Superior = mExtenso2Superior
        End Get
        Set(ByVal Value As Decimal)
            mExtenso2Superior = Value
        End Set
    End Property

    Public Property Extenso2Esquerda() As Decimal
        Get
            Extenso2Esquerda = mExtenso2Esquerda
        End Get
        Set(ByVal Value As Decimal)
            mExtenso2Esquerda = Value
        End Set
    End Property

    Public Property FavorecidoSuperior() As Decimal
        Get
            FavorecidoSuperior = mFavorecidoSuperior
        End Get
        Set(ByVal Value As Decimal)
            mFavorecidoSuperior = Value
        End Set
    End Property

    Public Property FavorecidoEsquerda() As Decimal
        Get
            FavorecidoEsquerda = mFavorecidoEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mFavorecidoEsquerda = Value
        End Set
    End Property

    Public Property CidadeSuperior() As Decimal
        Get
            CidadeSuperior = mCidadeSuperior
        End Get
        Set(ByVal Value As Decimal)
            mCidadeSuperior = Value
        End Set
    End Property

    Public Property CidadeEsquerda() As Decimal
        Get
            CidadeEsquerda = mCidadeEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mCidadeEsquerda = Value
        End Set
    End Property

    Public Property DiaSuperior() As Decimal
        Get
            DiaSuperior = mDiaSuperior
        End Get
        Set(ByVal Value As Decimal)
            mDiaSuperior = Value
        End Set
    End Property

    Public Property DiaEsquerda() As Decimal
        Get
            DiaEsquerda = mDiaEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mDiaEsquerda = Value
        End Set
    End Property

    Public Property MesSuperior() As Decimal
        Get
            MesSuperior = mMesSuperior
        End Get
        Set(ByVal Value As Decimal)
            mMesSuperior = Value
        End Set
    End Property

    Public Property MesEsquerda() As Decimal
        Get
            MesEsquerda = mMesEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mMesEsquerda = Value
        End Set
    End Property

    Public Property AnoSuperior() As Decimal
        Get
            AnoSuperior = mAnoSuperior
        End Get
        Set(ByVal Value As Decimal)
            mAnoSuperior = Value
        End Set
    End Property

    Public Property AnoEsquerda() As Decimal
        Get
            AnoEsquerda = mAnoEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mAnoEsquerda = Value
        End Set
    End Property

    Public Property OutrasConfiguracoes() As String
        Get
            OutrasConfiguracoes = mOutrasConfiguracoes
        End Get
        Set(ByVal Value As String)
            mOutrasConfiguracoes = Value
        End Set
    End Property

    Public Property MensagemCobranca() As String
        Get
            MensagemCobranca = mMensagemCobranca
        End Get
        Set(ByVal Value As String)
            mMensagemCobranca = Value
        End Set
    End Property

    Public Property QuantidadeIlha() As Short
        Get
            QuantidadeIlha = mQuantidadeIlha
        End Get
        Set(ByVal Value As Short)
            mQuantidadeIlha = Value
        End Set
    End Property

    Public Property ProgramacaoAntiga() As Boolean
        Get
            ProgramacaoAntiga = mProgramacaoAntiga
        End Get
        Set(ByVal Value As Boolean)
            mProgramacaoAntiga = Value
        End Set
    End Property

    ''' <summary>
    ''' These setters also receive the midnight value that AtribuiValor substitutes for a NULL
    ''' column.
    ''' </summary>
    Public Property HoraFechamento1() As Date
        Get
            HoraFechamento1 = mHoraFechamento1
        End Get
        Set(ByVal Value As Date)
            mHoraFechamento1 = Value
        End Set
    End Property

    Public Property HoraFechamento2() As Date
        Get
            HoraFechamento2 = mHoraFechamento2
        End Get
        Set(ByVal Value As Date)
            mHoraFechamento2 = Value
        End Set
    End Property

    Public Property HoraFechamento3() As Date
        Get
            HoraFechamento3 = mHoraFechamento3
        End Get
        Set(ByVal Value As Date)
            mHoraFechamento3 = Value
        End Set
    End Property

    Public Property HoraFechamento4() As Date
        Get
            HoraFechamento4 = mHoraFechamento4
        End Get
        Set(ByVal Value As Date)
            mHoraFechamento4 = Value
        End Set
    End Property

    Public Property HoraFechamento5() As Date
        Get
            HoraFechamento5 = mHoraFechamento5
        End Get
        Set(ByVal Value As Date)
            mHoraFechamento5 = Value
        End Set
    End Property

    Public Property HoraFechamento6() As Date
        Get
            HoraFechamento6 = mHoraFechamento6
        End Get
        Set(ByVal Value As Date)
            mHoraFechamento6 = Value
        End Set
    End Property

    Public Property HoraFechamento7() As Date
        Get
            HoraFechamento7 = mHoraFechamento7
        End Get
        Set(ByVal Value As Date)
            mHoraFechamento7 = Value
        End Set
    End Property

    Public Property HoraFechamento8() As Date
        Get
            HoraFechamento8 = mHoraFechamento8
        End Get
        Set(ByVal Value As Date)
            mHoraFechamento8 = Value
        End Set
    End Property

    Public Property ImprimirReducaoZ() As Boolean
        Get
            ImprimirReducaoZ = mImprimirReducaoZ
        End Get
        Set(ByVal Value As Boolean)
            mImprimirReducaoZ = Value
        End Set
    End Property

    Public Property QuantidadeViasTEF() As Short
        Get
            QuantidadeViasTEF = mQuantidadeViasTEF
        End Get
        Set(ByVal Value As Short)
            mQuantidadeViasTEF = Value
        End Set
    End Property

    Public Property ControleSolicitacaoTEF() As Integer
        Get
            ControleSolicitacaoTEF = mControleSolicitacaoTEF
        End Get
        Set(ByVal Value As Integer)
            mControleSolicitacaoTEF = Value
        End Set
    End Property

    Public Property IntegraMovimentoBombaCaixa() As Boolean
        Get
            IntegraMovimentoBombaCaixa = mIntegraMovimentoBombaCaixa
        End Get
        Set(ByVal Value As Boolean)
            mIntegraMovimentoBombaCaixa = Value
        End Set
    End Property

    Public Property AlteraAberturaBomba() As Boolean
        Get
            AlteraAberturaBomba = mAlteraAberturaBomba
        End Get
        Set(ByVal Value As Boolean)
            mAlteraAberturaBomba = Value
        End Set
    End Property

    Public Property AlteraPrecoMovimentoBomba() As Boolean
        Get
            AlteraPrecoMovimentoBomba = mAlteraPrecoMovimentoBomba
        End Get
        Set(ByVal Value As Boolean)
            mAlteraPrecoMovimentoBomba = Value
        End Set
    End Property

    Public Property ECFBaixaEstoque() As Boolean
        Get
            ECFBaixaEstoque = mECFBaixaEstoque
        End Get
        Set(ByVal Value As Boolean)
            mECFBaixaEstoque = Value
        End Set
    End Property

    Public Property NomeclaturaCaixa() As String
        Get
            NomeclaturaCaixa = mNomeclaturaCaixa
        End Get
        Set(ByVal Value As String)
            mNomeclaturaCaixa = Value
        End Set
    End Property

    Public Property AlteracaoCaixaPeloResponsavel() As Boolean
        Get
            AlteracaoCaixaPeloResponsavel = mAlteracaoCaixaPeloResponsavel
        End Get
        Set(ByVal Value As Boolean)
            mAlteracaoCaixaPeloResponsavel = Value
        End Set
    End Property

    Public Property AlteraPrecoProdutoPelaVenda() As Boolean
        Get
            AlteraPrecoProdutoPelaVenda = mAlteraPrecoProdutoPelaVenda
        End Get
        Set(ByVal Value As Boolean)
            mAlteraPrecoProdutoPelaVenda = Value
        End Set
    End Property

    Public Property InverteEncerrantenaPlanilha() As Boolean
        Get
            InverteEncerrantenaPlanilha = mInverteEncerrantenaPlanilha
        End Get
        Set(ByVal Value As Boolean)
            mInverteEncerrantenaPlanilha = Value
        End Set
    End Property

    Public Property IdentificaFuncionarioaCadaCupom() As Boolean
        Get
            IdentificaFuncionarioaCadaCupom = mIdentificaFuncionarioaCadaCupom
        End Get
        Set(ByVal Value As Boolean)
            mIdentificaFuncionarioaCadaCupom = Value
        End Set
    End Property

    Public Property RelacaoNotasnoCaixa() As Boolean
        Get
            RelacaoNotasnoCaixa = mRelacaoNotasnoCaixa
        End Get
        Set(ByVal Value As Boolean)
            mRelacaoNotasnoCaixa = Value
        End Set
    End Property

    Public Property BloqueiaVendaPeloEstoque() As Boolean
        Get
            BloqueiaVendaPeloEstoque = mBloqueiaVendaPeloEstoque
        End Get
        Set(ByVal Value As Boolean)
            mBloqueiaVendaPeloEstoque = Value
        End Set
    End Property

    Public Property BloqueiaVendaPeloSubEstoque() As Boolean
        Get
            BloqueiaVendaPeloSubEstoque = mBloqueiaVendaPeloSubEstoque
        End Get
        Set(ByVal Value As Boolean)
            mBloqueiaVendaPeloSubEstoque = Value
        End Set
    End Property

    Public Property NumeroDuplicata() As Integer
        Get
            NumeroDuplicata = mNumeroDuplicata
        End Get
        Set(ByVal Value As Integer)
            mNumeroDuplicata = Value
        End Set
    End Property

#Region "Rotinas de Manutenção"
    ''' <summary>
    ''' Rewrites every column of the row whose Empresa equals pEmpresa from the current fields.
    ''' Returns True only when at least one row changed. Because Empresa is also in the SET list,
    ''' calling it with pEmpresa 1 while mEmpresa is 2 moves that row to company 2. When no row has
    ''' the key, the result is False and no message is shown.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short) As Boolean
        Alterar = False
        Try
            ' Each helper call below passes the column text before the value and adds one
            ' assignment. Every text except the first starts with a comma, so a new column must
            ' follow the same pattern to keep the list valid.
            gSQL = "UPDATE Configuracao SET "
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlNumero(2, ", [Quantidade de Periodos] = ", mQuantidadePeriodos)
            sqlNumero(2, ", [Quantidade de Bico] = ", mQuantidadeBico)
            sqlNumero(2, ", [Pular Bomba] = ", mPularBomba)
            sqlValor(2, ", [Custo por Duplicata] = ", mCustoDuplicata)
            sqlValor(2, ", [Valor Superior] = ", mValorSuperior)
            sqlValor(2, ", [Valor Esquerda] = ", mValorEsquerda)
            sqlValor(2, ", [Extenso 1 Superior] = ", mExtenso1Superior)
            sqlValor(2, ", [Extenso 1 Esquerda] = ", mExtenso1Esquerda)
            sqlValor(2, ", [Extenso 2 Superior] = ", mExtenso2Superior)
            sqlValor(2, ", [Extenso 2 Esquerda] = ", mExtenso2Esquerda)
            sqlValor(2, ", [Favorecido Superior] = ", mFavorecidoSuperior)
            sqlValor(2, ", [Favorecido Esquerda] = ", mFavorecidoEsquerda)
            sqlValor(2, ", [Cidade Superior] = ", mCidadeSuperior)
            sqlValor(2, ", [Cidade Esquerda] = ", mCidadeEsquerda)
            sqlValor(2, ", [Dia Superior] = ", mDiaSuperior)
            sqlValor(2, ", [Dia Esquerda] = ", mDiaEsquerda)
            sqlValor(2, ", [Mes Superior] = ", mMesSuperior)
            sqlValor(2, ", [Mes Esquerda] = ", mMesEsquerda)
            sqlValor(2, ", [Ano Superior] = ", mAnoSuperior)
            sqlValor(2, ", [Ano Esquerda] = ", mAnoEsquerda)
            ' These string columns use positional ? markers. OleDb binds parameters by position,
            ' not by name, so the AddWithValue calls must follow the order of these markers and of
            ' the Nomeclatura do Caixa marker further down.
            gSQL += ", [Outras Configuracoes] = ?"
            gSQL += ", [Mensagem Cobranca] = ?"
            sqlNumero(2, ", [Quantidade de Ilha] = ", mQuantidadeIlha)
            sqlBoolean(2, ", [Programacao Antiga] = ", mProgramacaoAntiga)
            sqlHora(2, ", [Hora Fechamento 1] = ", mHoraFechamento1)
            sqlHora(2, ", [Hora Fechamento 2] = ", mHoraFechamento2)
            sqlHora(2, ", [Hora Fechamento 3] = ", mHoraFechamento3)
            sqlHora(2, ", [Hora Fechamento 4] = ", mHoraFechamento4)
            sqlHora(2, ", [Hora Fechamento 5] = ", mHoraFechamento5)
            sqlHora(2, ", [Hora Fechamento 6] = ", mHoraFechamento6)
            sqlHora(2, ", [Hora Fechamento 7] = ", mHoraFechamento7)
            sqlHora(2, ", [Hora Fechamento 8] = ", mHoraFechamento8)
            sqlBoolean(2, ", [Imprimir Reducao Z] = ", mImprimirReducaoZ)
            ' Vias TEF is written with the numeric helper like the other Short fields.
            sqlNumero(2, ", [Quantidade de Vias TEF] = ", mQuantidadeViasTEF)
            ' ProximaSolicitacaoTEF also updates mControleSolicitacaoTEF when it is called for the
            ' loaded company. This line therefore writes back the latest value known to this
            ' instance, or whatever value was last set.
            sqlNumero(2, ", [Controle de Solicitacao TEF] = ", mControleSolicitacaoTEF)
            sqlBoolean(2, ", [Integra Movimento de Bomba no Caixa] = ", mIntegraMovimentoBombaCaixa)
            sqlBoolean(2, ", [Altera Abertura Bomba] = ", mAlteraAberturaBomba)
            sqlBoolean(2, ", [Altera Preco no Movimento de Bomba] = ", mAlteraPrecoMovimentoBomba)
            sqlBoolean(2, ", [ECF Baixa Estoque] = ", mECFBaixaEstoque)
            gSQL += ", [Nomeclatura do Caixa] = ?"
            sqlBoolean(2, ", [Alteracao no Caixa Pelo Responsavel] = ", mAlteracaoCaixaPeloResponsavel)
            sqlBoolean(2, ", [Altera Preco Produto Pela Venda] = ", mAlteraPrecoProdutoPelaVenda)
            sqlBoolean(2, ", [Inverte Encerrante na Planilha] = ", mInverteEncerrantenaPlanilha)
            sqlBoolean(2, ", [Identifica Funcionario a Cada Cupom] = ", mIdentificaFuncionarioaCadaCupom)
            sqlBoolean(2, ", [Relacao Notas no Caixa] = ", mRelacaoNotasnoCaixa)
            sqlBoolean(2, ", [Bloqueia Venda Pelo Estoque] = ", mBloqueiaVendaPeloEstoque)
            sqlBoolean(2, ", [Bloqueia Venda Pelo SubEstoque] = ", mBloqueiaVendaPeloSubEstoque)
            sqlNumero(2, ", [Numero da Duplicata] = ", mNumeroDuplicata)
            ' The key comes from the argument, not from mEmpresa, so the row updated is the one
            ' stored under pEmpresa even after mEmpresa has been changed.
            gSQL += " WHERE Empresa = " & pEmpresa
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' Order matches the markers: Outras Configuracoes, Mensagem Cobranca, then Nomeclatura
            ' do Caixa. If(x, String.Empty) turns a Nothing field into an empty string, so each
            ' marker always gets a value.
            cmd.Parameters.AddWithValue("?", If(mOutrasConfiguracoes, String.Empty))
            cmd.Parameters.AddWithValue("?", If(mMensagemCobranca, String.Empty))
            cmd.Parameters.AddWithValue("?", If(mNomeclaturaCaixa, String.Empty))

            ' Zero affected rows means no row had this key.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch
            ' Any exception from building or running the command is shown to the user and
            ' swallowed, and the result stays False.
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the Configuracao row for pEmpresa. Returns True only when a row was removed, and
    ''' False for an unknown company or an error (errors are also shown in a message box). The
    ''' fields in memory are left as they were, so Incluir can insert the same data again.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Configuracao"
            gSQL += " WHERE Empresa = " & pEmpresa
            cmd = New OleDb.OleDbCommand(gSQL, gConn)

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
    ''' Inserts a new row built from every field, with mEmpresa as its key, and returns True when
    ''' the insert affected a row. The 49 names in the column list and the 49 values after VALUES
    ''' are paired purely by position, so a new column has to be added at the same place in both
    ''' lists.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO Configuracao ( Empresa, [Quantidade de Periodos], [Quantidade de Bico], [Pular Bomba], [Custo por Duplicata], "
            gSQL += "[Valor Superior], [Valor Esquerda], [Extenso 1 Superior], [Extenso 1 Esquerda], [Extenso 2 Superior], "
            gSQL += "[Extenso 2 Esquerda], [Favorecido Superior], [Favorecido Esquerda], [Cidade Superior], [Cidade Esquerda], "
            gSQL += "[Dia Superior], [Dia Esquerda], [Mes Superior], [Mes Esquerda], [Ano Superior], "
            gSQL += "[Ano Esquerda], [Outras Configuracoes], [Mensagem Cobranca], [Quantidade de Ilha], [Programacao Antiga], "
            gSQL += "[Hora Fechamento 1], [Hora Fechamento 2], [Hora Fechamento 3], [Hora Fechamento 4], [Hora Fechamento 5], "
            gSQL += "[Hora Fechamento 6], [Hora Fechamento 7], [Hora Fechamento 8], [Imprimir Reducao Z], [Quantidade de Vias TEF], "
            gSQL += "[Controle de Solicitacao TEF], [Integra Movimento de Bomba no Caixa], [Altera Abertura Bomba], "
            gSQL += "[Altera Preco no Movimento de Bomba], [ECF Baixa Estoque], [Nomeclatura do Caixa], [Alteracao no Caixa Pelo Responsavel], "
            gSQL += "[Altera Preco Produto Pela Venda], [Inverte Encerrante na Planilha], [Identifica Funcionario a Cada Cupom], "
            gSQL += "[Relacao Notas no Caixa], [Bloqueia Venda Pelo Estoque], [Bloqueia Venda Pelo SubEstoque], "
            gSQL += "[Numero da Duplicata] ) VALUES ( "
            ' In the VALUES list the helpers take the value first and the separator that follows
            ' it second, with 1 as the first argument. In the SET lists, with 2, the column text
            ' comes first.
            sqlNumero(1, mEmpresa, ", ")
            sqlNumero(1, mQuantidadePeriodos, ", ")
            sqlNumero(1, mQuantidadeBico, ", ")
            sqlNumero(1, mPularBomba, ", ")
            sqlValor(1, mCustoDuplicata, ", ")
            sqlValor(1, mValorSuperior, ", ")
            sqlValor(1, mValorEsquerda, ", ")
            sqlValor(1, mExtenso1Superior, ", ")
            sqlValor(1, mExtenso1Esquerda, ", ")
            sqlValor(1, mExtenso2Superior, ", ")
            sqlValor(1, mExtenso2Esquerda, ", ")
            sqlValor(1, mFavorecidoSuperior, ", ")
            sqlValor(1, mFavorecidoEsquerda, ", ")
            sqlValor(1, mCidadeSuperior, ", ")
            sqlValor(1, mCidadeEsquerda, ", ")
            sqlValor(1, mDiaSuperior, ", ")
            sqlValor(1, mDiaEsquerda, ", ")
            sqlValor(1, mMesSuperior, ", ")
            sqlValor(1, mMesEsquerda, ", ")
            sqlValor(1, mAnoSuperior, ", ")
            sqlValor(1, mAnoEsquerda, ", ")
            ' Markers for Outras Configuracoes and Mensagem Cobranca, at the same positions those
            ' columns have in the column list.
            gSQL += "?, "
            gSQL += "?, "
            sqlNumero(1, mQuantidadeIlha, ", ")
            sqlBoolean(1, mProgramacaoAntiga, ", ")
            sqlHora(1, mHoraFechamento1, ", ")
            sqlHora(1, mHoraFechamento2, ", ")
            sqlHora(1, mHoraFechamento3, ", ")
            sqlHora(1, mHoraFechamento4, ", ")
            sqlHora(1, mHoraFechamento5, ", ")
            sqlHora(1, mHoraFechamento6, ", ")
            sqlHora(1, mHoraFechamento7, ", ")
            sqlHora(1, mHoraFechamento8, ", ")
            sqlBoolean(1, mImprimirReducaoZ, ", ")
            sqlNumero(1, mQuantidadeViasTEF, ", ")
            sqlNumero(1, mControleSolicitacaoTEF, ", ")
            sqlBoolean(1, mIntegraMovimentoBombaCaixa, ", ")
            sqlBoolean(1, mAlteraAberturaBomba, ", ")
            sqlBoolean(1, mAlteraPrecoMovimentoBomba, ", ")
            sqlBoolean(1, mECFBaixaEstoque, ", ")
            ' Marker for Nomeclatura do Caixa, bound by the third AddWithValue call below.
            gSQL += "?, "
            sqlBoolean(1, mAlteracaoCaixaPeloResponsavel, ", ")
            sqlBoolean(1, mAlteraPrecoProdutoPelaVenda, ", ")
            sqlBoolean(1, mInverteEncerrantenaPlanilha, ", ")
            sqlBoolean(1, mIdentificaFuncionarioaCadaCupom, ", ")
            sqlBoolean(1, mRelacaoNotasnoCaixa, ", ")
            sqlBoolean(1, mBloqueiaVendaPeloEstoque, ", ")
            sqlBoolean(1, mBloqueiaVendaPeloSubEstoque, ", ")
            ' The last value carries the closing parenthesis instead of a comma.
            sqlNumero(1, mNumeroDuplicata, " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' Same parameter order and Nothing handling as in Alterar.
            cmd.Parameters.AddWithValue("?", If(mOutrasConfiguracoes, String.Empty))
            cmd.Parameters.AddWithValue("?", If(mMensagemCobranca, String.Empty))
            cmd.Parameters.AddWithValue("?", If(mNomeclaturaCaixa, String.Empty))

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
    ''' Loads the row for pEmpresa into this instance's fields and returns True when one was found.
    ''' Localizar(1, True, True, True) adds TOP 1, reads the first row, copies it through
    ''' AtribuiValor and closes the reader and command. When no row matches, every field keeps
    ''' whatever it held before.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short) As Boolean
        Dim vCondicao As String
        LocalizarCodigo = False

        ' For pEmpresa 3 this gives " WHERE Empresa = 3", which PreparaSQL appends after the
        ' column list.
        vCondicao = " WHERE" & _
                    " Empresa = " & pEmpresa
        gSQL = PreparaSQL(vCondicao, "")
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Increments the TEF request counter of company pEmpresa in the table and returns the new
    ''' value. The increment happens inside the UPDATE as column plus one, so the stored value
    ''' advances from whatever the table holds, not from this instance's copy. The value is then
    ''' read back with a separate SELECT. Example: a stored 41 becomes 42, and the method returns
    ''' 42.
    ''' </summary>
    Public Function ProximaSolicitacaoTEF(ByVal pEmpresa As Short) As Integer
        ' Result when the read-back fails or finds no row.
        ProximaSolicitacaoTEF = 1

        Try
            gSQL = "UPDATE Configuracao SET "
            ' The column text and the increment 1 together make the assignment add one to the
            ' stored value.
            sqlNumero(2, "[Controle de Solicitacao TEF] = [Controle de Solicitacao TEF] + ", 1)
            gSQL += " WHERE Empresa = " & pEmpresa
            cmd = New OleDb.OleDbCommand(gSQL, gConn)

            ' Zero rows means the company has no Configuracao row. The user is told, but the
            ' method still runs the SELECT, which then finds nothing and leaves the result at 1.
            If cmd.ExecuteNonQuery = 0 Then
                MessageBox.Show("Registro não foi alterado!", "Erro: ProximaSolicitacaoTEF", MessageBoxButtons.OK)
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: ProximaSolicitacaoTEF", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

        ' The statement starts with SELECT, which Localizar needs in order to insert TOP 1 after
        ' the first six characters.
        gSQL = "SELECT [Controle de Solicitacao TEF] FROM Configuracao WHERE Empresa = " & pEmpresa
        ' pAtribuiValor False reads only this column without overwriting the other fields. pFecha
        ' False keeps the reader open so the value can be taken from it here.
        If Localizar(1, True, False, False) Then
            ProximaSolicitacaoTEF = drTabela.Item("Controle de Solicitacao TEF")
            ' For any other company the fields of this instance are left as they are.
            If pEmpresa = mEmpresa Then mControleSolicitacaoTEF = ProximaSolicitacaoTEF
        End If
        ' Localizar was told not to close, so the reader and command are released here. This also
        ' runs when the read found no row.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
#End Region

#Region "Rotinas Internas"
    ''' <summary>
    ''' Copies the current row of drTabela into the fields through the property setters, relying on
    ''' implicit conversion of each column value to the property's type. Only the eight Hora
    ''' Fechamento columns are checked for NULL. It must run only after a successful Read, which is
    ''' the only way Localizar calls it.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela.Item("Empresa")
        QuantidadePeriodos = drTabela.Item("Quantidade de Periodos")
        QuantidadeBico = drTabela.Item("Quantidade de Bico")
        PularBomba = drTabela.Item("Pular Bomba")
        CustoDuplicata = drTabela.Item("Custo por Duplicata")
        ValorSuperior = drTabela.Item("Valor Superior")
        ValorEsquerda = drTabela.Item("Valor Esquerda")
        Extenso1Superior = drTabela.Item("Extenso 1 Superior")
        Extenso1Esquerda = drTabela.Item("Extenso 1 Esquerda")
        Extenso2Superior = drTabela.Item("Extenso 2 Superior")
        Extenso2Esquerda = drTabela.Item("Extenso 2 Esquerda")
        FavorecidoSuperior = drTabela.Item("Favorecido Superior")
        FavorecidoEsquerda = drTabela.Item("Favorecido Esquerda")
        CidadeSuperior = drTabela.Item("Cidade Superior")
        CidadeEsquerda = drTabela.Item("Cidade Esquerda")
        DiaSuperior = drTabela.Item("Dia Superior")
        DiaEsquerda = drTabela.Item("Dia Esquerda")
        MesSuperior = drTabela.Item("Mes Superior")
        MesEsquerda = drTabela.Item("Mes Esquerda")
        AnoSuperior = drTabela.Item("Ano Superior")
        AnoEsquerda = drTabela.Item("Ano Esquerda")
        OutrasConfiguracoes = drTabela.Item("Outras Configuracoes")
        MensagemCobranca = drTabela.Item("Mensagem Cobranca")
        QuantidadeIlha = drTabela.Item("Quantidade de Ilha")
        ProgramacaoAntiga = drTabela.Item("Programacao Antiga")
        ' A NULL closing hour becomes the string "00:00:00", which converts to midnight of the
        ' default date. The same holds for the seven checks that follow.
        If IsDBNull(drTabela.Item("Hora Fechamento 1")) Then
            HoraFechamento1 = "00:00:00"
        Else
            HoraFechamento1 = drTabela.Item("Hora Fechamento 1")
        End If
        If IsDBNull(drTabela.Item("Hora Fechamento 2")) Then
            HoraFechamento2 = "00:00:00"
        Else
            HoraFechamento2 = drTabela.Item("Hora Fechamento 2")
        End If
        If IsDBNull(drTabela.Item("Hora Fechamento 3")) Then
            HoraFechamento3 = "00:00:00"
        Else
            HoraFechamento3 = drTabela.Item("Hora Fechamento 3")
        End If
        If IsDBNull(drTabela.Item("Hora Fechamento 4")) Then
            HoraFechamento4 = "00:00:00"
        Else
            HoraFechamento4 = drTabela.Item("Hora Fechamento 4")
        End If
        If IsDBNull(drTabela.Item("Hora Fechamento 5")) Then
            HoraFechamento5 = "00:00:00"
        Else
            HoraFechamento5 = drTabela.Item("Hora Fechamento 5")
        End If
        If IsDBNull(drTabela.Item("Hora Fechamento 6")) Then
            HoraFechamento6 = "00:00:00"
        Else
            HoraFechamento6 = drTabela.Item("Hora Fechamento 6")
        End If
        If IsDBNull(drTabela.Item("Hora Fechamento 7")) Then
            HoraFechamento7 = "00:00:00"
        Else
            HoraFechamento7 = drTabela.Item("Hora Fechamento 7")
        End If
        If IsDBNull(drTabela.Item("Hora Fechamento 8")) Then
            HoraFechamento8 = "00:00:00"
        Else
            HoraFechamento8 = drTabela.Item("Hora Fechamento 8")
        End If

        ' Booleans and counters from here on are converted directly, with no NULL check.
        ImprimirReducaoZ = drTabela.Item("Imprimir Reducao Z")
        QuantidadeViasTEF = drTabela.Item("Quantidade de Vias TEF")
        ControleSolicitacaoTEF = drTabela.Item("Controle de Solicitacao TEF")
        IntegraMovimentoBombaCaixa = drTabela.Item("Integra Movimento de Bomba no Caixa")
        AlteraAberturaBomba = drTabela.Item("Altera Abertura Bomba")
        AlteraPrecoMovimentoBomba = drTabela.Item("Altera Preco no Movimento de Bomba")
        ECFBaixaEstoque = drTabela.Item("ECF Baixa Estoque")
        NomeclaturaCaixa = drTabela.Item("Nomeclatura do Caixa")
        AlteracaoCaixaPeloResponsavel = drTabela.Item("Alteracao no Caixa Pelo Responsavel")
        AlteraPrecoProdutoPelaVenda = drTabela.Item("Altera Preco Produto Pela Venda")
        InverteEncerrantenaPlanilha = drTabela.Item("Inverte Encerrante na Planilha")
        IdentificaFuncionarioaCadaCupom = drTabela.Item("Identifica Funcionario a Cada Cupom")
        RelacaoNotasnoCaixa = drTabela.Item("Relacao Notas no Caixa")
        BloqueiaVendaPeloEstoque = drTabela.Item("Bloqueia Venda Pelo Estoque")
        BloqueiaVendaPeloSubEstoque = drTabela.Item("Bloqueia Venda Pelo SubEstoque")
        NumeroDuplicata = drTabela.Item("Numero da Duplicata")
    End Sub

    ''' <summary>
    ''' Runs gSQL as a reader and returns True on success. A positive pQtdRegistro limits the rows
    ''' with TOP, pLeRegistro decides whether the first row is read, pAtribuiValor whether that row
    ''' is copied into the fields, and pFecha whether the reader and command are closed before
    ''' returning. With pLeRegistro True the result is True only when a row exists; with it False,
    ''' the result is True as soon as the reader opens.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, _
                               ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim vPos As Short
        Localizar = False

        ' The full length, used to take everything after the sixth character.
        vPos = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' gSQL must start with the six letters SELECT. For "SELECT Empresa FROM configuracao"
            ' and pQtdRegistro 1 this gives "SELECT Top 1 Empresa FROM configuracao", because Mid
            ' from position 7 keeps the rest of the text, starting with its space.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, vPos - 6)
        End If
        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' No row was read, so success here only means the query ran. The caller reads
                ' drTabela itself.
                Localizar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' When pFecha is False, the reader and command stay open and the caller has to close
            ' them, as ProximaSolicitacaoTEF does.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns a SELECT of every column AtribuiValor reads, followed by the condition and ordering
    ''' text. Example: pCondicao " WHERE Empresa = 3" and an empty pTipoOrdem give the column list,
    ''' then "FROM configuracao  WHERE Empresa = 3", plus a trailing space that Trim removes. The
    ''' text begins with SELECT, which Localizar relies on to insert TOP.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim vCampos As String

        ' A column read by name in AtribuiValor must also be listed here, otherwise the reader has
        ' no field of that name and the lookup fails.
        vCampos = "SELECT Empresa, " & _
                  "[Quantidade de Periodos], [Quantidade de Bico], [Pular Bomba], " & _
                  "[Custo por Duplicata], [Valor Superior], [Valor Esquerda], " & _
                  "[Extenso 1 Superior], [Extenso 1 Esquerda], [Extenso 2 Superior], " & _
                  "[Extenso 2 Esquerda], [Favorecido Superior], [Favorecido Esquerda], " & _
                  "[Cidade Superior], [Cidade Esquerda], [Dia Superior], " & _
                  "[Dia Esquerda], [Mes Superior], [Mes Esquerda], " & _
                  "[Ano Superior], [Ano Esquerda], [Outras Configuracoes], " & _
                  "[Mensagem Cobranca], [Quantidade de Ilha], [Programacao Antiga], " & _
                  "[Hora Fechamento 1], [Hora Fechamento 2], [Hora Fechamento 3], " & _
                  "[Hora Fechamento 4], [Hora Fechamento 5], [Hora Fechamento 6], " & _
                  "[Hora Fechamento 7], [Hora Fechamento 8], [Imprimir Reducao Z], " & _
                  "[Quantidade de Vias TEF], [Controle de Solicitacao TEF], " & _
                  "[Integra Movimento de Bomba no Caixa], [Altera Abertura Bomba], " & _
                  "[Altera Preco no Movimento de Bomba], [ECF Baixa Estoque], [Nomeclatura do Caixa], " & _
                  "[Alteracao no Caixa Pelo Responsavel], [Altera Preco Produto Pela Venda], " & _
                  "[Inverte Encerrante na Planilha], [Identifica Funcionario a Cada Cupom], " & _
                  "[Relacao Notas no Caixa], [Bloqueia Venda Pelo Estoque], " & _
                  "[Bloqueia Venda Pelo SubEstoque], [Numero da Duplicata] FROM configuracao "

        PreparaSQL = Trim(vCampos & pCondicao & " " & pTipoOrdem)
    End Function

#End Region

End Class
