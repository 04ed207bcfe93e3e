Imports System.Data.OleDb

''' <summary>
''' Reads and writes ProdutoUnidadeEntrada rows and adjusts Estoque quantities keyed by [Codigo do
''' Produto2]. Every method builds its statement in the shared gSQL text and runs it on the shared
''' gConn. Errors are caught and shown in a message box, and the method then returns False.
''' </summary>
Public Class cProdutoUnidadeEntrada

#Region "Atributos"
    ''' <summary>
    ''' Empresa plus CodigoProduto is the pair every WHERE clause here uses to pick a
    ''' ProdutoUnidadeEntrada row.
    ''' </summary>
    Private mEmpresa As Short
    Private mCodigoProduto As Integer
    Private mCodigoBarraEntrada As Integer
    Private mQuantidadeEntrada As Decimal
    Private mQuantidadeSaida As Decimal

#End Region

#Region "Objetos"
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Left open by Localizar when it is called with pFecha False, so the caller can read rows and
    ''' must close it.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Shared by all methods and replaced by each statement, so only one command is live at a time
    ''' per instance.
    ''' </summary>
    Private cmd As OleDbCommand
#End Region

#Region "Propriedades"
    Public Property Empresa() As Short
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property CodigoProduto() As Integer
        Get
            Return mCodigoProduto
        End Get
        Set(ByVal Value As Integer)
            mCodigoProduto = Value
        End Set
    End Property

    Public Property CodigoBarraEntrada() As Integer
        Get
            Return mCodigoBarraEntrada
        End Get
        Set(ByVal Value As Integer)
            mCodigoBarraEntrada = Value
        End Set
    End Property

    Public Property QuantidadeEntrada() As Decimal
        Get
            Return mQuantidadeEntrada
        End Get
        Set(ByVal Value As Decimal)
            mQuantidadeEntrada = Value
        End Set
    End Property

    Public Property QuantidadeSaida() As Decimal
        Get
            Return mQuantidadeSaida
        End Get
        Set(ByVal Value As Decimal)
            mQuantidadeSaida = Value
        End Set
    End Property

#End Region

#Region "Métodos"
    ''' <summary>
    ''' Adds pQuantidade to the Estoque quantity of the product in one company. It returns True only
    ''' when at least one row matched, so a missing Estoque row gives False without a message. This
    ''' is AlterarQuantidade with the sign fixed to plus.
    ''' </summary>
    Public Function Adicionar(ByVal pEmpresa As Short, ByVal pCodigoProduto2 As Integer, ByVal pQuantidade As Decimal) As Boolean
        Adicionar = False
        Try
            gSQL = "UPDATE Estoque SET "
            ' The SET term is built through sqlValor in its mode-2 form, which is the form used
            ' for SET assignments throughout this class.
            sqlValor(2, "Quantidade = Quantidade + ", CStr(pQuantidade))
            gSQL &= " WHERE Empresa = " & CStr(pEmpresa)
            gSQL &= " AND [Codigo do Produto2] = " & CStr(pCodigoProduto2)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Adicionar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Adicionar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The parameters locate the existing row, and the property values supply every new column.
    ''' Because the key columns are also in the SET list, a row can be moved to a new Empresa or
    ''' product code this way.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE ProdutoUnidadeEntrada SET "
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", [Codigo do Produto] = ", CStr(mCodigoProduto))
            sqlNumero(2, ", [Codigo de Barra Entrada] = ", CStr(mCodigoBarraEntrada))
            sqlValor(2, ", [Quantidade Entrada] = ", CStr(mQuantidadeEntrada))
            sqlValor(2, ", [Quantidade Saida] = ", CStr(mQuantidadeSaida))

            gSQL &= " WHERE Empresa = " & CStr(pEmpresa)
            gSQL &= " AND [Codigo do Produto] = " & CStr(pCodigoProduto)

            cmd = New OleDbCommand(gSQL, gConn)
            ' A log entry is written only after a successful update, and it includes the exact
            ' statement that ran.
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
                'Chamar função criaLog
                CriaLogRN(Me.GetType.Name & "** Investigação Especial - Registro alterado p/:", "Investigação Especial", gSQL)

            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The sign is chosen before the statement is built. For example, pQuantidade 5 with pAdiciona
    ''' False yields "Quantidade = Quantidade - " with 5, lowering stock by 5. Unlike the other
    ''' methods, a failure here shows a fixed message instead of the error text.
    ''' </summary>
    Public Function AlterarQuantidade(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer, _
                                    ByVal pQuantidade As Decimal, ByVal pAdiciona As Boolean) As Boolean
        AlterarQuantidade = False
        Dim mSinal As String
        If pAdiciona Then
            mSinal = "+"
        Else
            mSinal = "-"
        End If
        Try
            gSQL = "UPDATE Estoque SET "
            sqlValor(2, "Quantidade = Quantidade " & mSinal & " ", CStr(pQuantidade))
            gSQL &= " WHERE Empresa = " & CStr(pEmpresa)
            gSQL &= " AND [Codigo do Produto2] = " & CStr(pCodigoProduto)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                AlterarQuantidade = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Quantidade.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes every row for the company and product pair. It returns True when any row was
    ''' removed.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM ProdutoUnidadeEntrada"
            gSQL &= " WHERE Empresa = " & CStr(pEmpresa)
            gSQL &= " AND [Codigo do Produto] = " & CStr(pCodigoProduto)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Creates the Estoque row for a product in a company. It starts the quantity at 0 and copies
    ''' the product's group and sale price.
    ''' </summary>
    Public Function IncluiEstoqueEmpresa(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        Dim mCodigoGrupo As Short = 0
        Dim mPrecoVenda As Decimal = 0
        IncluiEstoqueEmpresa = False

        gSQL = "SELECT [Codigo do Grupo], [Preco de Venda]"
        gSQL &= " FROM Produto"
        gSQL &= " WHERE Codigo = " & CStr(pCodigoProduto)
        ' Localizar is called with pLeRegistro and pFecha both False, so it only executes the
        ' query and leaves the reader open. The single row is read here, and the reader and
        ' command are closed right after.
        If Localizar(1, False, False, False) Then
            If drTabela.Read Then
                mCodigoGrupo = CShort(drTabela("Codigo do Grupo"))
                mPrecoVenda = CDec(drTabela("Preco de Venda"))
            End If
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()

        ' The group code stays 0 when the product is not found or the query fails. In that case
        ' nothing is inserted and the result stays False.
        If mCodigoGrupo > 0 Then
            Try
                gSQL = "INSERT INTO Estoque ( Empresa, [Grupo do Produto], [Codigo do Produto2], Quantidade, [Preco de Venda] ) VALUES ( "
                sqlNumero(1, CStr(pEmpresa), ", ")
                sqlNumero(1, CStr(mCodigoGrupo), ", ")
                sqlNumero(1, CStr(pCodigoProduto), ", ")
                sqlValor(1, "0", ", ")
                sqlValor(1, CStr(mPrecoVenda), " )")

                cmd = New OleDbCommand(gSQL, gConn)
                If cmd.ExecuteNonQuery() > 0 Then
                    IncluiEstoqueEmpresa = True
                End If
            Catch
                MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                cmd.Dispose()
            End Try
        End If
    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row. It does no existence check, so a duplicate
    ''' key is left for the database to reject.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO ProdutoUnidadeEntrada ( Empresa, [Codigo do Produto], [Codigo de Barra Entrada], [Quantidade Entrada], [Quantidade Saida] ) VALUES ( "
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mCodigoProduto), ", ")
            sqlNumero(1, CStr(mCodigoBarraEntrada), ", ")
            sqlValor(1, CStr(mQuantidadeEntrada), ", ")
            sqlValor(1, CStr(mQuantidadeSaida), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads the first matching row into the properties. The flags make Localizar read it, assign
    ''' it and close everything.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        LocalizarCodigo = False
        Dim mCondicao As String = " WHERE Empresa = " & CStr(pEmpresa)
        mCondicao &= " AND [Codigo do Produto] = " & CStr(pCodigoProduto)
        gSQL = PreparaSQL(mCondicao)

        LocalizarCodigo = Localizar(1, True, True, True) 'pQtdRegistro, pLeRegistro, pAtribuiValor, pFecha
    End Function

    ''' <summary>
    ''' Mirror of Adicionar that subtracts pQuantidade from the Estoque quantity. It checks no lower
    ''' bound, so the quantity can go below zero.
    ''' </summary>
    Public Function Subtrair(ByVal pEmpresa As Short, ByVal pCodigoProduto2 As Integer, ByVal pQuantidade As Decimal) As Boolean
        Subtrair = False
        Try
            gSQL = "UPDATE Estoque SET "
            sqlValor(2, "Quantidade = Quantidade - ", CStr(pQuantidade))
            gSQL &= " WHERE Empresa = " & CStr(pEmpresa)
            gSQL &= " AND [Codigo do Produto2] = " & CStr(pCodigoProduto2)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Subtrair = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Subtrair", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Copies the current reader row into the properties. The conversions require each column to
    ''' hold a non-null value of a compatible type.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = CShort(drTabela("Empresa"))
        CodigoProduto = CInt(drTabela("Codigo do Produto"))
        CodigoBarraEntrada = CInt(drTabela("Codigo de Barra Entrada"))
        QuantidadeEntrada = CDec(drTabela("Quantidade Entrada"))
        QuantidadeSaida = CDec(drTabela("Quantidade Saida"))
    End Sub

    ''' <summary>
    ''' Runs gSQL and optionally reads one row and loads it. pFecha decides whether the reader and
    ''' command are closed here or left for the caller.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Localizar = False
        Dim mTamanho As Short = Len(gSQL)

        'Se existir algum registro, traz somente ele para não gerar lentidão 
        'tanto do programa quanto do sistema!
        If pQtdRegistro > 0 Then
            ' "TOP n" is spliced in after the first six characters, which is the word SELECT. For
            ' example, "SELECT Empresa, ..." becomes "SELECT Top 1 Empresa, ...". gSQL must
            ' therefore begin with SELECT, and its length must fit in a Short.
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, mTamanho - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' Without reading, success only means the query executed. Whether any row exists
                ' is left to the caller.
                Localizar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' The clause pieces are joined with spaces, and Trim drops the trailing space when no order is
    ''' given. For example, " WHERE Empresa = 1" yields "SELECT ... FROM ProdutoUnidadeEntrada
    ''' WHERE Empresa = 1".
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, Optional ByVal pTipoOrdem As String = "") As String
        PreparaSQL = Trim("SELECT Empresa, [Codigo do Produto], [Codigo de Barra Entrada], [Quantidade Entrada], [Quantidade Saida]" & _
                                " FROM ProdutoUnidadeEntrada " & _
                                pCondicao & " " & _
                                pTipoOrdem)
    End Function

#End Region

End Class
