Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cProduto
    ''' <summary>
    ''' Backing fields, one per Produto column. Incluir, Alterar and PreparaSQL list the same
    ''' columns in the same order, and AtribuiValor and zzMudaSequenciaCodigo fill them from a row.
    ''' Adding a column means changing all five places together.
    ''' </summary>
    Private mCodigoGrupo As Short
    Private mCodigo As Int32
    Private mNome As String
    Private mUnidade As String
    Private mPrecoVenda As Decimal
    Private mPrecoCustoAnterior As Decimal
    Private mPrecoCusto As Decimal
    Private mMargemLucroDesejada As Decimal
    Private mPrecoCustoMedio As Decimal
    Private mEstoqueMinimo As Decimal
    Private mEstoqueMaximo As Decimal
    Private mEstoqueFisico As Decimal
    ''' <summary>
    ''' When a stored date is null, AtribuiValor and zzMudaSequenciaCodigo put the time-only value
    ''' "00:00:00" converted to Date here instead of leaving the field unset.
    ''' </summary>
    Private mDataUltimaCompra As Date
    Private mDataAcerto As Date
    Private mComissao As Boolean
    Private mInativo As Boolean
    Private mCodigoAliquota As Short
    Private mCodigoSubGrupo As Short
    Private mCodigoBarra As String
    Private mExclusivoPosto As Boolean
    Private mExclusivoLoja As Boolean
    Private mTipoCombustivel As String
    Private mDescontoEspecial As Decimal
    Private mPercentualComissao As Decimal
    Private mImprimeCupomFiscal As Boolean
    Private mComissaoEmPercentual As Boolean
    Private mCSTICMS As Short
    Private mCSTIPI As Short
    Private mCSTCOFINS As Short
    Private mCSTPIS As Short
    Private mCodigoNCM As String
    Private mTipoProduto As Short
    Private mCodigoServico As Short
    Private mDataAlteracao As Date
    Private mCodigoANP As String
    Private mCEST As String

    ''' <summary>
    ''' Used only by MontaDS, which creates it and disposes it on each call.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Reader opened by Localizar. AtribuiValor copies the current row from it, and UltimaEmpresa
    ''' and UltimoSubEstoque read it directly after Localizar leaves it open.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' One command field shared by every method, and each method overwrites it before executing. A
    ''' method must be done with it before it calls another method of this class that builds its own
    ''' command.
    ''' </summary>
    Private cmd As OleDbCommand
    ''' <summary>
    ''' A single instance is reused for every cloud-integration record. IncluiIntegracaoNuvem
    ''' overwrites all the fields it uses before each Incluir call.
    ''' </summary>
    Private IntegracaoNuvem As New cIntegracaoNuvem()

    Public Property CodigoGrupo() As Short
        Get
            Return mCodigoGrupo
        End Get
        Set(ByVal Value As Short)
            mCodigoGrupo = Value
        End Set
    End Property

    ''' <summary>
    ''' Codigo is the key used throughout. LocalizarAnterior and LocalizarProximo search relative to
    ''' it, and the stock methods match Estoque and SubEstoque rows on it.
    ''' </summary>
    Public Property Codigo() As Int32
        Get
            Return mCodigo
        End Get
        Set(ByVal Value As Int32)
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

    Public Property Unidade() As String
        Get
            Return mUnidade
        End Get
        Set(ByVal Value As String)
            mUnidade = Value
        End Set
    End Property

    Public Property PrecoVenda() As Decimal
        Get
            Return mPrecoVenda
        End Get
        Set(ByVal Value As Decimal)
            mPrecoVenda = Value
        End Set
    End Property

    Public Property PrecoCustoAnterior() As Decimal
        Get
            Return mPrecoCustoAnterior
        End Get
        Set(ByVal Value As Decimal)
            mPrecoCustoAnterior = Value
        End Set
    End Property

    Public Property PrecoCusto() As Decimal
        Get
            Return mPrecoCusto
        End Get
        Set(ByVal Value As Decimal)
            mPrecoCusto = Value
        End Set
    End Property

    Public Property MargemLucroDesejada() As Decimal
        Get
            Return mMargemLucroDesejada
        End Get
        Set(ByVal Value As Decimal)
            mMargemLucroDesejada = Value
        End Set
    End Property

    Public Property PrecoCustoMedio() As Decimal
        Get
            Return mPrecoCustoMedio
        End Get
        Set(ByVal Value As Decimal)
            mPrecoCustoMedio = Value
        End Set
    End Property

    Public Property EstoqueMinimo() As Decimal
        Get
            Return mEstoqueMinimo
        End Get
        Set(ByVal Value As Decimal)
            mEstoqueMinimo = Value
        End Set
    End Property

    Public Property EstoqueMaximo() As Decimal
        Get
            Return mEstoqueMaximo
        End Get
        Set(ByVal Value As Decimal)
            mEstoqueMaximo = Value
        End Set
    End Property

    Public Property EstoqueFisico() As Decimal
        Get
            Return mEstoqueFisico
        End Get
        Set(ByVal Value As Decimal)
            mEstoqueFisico = Value
        End Set
    End Property

    Public Property DataUltimaCompra() As Date
        Get
            Return mDataUltimaCompra
        End Get
        Set(ByVal Value As Date)
            mDataUltimaCompra = Value
        End Set
    End Property

    Public Property DataAcerto() As Date
        Get
            Return mDataAcerto
        End Get
        Set(ByVal Value As Date)
            mDataAcerto = Value
        End Set
    End Property

    Public Property Comissao() As Boolean
        Get
            Return mComissao
        End Get
        Set(ByVal Value As Boolean)
            mComissao = Value
        End Set
    End Property

    Public Property Inativo() As Boolean
        Get
            Return mInativo
        End Get
        Set(ByVal Value As Boolean)
            mInativo = Value
        End Set
    End Property

    Public Property CodigoAliquota() As Short
        Get
            Return mCodigoAliquota
        End Get
        Set(ByVal Value As Short)
            mCodigoAliquota = Value
        End Set
    End Property

    Public Property CodigoSubGrupo() As Short
        Get
            Return mCodigoSubGrupo
        End Get
        Set(ByVal Value As Short)
            mCodigoSubGrupo = Value
        End Set
    End Property

    Public Property CodigoBarra() As String
        Get
            Return mCodigoBarra
        End Get
        Set(ByVal Value As String)
            mCodigoBarra = Value
        End Set
    End Property

    Public Property ExclusivoPosto() As Boolean
        Get
            Return mExclusivoPosto
        End Get
        Set(ByVal Value As Boolean)
            mExclusivoPosto = Value
        End Set
    End Property

    Public Property ExclusivoLoja() As Boolean
        Get
            Return mExclusivoLoja
        End Get
        Set(ByVal Value As Boolean)
            mExclusivoLoja = Value
        End Set
    End Property

    Public Property TipoCombustivel() As String
        Get
            Return mTipoCombustivel
        End Get
        Set(ByVal Value As String)
            mTipoCombustivel = Value
        End Set
    End Property

    Public Property DescontoEspecial() As Decimal
        Get
            Return mDescontoEspecial
        End Get
        Set(ByVal Value As Decimal)
            mDescontoEspecial = Value
        End Set
    End Property

    Public Property PercentualComissao() As Decimal
        Get
            Return mPercentualComissao
        End Get
        Set(ByVal Value As Decimal)
            mPercentualComissao = Value
        End Set
    End Property

    Public Property ImprimeCupomFiscal() As Boolean
        Get
            Return mImprimeCupomFiscal
        End Get
        Set(ByVal Value As Boolean)
            mImprimeCupomFiscal = Value
        End Set
    End Property

    Public Property ComissaoEmPercentual() As Boolean
        Get
            Return mComissaoEmPercentual
        End Get
        Set(ByVal Value As Boolean)
            mComissaoEmPercentual = Value
        End Set
    End Property

    Public Property CSTICMS() As Short
        Get
            Return mCSTICMS
        End Get
        Set(ByVal Value As Short)
            mCSTICMS = Value
        End Set
    End Property

    Public Property CSTIPI() As Short
        Get
            Return mCSTIPI
        End Get
        Set(ByVal Value As Short)
            mCSTIPI = Value
        End Set
    End Property

    Public Property CSTCOFINS() As Short
        Get
            Return mCSTCOFINS
        End Get
        Set(ByVal Value As Short)
            mCSTCOFINS = Value
        End Set
    End Property

    Public Property CSTPIS() As Short
        Get
            Return mCSTPIS
        End Get
        Set(ByVal Value As Short)
            mCSTPIS = Value
        End Set
    End Property

    Public Property CodigoNCM() As String
        Get
            Return mCodigoNCM
        End Get
        Set(ByVal Value As String)
            mCodigoNCM = Value
        End Set
    End Property

    Public Property TipoProduto() As Short
        Get
            Return mTipoProduto
        End Get
        Set(ByVal Value As Short)
            mTipoProduto = Value
        End Set
    End Property

    Public Property CodigoServico() As Short
        Get
            Return mCodigoServico
        End Get
        Set(ByVal Value As Short)
            mCodigoServico = Value
        End Set
    End Property

    Public Property DataAlteracao() As Date
        Get
            Return mDataAlteracao
        End Get
        Set(ByVal Value As Date)
            mDataAlteracao = Value
        End Set
    End Property

    Public Property CodigoANP() As String
        Get
            Return mCodigoANP
        End Get
        Set(ByVal Value As String)
            mCodigoANP = Value
        End Set
    End Property

    Public Property CEST() As String
        Get
            Return mCEST
        End Get
        Set(ByVal Value As String)
            mCEST = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes every field of this object over the Produto row whose Codigo is pCodigo, then copies
    ''' the sale price into that product's Estoque rows. Codigo itself is in the SET list, so the
    ''' row is renumbered when mCodigo differs from pCodigo. pEmpresaAlterar limits the price copy
    ''' to one company (0 means all), while pEmpresaIntegracaoNuvem only goes into the cloud record.
    ''' The result is True only when both updates touch at least one row.
    ''' </summary>
    Public Function Alterar(ByVal pCodigo As Integer, ByVal pEmpresaAlterar As Short, ByVal pEmpresaIntegracaoNuvem As Short) As Boolean
        Alterar = False

        Try
            ' The mode-2 helper calls take a "column = " prefix and a value and extend the global
            ' gSQL. The leading comma on every prefix except the first separates the SET
            ' assignments.
            gSQL = "UPDATE Produto SET "
            sqlNumero(2, "[Codigo do Grupo] = ", mCodigoGrupo.ToString)
            sqlNumero(2, ", Codigo = ", mCodigo.ToString)
            sqlTexto(2, ", Nome = ", mNome)
            sqlTexto(2, ", Unidade = ", mUnidade)
            sqlValor(2, ", [Preco de Venda] = ", mPrecoVenda.ToString)
            sqlValor(2, ", [Preco de Custo Anterior] = ", mPrecoCustoAnterior.ToString)
            sqlValor(2, ", [Preco de Custo] = ", mPrecoCusto.ToString)
            sqlValor(2, ", [Margem de Lucro Desejada] = ", mMargemLucroDesejada.ToString)
            sqlValor(2, ", [Preco de Custo Medio] = ", mPrecoCustoMedio.ToString)
            sqlValor(2, ", [Estoque Minimo] = ", mEstoqueMinimo.ToString)
            sqlValor(2, ", [Estoque Maximo] = ", mEstoqueMaximo.ToString)
            sqlValor(2, ", [Estoque Fisico] = ", mEstoqueFisico.ToString)
            sqlData(2, ", [Data da Ultima Compra] = ", mDataUltimaCompra.ToString)
            sqlData(2, ", [Data do Acerto] = ", mDataAcerto.ToString)
            sqlBoolean(2, ", Comissao = ", mComissao.ToString)
            sqlBoolean(2, ", Inativo = ", mInativo.ToString)
            sqlNumero(2, ", [Codigo da Aliquota] = ", mCodigoAliquota.ToString)
            sqlNumero(2, ", [Codigo do SubGrupo] = ", mCodigoSubGrupo.ToString)
            sqlTexto(2, ", [Codigo de Barra] = ", mCodigoBarra)
            sqlBoolean(2, ", [Exclusivo Posto] = ", mExclusivoPosto.ToString)
            sqlBoolean(2, ", [Exclusivo Loja] = ", mExclusivoLoja.ToString)
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlValor(2, ", [Desconto Especial] = ", mDescontoEspecial.ToString)
            sqlValor(2, ", [Percentual da Comissao] = ", mPercentualComissao.ToString)
            sqlBoolean(2, ", [Imprime Cupom Fiscal] = ", mImprimeCupomFiscal.ToString)
            sqlBoolean(2, ", [Comissao Em Percentual] = ", mComissaoEmPercentual.ToString)
            sqlNumero(2, ", [CST ICMS] = ", mCSTICMS.ToString)
            sqlNumero(2, ", [CST IPI] = ", mCSTIPI.ToString)
            sqlNumero(2, ", [CST COFINS] = ", mCSTCOFINS.ToString)
            sqlNumero(2, ", [CST PIS] = ", mCSTPIS.ToString)
            sqlTexto(2, ", [Codigo NCM] = ", mCodigoNCM)
            sqlNumero(2, ", [Tipo de Produto] = ", mTipoProduto.ToString)
            sqlNumero((2), ", [Codigo do Servico] = ", CodigoServico.ToString)
            sqlDataHora(2, ", [Data da Alteracao] = ", mDataAlteracao.ToString)
            sqlTexto(2, ", [Codigo ANP] = ", mCodigoANP)
            sqlTexto(2, ", CEST = ", mCEST)
            ' The filter uses the parameter, not mCodigo, so the row matched is the one the caller
            ' names even if the Codigo field was edited.
            gSQL = gSQL + " WHERE Codigo = " & pCodigo

            cmd = New OleDbCommand(gSQL, gConn)

            ' Zero rows means no product had that code, and the function leaves with False and no
            ' message. The cloud record is queued only when the row really changed, and it carries
            ' pCodigo, the code before any renumbering.
            If cmd.ExecuteNonQuery > 0 Then
                IncluiIntegracaoNuvem("ALTERAR", pEmpresaIntegracaoNuvem, pCodigo)
            Else
                Exit Function
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Exit Function inside a Try still runs the Finally block, so the command is disposed
            ' on this path too.
            Exit Function
        Finally
            cmd.Dispose()
        End Try

        ' Reached only after the Produto update succeeded. The price copy targets the Estoque rows
        ' of mCodigo, and a False result here does not reverse the Produto change.
        If AlteraPrecoVendaEstoque(pEmpresaAlterar) Then
            Alterar = True
        Else
            MessageBox.Show("Erro na alteração do estoque.", "Erro desconhecido!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Function

    ''' <summary>
    ''' Deletes every Estoque row for mCodigo across all companies. It returns True only if at least
    ''' one row was deleted, so a product with no stock rows reports False.
    ''' </summary>
    Public Function ExcluiEstoque() As Boolean
        ExcluiEstoque = False

        Try
            gSQL = ""
            gSQL = gSQL + "DELETE"
            gSQL = gSQL + "  FROM Estoque "
            gSQL = gSQL + " WHERE [Codigo do Produto2] = " & mCodigo

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ExcluiEstoque = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: ExcluiEstoque", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the Produto row by pCodigo, but the Estoque and SubEstoque cleanup that follows keys
    ''' on mCodigo. Callers must first load the same product, for example with LocalizarCodigo, so
    ''' the two codes match.
    ''' </summary>
    Public Function Excluir(ByVal pCodigo As Integer) As Boolean
        Excluir = False

        Try
            gSQL = "DELETE FROM Produto"
            gSQL = gSQL + " WHERE Codigo = " & pCodigo

            cmd = New OleDbCommand(gSQL, gConn)
            ' No matching product: the function returns False without touching the stock tables.
            If cmd.ExecuteNonQuery = 0 Then
                Exit Function
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

        ' Cleanup runs Estoque first, then SubEstoque. The Produto row is already gone by the time
        ' either step reports failure.
        If ExcluiEstoque() Then
            If ExcluiSubEstoque() Then
                Excluir = True
            Else
                MessageBox.Show("Erro na exclusão do Sub-Estoque.", "Erro desconhecido!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            MessageBox.Show("Erro na exclusão do estoque.", "Erro desconhecido!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Function

    ''' <summary>
    ''' Same pattern as ExcluiEstoque, but for SubEstoque, whose key column is [Codigo do Produto]
    ''' rather than [Codigo do Produto2].
    ''' </summary>
    Public Function ExcluiSubEstoque() As Boolean
        ExcluiSubEstoque = False

        Try
            gSQL = ""
            gSQL = gSQL + "DELETE"
            gSQL = gSQL + "  FROM SubEstoque "
            gSQL = gSQL + " WHERE [Codigo do Produto] = " & mCodigo

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ExcluiSubEstoque = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: ExcluiSubEstoque", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Creates one Estoque row per company number, from 1 up to the highest Codigo in Empresas.
    ''' Each row has zero quantities and the current sale price; with a highest code of 3 it inserts
    ''' rows for companies 1, 2 and 3.
    ''' </summary>
    Public Function IncluiEstoque() As Boolean
        Dim xEmpresa As Short
        ' Evaluated at declaration, before the loop builds gSQL. UltimaEmpresa overwrites gSQL and
        ' cmd itself, so calling it inside the loop would replace the statement being assembled.
        Dim sqlUltimaEmpresa As Short = UltimaEmpresa()

        IncluiEstoque = False

        Try
            For xEmpresa = 1 To sqlUltimaEmpresa
                gSQL = "INSERT INTO Estoque ( "
                gSQL = gSQL + "Empresa, [Grupo do Produto], [Codigo do Produto2], "
                gSQL = gSQL + "Quantidade, [Preco de Venda], [Quantidade Temporaria] "
                gSQL = gSQL + ") VALUES ( "

                ' Mode-1 calls take the value first and a suffix second. The separators ", " and
                ' the closing " )" therefore come from the third argument.
                sqlNumero(1, xEmpresa, ", ")
                sqlNumero(1, mCodigoGrupo, ", ")
                sqlNumero(1, mCodigo, ", ")
                sqlValor(1, 0, ", ")
                sqlValor(1, mPrecoVenda, ", ")
                sqlValor(1, 0, " )")

                cmd = New OleDbCommand(gSQL, gConn)
                ' A zero-row insert stops the loop at once with False. Rows already inserted for
                ' earlier companies stay in the table.
                If cmd.ExecuteNonQuery = 0 Then
                    Exit Function
                End If
            Next
        Catch
            MessageBox.Show(Err.Description, "Erro: IncluiEstoque", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

        IncluiEstoque = True

    End Function

    ''' <summary>
    ''' Inserts this object as a new Produto row, then builds its Estoque and SubEstoque rows. Only
    ''' when all three steps succeed does it record an INCLUIR cloud entry under pEmpresa. mCodigo
    ''' must be set beforehand, since the insert takes the code from it rather than generating one.
    ''' </summary>
    Public Function Incluir(ByVal pEmpresa As Short) As Boolean
        Incluir = False

        Try
            gSQL = "INSERT INTO Produto ( [Codigo do Grupo], Codigo, Nome, "

            gSQL = gSQL + "Unidade, [Preco de Venda], [Preco de Custo Anterior], [Preco de Custo], [Margem de Lucro Desejada], [Preco de Custo Medio], "
            gSQL = gSQL + "[Estoque Minimo], [Estoque Maximo], [Estoque Fisico], [Data da Ultima Compra], [Data do Acerto], "
            gSQL = gSQL + "Comissao, Inativo, [Codigo da Aliquota], [Codigo do SubGrupo], [Codigo de Barra], [Exclusivo Posto], "
            gSQL = gSQL + "[Exclusivo Loja], [Tipo de Combustivel], [Desconto Especial], [Percentual da Comissao], [Imprime Cupom Fiscal], "
            gSQL = gSQL + "[Comissao Em Percentual], [CST ICMS], [CST IPI], [CST COFINS], [CST PIS], "
            gSQL = gSQL + "[Codigo NCM], [Tipo de Produto], [Codigo do Servico], [Data da Alteracao], [Codigo ANP], CEST ) VALUES ( "

            ' Values are appended in exactly the column order listed above, and the last call
            ' closes the VALUES list with " )".
            sqlNumero(1, mCodigoGrupo.ToString, ", ")
            sqlNumero(1, mCodigo.ToString, ", ")
            sqlTexto(1, mNome, ", ")

            sqlTexto(1, mUnidade, ", ")
            sqlValor(1, mPrecoVenda.ToString, ", ")
            sqlValor(1, mPrecoCustoAnterior.ToString, ", ")
            sqlValor(1, mPrecoCusto.ToString, ", ")
            sqlValor(1, mMargemLucroDesejada.ToString, ", ")
            sqlValor(1, mPrecoCustoMedio.ToString, ", ")
            sqlValor(1, mEstoqueMinimo.ToString, ", ")
            sqlValor(1, mEstoqueMaximo.ToString, ", ")
            sqlValor(1, mEstoqueFisico.ToString, ", ")
            sqlData(1, mDataUltimaCompra.ToString, ", ")
            sqlData(1, mDataAcerto.ToString, ", ")
            sqlBoolean(1, mComissao.ToString, ", ")
            sqlBoolean(1, mInativo.ToString, ", ")
            sqlNumero(1, mCodigoAliquota.ToString, ", ")
            sqlNumero(1, mCodigoSubGrupo.ToString, ", ")
            sqlTexto(1, mCodigoBarra, ", ")
            sqlBoolean(1, mExclusivoPosto.ToString, ", ")
            sqlBoolean(1, mExclusivoLoja.ToString, ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlValor(1, mDescontoEspecial.ToString, ", ")
            sqlValor(1, mPercentualComissao.ToString, ", ")
            sqlBoolean(1, mImprimeCupomFiscal.ToString, ", ")
            sqlBoolean(1, mComissaoEmPercentual.ToString, ", ")
            sqlNumero(1, mCSTICMS.ToString, ", ")
            sqlNumero(1, mCSTIPI.ToString, ", ")
            sqlNumero(1, mCSTCOFINS.ToString, ", ")
            sqlNumero(1, mCSTPIS.ToString, ", ")
            sqlTexto(1, mCodigoNCM, ", ")
            sqlNumero(1, mTipoProduto.ToString, ", ")
            sqlNumero(1, mCodigoServico.ToString, ", ")
            sqlDataHora(1, mDataAlteracao.ToString, ", ")
            sqlTexto(1, mCodigoANP, ", ")
            sqlTexto(1, mCEST, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery = 0 Then
                Exit Function
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        Finally
            cmd.Dispose()
        End Try

        ' Stock rows are created after the product row so they refer to a code that already
        ' exists. The failure messages below appear after the Produto row has already been
        ' inserted.
        If IncluiEstoque() Then
            If IncluiSubEstoque() Then
                Incluir = True
                IncluiIntegracaoNuvem("INCLUIR", pEmpresa, mCodigo)
            Else
                MessageBox.Show("Erro na inclusão do Sub-Estoque.")
            End If
        Else
            MessageBox.Show("Erro na inclusão do estoque.")
        End If

    End Function

    ''' <summary>
    ''' Creates a zero-quantity SubEstoque row for every pair of company (1 to the highest Empresas
    ''' code) and sub-stock type (1 to the highest TipoSubEstoque code). Two companies and three
    ''' types give six inserts.
    ''' </summary>
    Public Function IncluiSubEstoque() As Boolean
        Dim xEmpresa As Short
        Dim xTipoSubEstoque As Short
        Dim sqlUltimaEmpresa As Short = UltimaEmpresa()
        ' Both upper bounds are read before any SQL is built, for the same reason as in
        ' IncluiEstoque: each lookup replaces gSQL and cmd.
        Dim sqlUltimoSubEstoque As Short = UltimoSubEstoque()

        IncluiSubEstoque = False

        Try
            For xEmpresa = 1 To sqlUltimaEmpresa
                For xTipoSubEstoque = 1 To sqlUltimoSubEstoque
                    gSQL = "INSERT INTO SubEstoque ( "
                    gSQL = gSQL + "Empresa, [Codigo do Produto], [Codigo do Tipo do SubEstoque], "
                    gSQL = gSQL + "Quantidade ) VALUES ( "

                    sqlNumero(1, xEmpresa, ", ")
                    sqlNumero(1, mCodigo, ", ")
                    sqlNumero(1, xTipoSubEstoque, ", ")
                    sqlValor(1, 0, " )")

                    cmd = New OleDbCommand(gSQL, gConn)
                    If cmd.ExecuteNonQuery = 0 Then
                        Exit Function
                    End If

                Next
            Next
        Catch
            MessageBox.Show(Err.Description, "Erro: IncluiSubEstoque", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        Finally
            cmd.Dispose()
        End Try
        IncluiSubEstoque = True
    End Function

    ''' <summary>
    ''' Moves to the nearest lower code: the filter keeps codes below mCodigo, and the descending
    ''' order with Top 1 picks the closest. With codes 3, 7 and 9 and mCodigo 9 it loads 7. With
    ''' mCodigo 3 nothing is found, it returns False, and the fields stay unchanged.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False

        Dim xCondicao As String = " WHERE Codigo < " & mCodigo
        Dim xOrdem As String = "ORDER BY Codigo DESC"
        gSQL = PreparaSQL(xCondicao, xOrdem)

        LocalizarAnterior = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Exact lookup by code. On success every field is overwritten through AtribuiValor.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pCodigo As Integer) As Boolean
        LocalizarCodigo = False

        Dim xCondicao As String = " WHERE Codigo = " & pCodigo
        gSQL = PreparaSQL(xCondicao, "")

        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' The barcode goes through PreparaTexto before it is placed in the condition. Only one row is
    ''' read and there is no ORDER BY, so with duplicate barcodes the database decides which one
    ''' loads.
    ''' </summary>
    Public Function LocalizarCodigoBarra(ByVal pCodigoBarra As String) As Boolean
        LocalizarCodigoBarra = False

        Dim xCondicao As String = " WHERE [Codigo de Barra] = " + PreparaTexto(pCodigoBarra)
        gSQL = PreparaSQL(xCondicao, "")

        LocalizarCodigoBarra = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Same single-row behaviour as LocalizarCodigoBarra, applied to an exact match on Nome.
    ''' </summary>
    Public Function LocalizarNome(ByVal pNome As String) As Boolean
        LocalizarNome = False
        gSQL = PreparaSQL(" WHERE Nome = " + PreparaTexto(pNome), "")
        LocalizarNome = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' No filter, ascending order and Top 1 together load the lowest code.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False
        Dim xOrdem As String = "ORDER BY Codigo ASC"
        gSQL = PreparaSQL("", xOrdem)
        LocalizarPrimeiro = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior. With codes 3, 7 and 9 and mCodigo 3 it loads 7, and at the
    ''' highest code it returns False.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False

        Dim xCondicao As String = " WHERE Codigo > " & mCodigo
        Dim xOrdem As String = "ORDER BY Codigo ASC"
        gSQL = PreparaSQL(xCondicao, xOrdem)

        LocalizarProximo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' No filter with descending order loads the highest code.
    ''' </summary>
    Public Function LocalizarUltimo() As Boolean
        LocalizarUltimo = False
        Dim xOrdem As String = "ORDER BY Codigo DESC"
        gSQL = PreparaSQL("", xOrdem)
        LocalizarUltimo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Same search as LocalizarAnterior, but the reference code comes from the argument instead of
    ''' mCodigo. It can therefore run before any product has been loaded.
    ''' </summary>
    Public Function LocalizarUltimoMenorQue(ByVal pCodigoReferencia As Int32) As Boolean
        LocalizarUltimoMenorQue = False

        Dim xCondicao As String = " WHERE Codigo < " + pCodigoReferencia.ToString()
        Dim xOrdem As String = "ORDER BY Codigo DESC"
        gSQL = PreparaSQL(xCondicao, xOrdem)

        LocalizarUltimoMenorQue = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Fills a DataSet table named "Produto" with the rows of whatever query is passed in. On an
    ''' error a message box is shown and the function result is left as Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim wDS As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)

            daTabela.Fill(wDS, "Produto")

            MontaDS = wDS

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            daTabela.Dispose()
            wDS.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Renumbers all products 1, 2, 3 and so on, ordered by group and then by name. It snapshots
    ''' every product, empties Produto, Estoque, SubEstoque and EstoquePadrao, then reinserts each
    ''' snapshot row through Incluir under its new code. Incluir also rebuilds zero-quantity stock
    ''' rows and writes an INCLUIR cloud record for each product. Example: group 1 "Agua" (code 9),
    ''' group 1 "Zinco" (code 4) and group 2 "Arroz" (code 15) become codes 1, 2 and 3.
    ''' </summary>
    Public Function zzMudaSequenciaCodigo(ByVal pEmpresa As Short) As Boolean
        Dim sqlCodigo As Integer = 0

        Dim xProduto As Integer
        Dim sqlMaxProduto As Integer
        Dim dsProduto As New DataSet
        Dim dvProduto As New DataView

        zzMudaSequenciaCodigo = False

        ' The snapshot must be taken before the DELETE below, because it is the only copy of the
        ' product data that the reinsertion reads.
        gSQL = PreparaSQL("", "ORDER BY [Codigo do Grupo], Nome")
        dsProduto = MontaDS(gSQL)
        dvProduto = dsProduto.Tables(0).DefaultView

        gSQL = "DELETE FROM Produto"
        cmd = New OleDbCommand(gSQL, gConn)
        ' An empty Produto table deletes zero rows, so the procedure stops here and returns False.
        If cmd.ExecuteNonQuery = 0 Then
            MessageBox.Show(Err.Description, "Erro ao excluir produtos.", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            gSQL = "DELETE FROM Estoque"
            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the number of rows affected, so an empty Estoque table still
            ' passes this check. Only the Produto delete requires rows to exist.
            If cmd.ExecuteNonQuery < 0 Then
                MessageBox.Show(Err.Description, "Erro ao excluir estoque.", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                gSQL = "DELETE FROM SubEstoque"
                cmd = New OleDbCommand(gSQL, gConn)
                If cmd.ExecuteNonQuery < 0 Then
                    MessageBox.Show(Err.Description, "Erro ao excluir Sub-Estoque.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    ' EstoquePadrao is emptied here, and nothing in this method inserts rows back
                    ' into it.
                    gSQL = "DELETE FROM EstoquePadrao"
                    cmd = New OleDbCommand(gSQL, gConn)
                    If cmd.ExecuteNonQuery < 0 Then
                        MessageBox.Show(Err.Description, "Erro ao excluir EstoquePadrao.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        ' sqlCodigo starts at 0 and is incremented before each use, so the first
                        ' product in the view gets code 1.
                        sqlMaxProduto = dvProduto.Count - 1
                        For xProduto = 0 To sqlMaxProduto
                            sqlCodigo = sqlCodigo + 1

                            mCodigoGrupo = CType(dvProduto.Item(xProduto). _
                                      Item("Codigo do Grupo"), Short)
                            mCodigo = sqlCodigo
                            mNome = CType(dvProduto.Item(xProduto).Item("Nome"), String)
                            mUnidade = CType(dvProduto.Item(xProduto).Item("Unidade"), String)
                            mPrecoVenda = CType(dvProduto.Item(xProduto). _
                                      Item("Preco de Venda"), Decimal)
                            mPrecoCustoAnterior = CType(dvProduto.Item(xProduto). _
                                      Item("Preco de Custo Anterior"), Decimal)
                            mPrecoCusto = CType(dvProduto.Item(xProduto). _
                                      Item("Preco de Custo"), Decimal)
                            mMargemLucroDesejada = CType(dvProduto.Item(xProduto). _
                                      Item("Margem de Lucro Desejada"), Decimal)
                            mPrecoCustoMedio = CType(dvProduto.Item(xProduto). _
                                      Item("Preco de Custo Medio"), Decimal)
                            mEstoqueMinimo = CType(dvProduto.Item(xProduto). _
                                      Item("Estoque Minimo"), Decimal)
                            mEstoqueMaximo = CType(dvProduto.Item(xProduto). _
                                      Item("Estoque Maximo"), Decimal)
                            mEstoqueFisico = CType(dvProduto.Item(xProduto). _
                                      Item("Estoque Fisico"), Decimal)

                            ' Only the three date columns are checked for DBNull. A null in any
                            ' other column makes its CType conversion throw.
                            If IsDBNull(dvProduto.Item(xProduto). _
                                        Item("Data da Ultima Compra")) Then
                                ' A null date becomes the time-only value "00:00:00", the same
                                ' placeholder AtribuiValor uses.
                                mDataUltimaCompra = CType("00:00:00", Date)
                            Else
                                mDataUltimaCompra = CType(dvProduto.Item(xProduto). _
                                                          Item("Data da Ultima Compra"), Date)
                            End If

                            If IsDBNull(dvProduto.Item(xProduto).Item("Data do Acerto")) Then
                                mDataAcerto = CType("00:00:00", Date)
                            Else
                                mDataAcerto = CType(dvProduto.Item(xProduto). _
                                                    Item("Data do Acerto"), Date)
                            End If

                            mComissao = CType(dvProduto.Item(xProduto).Item("Comissao"), Boolean)
                            mInativo = CType(dvProduto.Item(xProduto).Item("Inativo"), Boolean)
                            mCodigoAliquota = CType(dvProduto.Item(xProduto).Item("Codigo da Aliquota"), Short)
                            mCodigoSubGrupo = CType(dvProduto.Item(xProduto).Item("Codigo do SubGrupo"), Short)
                            mCodigoBarra = CType(dvProduto.Item(xProduto).Item("Codigo de Barra"), String)
                            mExclusivoPosto = CType(dvProduto.Item(xProduto).Item("Exclusivo Posto"), Boolean)
                            mExclusivoLoja = CType(dvProduto.Item(xProduto).Item("Exclusivo Loja"), Boolean)
                            mTipoCombustivel = CType(dvProduto.Item(xProduto).Item("Tipo de Combustivel"), String)
                            mDescontoEspecial = CType(dvProduto.Item(xProduto). _
                                      Item("Desconto Especial"), Decimal)
                            mPercentualComissao = CType(dvProduto.Item(xProduto). _
                                      Item("Percentual da Comissao"), Decimal)
                            mImprimeCupomFiscal = CType(dvProduto.Item(xProduto). _
                                      Item("Imprime Cupom Fiscal"), Boolean)
                            mComissaoEmPercentual = CType(dvProduto.Item(xProduto). _
                                      Item("Comissao Em Percentual"), Boolean)
                            mCSTICMS = CType(dvProduto.Item(xProduto).Item("CST ICMS"), Short)
                            mCSTIPI = CType(dvProduto.Item(xProduto).Item("CST IPI"), Short)
                            mCSTCOFINS = CType(dvProduto.Item(xProduto).Item("CST COFINS"), Short)
                            mCSTPIS = CType(dvProduto.Item(xProduto).Item("CST PIS"), Short)
                            mCodigoNCM = CType(dvProduto.Item(xProduto).Item("Codigo NCM"), String)
                            mTipoProduto = CType(dvProduto.Item(xProduto).Item("Tipo de Produto"), Short)
                            mCodigoServico = CType(dvProduto.Item(xProduto).Item("Codigo do Servico"), Short)

                            If IsDBNull(dvProduto.Item(xProduto).Item("Data da Alteracao")) Then
                                mDataAlteracao = CType("00:00:00", Date)
                            Else
                                mDataAlteracao = CType(dvProduto.Item(xProduto).Item("Data da Alteracao"), Date)
                            End If

                            mCodigoANP = CType(dvProduto.Item(xProduto).Item("Codigo ANP"), String)
                            mCEST = CType(dvProduto.Item(xProduto).Item("CEST"), String)

                            ' Incluir reads the fields just assigned above. The loop moves on to
                            ' the next product whatever Incluir returns, and the method returns
                            ' True once the loop finishes.
                            Incluir(pEmpresa)
                        Next

                        zzMudaSequenciaCodigo = True
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Copies mPrecoVenda into the Estoque rows of mCodigo. A positive pEmpresa restricts the
    ''' update to that company, while 0 updates every company's row. Returns True only when at least
    ''' one row changed.
    ''' </summary>
    Private Function AlteraPrecoVendaEstoque(ByVal pEmpresa As Short) As Boolean
        AlteraPrecoVendaEstoque = False

        Try
            gSQL = ""
            gSQL = gSQL + "UPDATE Estoque SET "
            ' Mode-2 call: "[Preco de Venda] = " is the prefix and the price is the value, so no
            ' leading comma is needed.
            sqlValor(2, "[Preco de Venda] = ", mPrecoVenda)
            gSQL = gSQL + " WHERE [Codigo do Produto2] = " & mCodigo

            If pEmpresa > 0 Then
                gSQL = gSQL + " AND Empresa = " & pEmpresa
            End If

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                AlteraPrecoVendaEstoque = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Copies the current row of drTabela into the properties, so it may only run after a
    ''' successful Read. xProceso tracks which column is being read, so the log written on failure
    ''' shows where the copy stopped. Properties after that point keep their earlier values, and
    ''' Localizar still reports success.
    ''' </summary>
    Private Sub AtribuiValor()
        Dim xProceso As Short

        Try
            xProceso = 1
            CodigoGrupo = drTabela.Item("Codigo do Grupo")

            xProceso = 2
            Codigo = drTabela.Item("Codigo")

            xProceso = 3
            Nome = drTabela.Item("Nome")

            xProceso = 4
            Unidade = drTabela.Item("Unidade")

            xProceso = 5
            PrecoVenda = drTabela.Item("Preco de Venda")

            xProceso = 6
            PrecoCustoAnterior = drTabela.Item("Preco de Custo Anterior")

            xProceso = 7
            PrecoCusto = drTabela.Item("Preco de Custo")

            xProceso = 8
            MargemLucroDesejada = drTabela.Item("Margem de Lucro Desejada")

            xProceso = 9
            PrecoCustoMedio = drTabela.Item("Preco de Custo Medio")

            xProceso = 10
            EstoqueMinimo = drTabela.Item("Estoque Minimo")

            xProceso = 11
            EstoqueMaximo = drTabela.Item("Estoque Maximo")

            xProceso = 12
            EstoqueFisico = drTabela.Item("Estoque Fisico")

            xProceso = 13
            ' A null date is replaced by "00:00:00" converted to Date, matching
            ' zzMudaSequenciaCodigo.
            If IsDBNull(drTabela.Item("Data da Ultima Compra")) Then
                DataUltimaCompra = CType("00:00:00", Date)
            Else
                DataUltimaCompra = drTabela.Item("Data da Ultima Compra")
            End If

            xProceso = 14
            If IsDBNull(drTabela.Item("Data do Acerto")) Then
                DataAcerto = CType("00:00:00", Date)
            Else
                DataAcerto = drTabela.Item("Data do Acerto")
            End If

            xProceso = 15
            Comissao = drTabela.Item("Comissao")

            xProceso = 16
            Inativo = drTabela.Item("Inativo")

            xProceso = 17
            CodigoAliquota = drTabela.Item("Codigo da Aliquota")

            xProceso = 18
            CodigoSubGrupo = drTabela.Item("Codigo do SubGrupo")

            xProceso = 19
            CodigoBarra = drTabela.Item("Codigo de Barra")

            xProceso = 20
            ExclusivoPosto = drTabela.Item("Exclusivo Posto")

            xProceso = 21
            ExclusivoLoja = drTabela.Item("Exclusivo Loja")

            xProceso = 22
            TipoCombustivel = drTabela.Item("Tipo de Combustivel")

            xProceso = 23
            DescontoEspecial = drTabela.Item("Desconto Especial")

            xProceso = 24
            PercentualComissao = drTabela.Item("Percentual da Comissao")

            xProceso = 25
            ImprimeCupomFiscal = drTabela.Item("Imprime Cupom Fiscal")

            xProceso = 26
            ComissaoEmPercentual = drTabela.Item("Comissao Em Percentual")

            xProceso = 27
            CSTICMS = drTabela.Item("CST ICMS")

            xProceso = 28
            CSTIPI = drTabela.Item("CST IPI")

            xProceso = 29
            CSTCOFINS = drTabela.Item("CST COFINS")

            xProceso = 30
            CSTPIS = drTabela.Item("CST PIS")

            xProceso = 31
            CodigoNCM = drTabela.Item("Codigo NCM")

            xProceso = 32
            TipoProduto = drTabela.Item("Tipo de Produto")

            xProceso = 32
            CodigoServico = drTabela.Item("Codigo do Servico")

            xProceso = 33
            If IsDBNull(drTabela.Item("Data da Alteracao")) Then
                DataAlteracao = CType("00:00:00", Date)
            Else
                DataAlteracao = drTabela.Item("Data da Alteracao")
            End If

            xProceso = 34
            CodigoANP = drTabela.Item("Codigo ANP")

            xProceso = 35
            CEST = drTabela.Item("CEST")

        Catch ex As Exception
            ' Errors are logged rather than shown, so a bad column value does not interrupt the
            ' lookup that called this method.
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xProceso)
        End Try

    End Sub

    ''' <summary>
    ''' Função responsável por incluir as informações na tabela de integração com a nuvem
    ''' </summary>
    ''' <param name="pTipoOperacao">Informar o tipo de operação realizada: Incluir, Alterar, Excluir</param>
    ''' <param name="pEmpresa">O código da empresa pode ser o valor 0 OU o verdadeiro código caso seja possível identificar</param>
    ''' <param name="pCodigoProduto">O código do produto alterado</param>
    Private Sub IncluiIntegracaoNuvem(ByVal pTipoOperacao As String, ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer)
        Dim msgRetornoIncluir As Boolean

        IntegracaoNuvem.Empresa = pEmpresa
        ' The timestamp is the current moment as day/month/year followed by 24-hour time.
        IntegracaoNuvem.Data = Format(Now, "dd/MM/yyyy") & " " & Format(Now, "HH:mm:ss")
        IntegracaoNuvem.NomeTabela = "Produto"
        ' The key joins company and product with "|@|" and ends with a trailing separator: company
        ' 2 and product 150 give "2|@|150|@|".
        IntegracaoNuvem.ChaveAcesso = CStr(pEmpresa) & "|@|" & pCodigoProduto & "|@|"
        IntegracaoNuvem.TipoOperacao = pTipoOperacao
        IntegracaoNuvem.IntegradoEm = "00:00:00"

        msgRetornoIncluir = IntegracaoNuvem.Incluir()

        ' A failed Incluir is only logged. The callers here, Alterar and Incluir, do not learn of
        ' it.
        If Not msgRetornoIncluir Then
            CriaLogRN("cProduto:IncluiIntegracaoNuvem - Erro não identificado.", Err.Description, "Tabela=" & IntegracaoNuvem.NomeTabela & " - Chv.Acesso=" & IntegracaoNuvem.ChaveAcesso)
        End If
    End Sub

    ''' <summary>
    ''' Runs the statement in gSQL. pQtdRegistro above 0 inserts "Top n" after the first six
    ''' characters, so gSQL must start with "SELECT". pLeRegistro reads the first row and sets the
    ''' result by whether one exists, and pAtribuiValor copies that row into the properties. pFecha
    ''' closes the reader and disposes the command; with pFecha False the caller owns drTabela and
    ''' cmd and must close them.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Localizar = False
        Dim xTamanho As Short = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Mid(gSQL, 7, ...) starts at the space after "SELECT", so the pieces join with single
            ' spaces. For example, "SELECT Codigo FROM Empresas ..." becomes "SELECT Top 1 Codigo
            ' FROM Empresas ...".
            gSQL = Mid(gSQL, 1, 6) + " Top " & pQtdRegistro & Mid(gSQL, 7, xTamanho - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If pLeRegistro Then
                If drTabela.Read() Then
                    Localizar = True

                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' Without a read, True only means the query executed, and the caller then reads
                ' drTabela itself.
                Localizar = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds a SELECT of every Produto column, then appends the condition and the order.
    ''' Conditions passed in start with " WHERE" and orders with "ORDER BY". Trim removes the
    ''' trailing spaces left when either part is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        PreparaSQL = Trim("SELECT [Codigo do Grupo], Codigo, Nome, Unidade, [Preco de Venda], " & _
                  "[Preco de Custo Anterior], [Preco de Custo], [Margem de Lucro Desejada], " & _
                  "[Preco de Custo Medio], [Estoque Minimo], [Estoque Maximo], [Estoque Fisico], " & _
                  "[Data da Ultima Compra], [Data do Acerto], Comissao, Inativo, " & _
                  "[Codigo da Aliquota], [Codigo do SubGrupo], [Codigo de Barra], " & _
                  "[Exclusivo Posto], [Exclusivo Loja], [Tipo de Combustivel], " & _
                  "[Desconto Especial], [Percentual da Comissao], [Imprime Cupom Fiscal], " & _
                  "[Comissao Em Percentual], [CST ICMS], [CST IPI], [CST COFINS], [CST PIS], " & _
                  "[Codigo NCM], [Tipo de Produto], [Codigo do Servico], [Data da Alteracao], " & _
                  "[Codigo ANP], CEST FROM Produto " & pCondicao & " " & pTipoOrdem)
    End Function

    ''' <summary>
    ''' Returns the highest Codigo in Empresas, or 1 when the table has no rows. Localizar is called
    ''' without reading or closing, so this method reads the first row itself and then closes the
    ''' reader and disposes the command.
    ''' </summary>
    Private Function UltimaEmpresa() As Short
        UltimaEmpresa = 1
        gSQL = "SELECT Codigo FROM Empresas ORDER BY Codigo DESC"
        If Localizar(1, False, False, False) Then
            If drTabela.Read Then
                UltimaEmpresa = drTabela.Item("Codigo")
            End If
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Same as UltimaEmpresa, for TipoSubEstoque. The default of 1 means IncluiSubEstoque still
    ''' inserts one sub-stock row per company when the type table is empty.
    ''' </summary>
    Private Function UltimoSubEstoque() As Short
        UltimoSubEstoque = 1
        gSQL = "SELECT Codigo FROM TipoSubEstoque ORDER BY Codigo DESC"
        If Localizar(1, False, False, False) Then
            If drTabela.Read Then
                UltimoSubEstoque = drTabela.Item("Codigo")
            End If
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()
    End Function

End Class
