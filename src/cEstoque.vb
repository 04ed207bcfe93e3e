''' <summary>
''' Keeps the Estoque table's stock rows, keyed by company and product code, in step with this
''' object. Each public method builds one SQL statement in the shared gSQL string and runs it
''' through an OleDb command on gConn. A write counts as a success only when it affects at least one
''' row. Quantity methods change the main or the temporary quantity column in place, while Alterar
''' and Incluir write every column from the properties. Reads go through PreparaSQL and Localizar,
''' which can copy the first matching row into the properties. All methods share the cmd and
''' drTabela fields, so a reader that Localizar leaves open must be closed before the next call
''' reuses them.
''' </summary>
Public Class cEstoque

#Region "Variaveis Internas"
  Dim mEmpresa As Short
  Dim mGrupoProduto As Short
  Dim mCodigoProduto2 As Integer
  Dim mQuantidade As Decimal
  Dim mPrecoVenda As Decimal
  Dim mQuantidadeTemporaria As Decimal


  Dim daTabela As OleDb.OleDbDataAdapter
  ''' <summary>
  ''' Holds the reader from the latest Localizar call; when pFecha is False the reader stays open
  ''' and the caller closes it.
  ''' </summary>
  Dim drTabela As OleDb.OleDbDataReader
  ''' <summary>
  ''' Shared by every method and disposed in each Finally, so only one statement is in flight at a
  ''' time.
  ''' </summary>
  Dim cmd As OleDb.OleDbCommand

#End Region

#Region "Propriedades Expostas"
  Public Property Empresa() As Short
    Get
      Empresa = mEmpresa
    End Get
    Set(ByVal Value As Short)
      mEmpresa = Value
    End Set
  End Property
  Public Property GrupoProduto() As Short
    Get
      GrupoProduto = mGrupoProduto
    End Get
    Set(ByVal Value As Short)
      mGrupoProduto = Value
    End Set
  End Property
  Public Property CodigoProduto2() As Integer
    Get
      CodigoProduto2 = mCodigoProduto2
    End Get
    Set(ByVal Value As Integer)
      mCodigoProduto2 = Value
    End Set
  End Property
  Public Property Quantidade() As Decimal
    Get
      Quantidade = mQuantidade
    End Get
    Set(ByVal Value As Decimal)
      mQuantidade = Value
    End Set
  End Property
  Public Property PrecoVenda() As Decimal
    Get
      PrecoVenda = mPrecoVenda
    End Get
    Set(ByVal Value As Decimal)
      mPrecoVenda = Value
    End Set
  End Property
  Public Property QuantidadeTemporaria() As Decimal
    Get
      QuantidadeTemporaria = mQuantidadeTemporaria
    End Get
    Set(ByVal Value As Decimal)
      mQuantidadeTemporaria = Value
    End Set
  End Property
#End Region

#Region "Metodos Expostos"
  ''' <summary>
  ''' Adds pQuantidade to the stored quantity inside the SQL, so the current database value is used,
  ''' not the Quantidade property. It returns False when no row matches or the statement fails,
  ''' after showing the error.
  ''' </summary>
  Public Function Adicionar(ByVal pEmpresa As Short, ByVal pCodigoProduto2 As Integer, ByVal pQuantidade As Decimal) As Boolean
    Dim mOK As Boolean = False

    Try
      gSQL = "UPDATE Estoque SET "
      sqlValor(2, "Quantidade = Quantidade + ", pQuantidade)

      gSQL &= " WHERE Empresa = " & pEmpresa
      gSQL &= " AND [Codigo do Produto2] = " & pCodigoProduto2

      cmd = New OleDb.OleDbCommand(gSQL, gConn)

      ' ExecuteNonQuery returns the number of affected rows; zero means there is no stock row for
      ' this company and product.
      If cmd.ExecuteNonQuery() > 0 Then
        mOK = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: Adicionar", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

    Return mOK

  End Function
  ''' <summary>
  ''' Works like Adicionar but on the temporary quantity column, leaving Quantidade untouched.
  ''' </summary>
  Public Function AdicionarTemporaria(ByVal pEmpresa As Short, ByVal pCodigoProduto2 As Integer, ByVal pQuantidade As Decimal) As Boolean
    Dim mOK As Boolean = False

    Try
      gSQL = "UPDATE Estoque SET "
      sqlValor(2, "[Quantidade Temporaria] = [Quantidade Temporaria] + ", pQuantidade)

      gSQL &= " WHERE Empresa = " & pEmpresa
      gSQL &= " AND [Codigo do Produto2] = " & pCodigoProduto2

      cmd = New OleDb.OleDbCommand(gSQL, gConn)

      If cmd.ExecuteNonQuery() > 0 Then
        mOK = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: AdicionarTemporaria", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

    Return mOK

  End Function
  ''' <summary>
  ''' Writes all six properties over the row found by the parameters. Passing the old key while the
  ''' properties hold a new Empresa or CodigoProduto2 therefore moves the row to the new key.
  ''' </summary>
  Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigoProduto2 As Integer) As Boolean
    Dim mOK As Boolean = False

    Try
      gSQL = "UPDATE Estoque SET "
      sqlNumero(2, "Empresa = ", mEmpresa)
      sqlNumero(2, ", [Grupo do Produto] = ", mGrupoProduto)
      sqlNumero(2, ", [Codigo do Produto2] = ", mCodigoProduto2)
      sqlValor(2, ", Quantidade = ", mQuantidade)
      sqlValor(2, ", [Preco de Venda] = ", mPrecoVenda)
      sqlValor(2, ", [Quantidade Temporaria] = ", mQuantidadeTemporaria)

      gSQL &= " WHERE Empresa = " & pEmpresa
      gSQL &= " AND [Codigo do Produto2] = " & pCodigoProduto2

      cmd = New OleDb.OleDbCommand(gSQL, gConn)

      If cmd.ExecuteNonQuery() > 0 Then
        mOK = True
        ' Only a change that affected a row is logged, with the full statement text.
        Call CriaLogRN(MyClass.GetType.Name & "** Investigação Especial - Registro alterado p/:", "Investigação Especial", gSQL)
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

    Return mOK

  End Function
  ''' <summary>
  ''' Handles both directions in one method. With pAdiciona True the SQL reads "Quantidade =
  ''' Quantidade + ", and with False it uses "-", so pAdiciona False with pQuantidade 3 lowers stock
  ''' by 3. The error shown here is fixed text, not Err.Description.
  ''' </summary>
  Public Function AlterarQuantidade(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer, ByVal pQuantidade As Decimal, ByVal pAdiciona As Boolean) As Boolean
    Dim mOK As Boolean = False, mMais As String

    If pAdiciona Then
      mMais = "+"
    Else
      mMais = "-"
    End If

    Try
      gSQL = "UPDATE Estoque SET "
      sqlValor(2, "Quantidade = Quantidade " & mMais & " ", pQuantidade)

      gSQL &= " WHERE Empresa = " & pEmpresa
      gSQL &= " AND [Codigo do Produto2] = " & pCodigoProduto

      cmd = New OleDb.OleDbCommand(gSQL, gConn)

      If cmd.ExecuteNonQuery() > 0 Then
        mOK = True
      End If
    Catch
      MessageBox.Show("Erro ao Alterar Quantidade.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

    Return mOK

  End Function
  ''' <summary>
  ''' Mirrors AlterarQuantidade, but for the temporary quantity column.
  ''' </summary>
  Public Function AlterarQuantidadeTemporaria(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer, ByVal pQuantidade As Decimal, ByVal pAdiciona As Boolean) As Boolean
    Dim mOK As Boolean = False, mMais As String

    If pAdiciona Then
      mMais = "+"
    Else
      mMais = "-"
    End If

    Try
      gSQL = "UPDATE Estoque SET "
      sqlValor(2, "[Quantidade Temporaria] = [Quantidade Temporaria] " & mMais & " ", pQuantidade)

      gSQL &= " WHERE Empresa = " & pEmpresa
      gSQL &= " AND [Codigo do Produto2] = " & pCodigoProduto

      cmd = New OleDb.OleDbCommand(gSQL, gConn)

      If cmd.ExecuteNonQuery() > 0 Then
        mOK = True
      End If
    Catch
      MessageBox.Show("Erro ao Alterar Quantidade Temporaria.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

    Return mOK

  End Function
  ''' <summary>
  ''' Deletes the stock row for one company and product; returns False when no row matched.
  ''' </summary>
  Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigoProduto2 As Integer) As Boolean
    Dim mOK As Boolean = False

    Try
      gSQL = "DELETE FROM Estoque"

      gSQL &= " WHERE Empresa = " & pEmpresa
      gSQL &= " AND [Codigo do Produto2] = " & pCodigoProduto2

      cmd = New OleDb.OleDbCommand(gSQL, gConn)

      If cmd.ExecuteNonQuery() > 0 Then
        mOK = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

    Return mOK

  End Function
  ''' <summary>
  ''' Creates a stock row for a company from the product's own record. The group and sale price come
  ''' from Produto, and both quantities start at 0.
  ''' </summary>
  Public Function IncluiEstoqueEmpresa(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
    Dim mOK As Boolean = False, mCodigoGrupo As Short = 0, mValorVenda As Decimal = 0

    gSQL = "SELECT [Codigo do Grupo], [Preco de Venda]"
    gSQL &= " FROM Produto"
    gSQL &= " WHERE Codigo = " & pCodigoProduto

    Try
      ' Localizar runs with pFecha False so the reader stays open for the Read below, and Top 1
      ' keeps a single product row.
      If Localizar(1, False, False, False) Then
        If drTabela.Read Then
          '    OK, achou...
          mCodigoGrupo = drTabela("Codigo do Grupo")
          mValorVenda = drTabela("Preco de Venda")
        End If
      End If
    Finally
      ' This close is needed because Localizar left both the reader and the command open.
      If drTabela IsNot Nothing Then drTabela.Close()
      cmd.Cancel()
      cmd.Dispose()
    End Try

    ' A group code of 0 means either no product was found or its group is 0; in both cases nothing
    ' is inserted and False is returned.
    If mCodigoGrupo > 0 Then
      Try
        '    Insere o Produto para este CNPJ
        gSQL = "INSERT INTO Estoque ( Empresa, [Grupo do Produto], [Codigo do Produto2], Quantidade, [Preco de Venda], [Quantidade Temporaria] ) VALUES ( "
        sqlNumero(1, pEmpresa, ", ")
        sqlNumero(1, mCodigoGrupo, ", ")
        sqlNumero(1, pCodigoProduto, ", ")
        sqlValor(1, 0, ", ")
        sqlValor(1, mValorVenda, ", ")
        sqlValor(1, 0, " )")

        cmd = New OleDb.OleDbCommand(gSQL, gConn)

        If cmd.ExecuteNonQuery() > 0 Then
          mOK = True
        End If

      Catch
        MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Finally
        cmd.Dispose()
      End Try
    End If

    Return mOK

  End Function
  ''' <summary>
  ''' Inserts a row built entirely from the properties, so they must be set first. A failure, such
  ''' as a duplicate key, shows the error and returns False.
  ''' </summary>
  Public Function Incluir() As Boolean
    Dim mOK As Boolean = False

    Try
      gSQL = "INSERT INTO Estoque ( Empresa, [Grupo do Produto], [Codigo do Produto2], Quantidade, [Preco de Venda], [Quantidade Temporaria] ) VALUES ( "
      sqlNumero(1, mEmpresa, ", ")
      sqlNumero(1, mGrupoProduto, ", ")
      sqlNumero(1, mCodigoProduto2, ", ")
      sqlValor(1, mQuantidade, ", ")
      sqlValor(1, mPrecoVenda, ", ")
      sqlValor(1, mQuantidadeTemporaria, " )")

      cmd = New OleDb.OleDbCommand(gSQL, gConn)

      If cmd.ExecuteNonQuery() > 0 Then
        mOK = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

    Return mOK

  End Function
  ''' <summary>
  ''' Loads the first row for the key into the properties through Localizar(1, True, True, True):
  ''' take the top 1 row, read it, copy it, then close.
  ''' </summary>
  Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigoProduto2 As Integer) As Boolean
    Dim mOK As Boolean = False, mCondicao As String

    mCondicao = " WHERE Empresa = " & pEmpresa
    mCondicao &= " AND [Codigo do Produto2] = " & pCodigoProduto2
    gSQL = PreparaSQL(mCondicao, "")
    mOK = Localizar(1, True, True, True)

    Return mOK
  End Function
  ''' <summary>
  ''' Counterpart of Adicionar; the subtraction happens in the database against the stored value.
  ''' </summary>
  Public Function Subtrair(ByVal pEmpresa As Short, ByVal pCodigoProduto2 As Integer, ByVal pQuantidade As Decimal) As Boolean
    Dim mOK As Boolean = False

    Try
      gSQL = "UPDATE Estoque SET "
      sqlValor(2, "Quantidade = Quantidade - ", pQuantidade)

      gSQL &= " WHERE Empresa = " & pEmpresa
      gSQL &= " AND [Codigo do Produto2] = " & pCodigoProduto2

      cmd = New OleDb.OleDbCommand(gSQL, gConn)

      If cmd.ExecuteNonQuery() > 0 Then
        mOK = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: Subtrair", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

    Return mOK

  End Function
  ''' <summary>
  ''' Counterpart of AdicionarTemporaria, lowering only the temporary quantity column.
  ''' </summary>
  Public Function SubtrairTemporaria(ByVal pEmpresa As Short, ByVal pCodigoProduto2 As Integer, ByVal pQuantidade As Decimal) As Boolean
    Dim mOK As Boolean = False

    Try
      gSQL = "UPDATE Estoque SET "
      sqlValor(2, "[Quantidade Temporaria] = [Quantidade Temporaria] - ", pQuantidade)

      gSQL &= " WHERE Empresa = " & pEmpresa
      gSQL &= " AND [Codigo do Produto2] = " & pCodigoProduto2

      cmd = New OleDb.OleDbCommand(gSQL, gConn)

      If cmd.ExecuteNonQuery() > 0 Then
        mOK = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: SubtrairTemporaria", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      cmd.Dispose()
    End Try

    Return mOK

  End Function
#End Region

#Region "Metodos Internos"
  ''' <summary>
  ''' Copies the reader's current row into the properties. drTabela must already be positioned by
  ''' Read, as Localizar does before calling this.
  ''' </summary>
  Private Sub AtribuiValor()
    Me.Empresa = drTabela("Empresa")
    Me.GrupoProduto = drTabela("Grupo do Produto")
    Me.CodigoProduto2 = drTabela("Codigo do Produto2")
    Me.Quantidade = drTabela("Quantidade")
    Me.PrecoVenda = drTabela("Preco de Venda")
    Me.QuantidadeTemporaria = drTabela("Quantidade Temporaria")
  End Sub
  ''' <summary>
  ''' Runs gSQL as a reader. With pLeRegistro the result is True only if a row exists; without it
  ''' the result is True once the query runs. With pFecha False, drTabela and cmd stay open for the
  ''' caller.
  ''' </summary>
  Private Function Localizar(ByVal pQtdRegistro As Short, Optional ByVal pLeRegistro As Boolean = False, Optional ByVal pAtribuiValor As Boolean = False, Optional ByVal pFecha As Boolean = True) As Boolean
    '   Transfere os dados da tabela para o objeto
    Dim mOK As Boolean = False, mLen As Short

    mLen = Len(gSQL)
    If pQtdRegistro > 0 Then
      ' Inserts "Top n" after the first six characters, so gSQL must start with SELECT. With n =
      ' 1, "SELECT Empresa, ..." becomes "SELECT Top 1 Empresa, ...", because Mid from position 7
      ' keeps the leading space of the rest.
      gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, mLen - 6)
    End If
    Try
      cmd = New OleDb.OleDbCommand(gSQL, gConn)

      drTabela = cmd.ExecuteReader

      If pLeRegistro Then
        '   Recebe somente o primeiro registro encontrado
        If drTabela.Read() Then
          mOK = True
          If pAtribuiValor Then
            Call AtribuiValor()
          End If
        End If
      Else
        mOK = True
      End If
    Catch
      MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally

      ' Skipped when pFecha is False so the caller can still read; closing then becomes the
      ' caller's job.
      If pFecha Then
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
      End If
    End Try

    Return mOK

  End Function
  Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
    Dim mSQL As String

    ' Trim removes the trailing space left behind when pTipoOrdem is empty.
    mSQL = Trim("SELECT Empresa, [Grupo do Produto], [Codigo do Produto2], Quantidade, [Preco de Venda], [Quantidade Temporaria]" & _
    " FROM Estoque " & pCondicao & " " & pTipoOrdem)

    Return mSQL
  End Function
#End Region

End Class
