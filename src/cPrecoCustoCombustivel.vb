' Keeps one row of Preco_Custo_Combustivel in properties and moves it to and from the database
' through OleDb. The Localizar methods build a WHERE and ORDER BY, and PreparaSQL wraps them in a
' fixed SELECT. AtualizaRecordset then adds TOP and opens a reader on the shared cmd and drTabela,
' and AtribuiValor copies the first row into the properties. Incluir, Alterar and Excluir write
' the properties back with commands built in the shared gSQL. For the "CustoReal" cost type,
' Incluir first recomputes the initial and sale values from earlier rows. Every method that opens
' the reader closes drTabela and disposes cmd before returning.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cPrecoCustoCombustivel
      ' Empresa
      Private mEmpresa As Short
      ''' <summary>
      ''' Empresa, TipoCombustivel, Data and Ordem together identify a row. The exact-key lookup,
      ''' the update and the delete filter on all four, and navigation orders by them in that
      ''' sequence.
      ''' </summary>
      Public Property Empresa() As Short
            Get
                  Empresa = mEmpresa
            End Get
            Set(ByVal Value As Short)
                  mEmpresa = Value
            End Set
      End Property
      ' Tipo Combustivel
      Private mTipoCombustivel As String
      Public Property TipoCombustivel() As String
            Get
                  TipoCombustivel = mTipoCombustivel
            End Get
            Set(ByVal Value As String)
                  mTipoCombustivel = Value
            End Set
      End Property
      ' Data
      Private mData As Date
      Public Property Data() As Date
            Get
                  Data = mData
            End Get
            Set(ByVal Value As Date)
                  mData = Value
            End Set
      End Property
      ' Ordem
      Private mOrdem As Short
      Public Property Ordem() As Short
            Get
                  Ordem = mOrdem
            End Get
            Set(ByVal Value As Short)
                  mOrdem = Value
            End Set
      End Property
      ' Quantidade Inicial
      Private mQuantidadeInicial As Decimal
      Public Property QuantidadeInicial() As Decimal
            Get
                  QuantidadeInicial = mQuantidadeInicial
            End Get
            Set(ByVal Value As Decimal)
                  mQuantidadeInicial = Value
            End Set
      End Property
      ' Valor Inicial
      Private mValorInicial As Decimal
      Public Property ValorInicial() As Decimal
            Get
                  ValorInicial = mValorInicial
            End Get
            Set(ByVal Value As Decimal)
                  mValorInicial = Value
            End Set
      End Property
      ' Quantidade Entrada
      Private mQuantidadeEntrada As Decimal
      Public Property QuantidadeEntrada() As Decimal
            Get
                  QuantidadeEntrada = mQuantidadeEntrada
            End Get
            Set(ByVal Value As Decimal)
                  mQuantidadeEntrada = Value
            End Set
      End Property
      ' Valor Entrada
      Private mValorEntrada As Decimal
      Public Property ValorEntrada() As Decimal
            Get
                  ValorEntrada = mValorEntrada
            End Get
            Set(ByVal Value As Decimal)
                  mValorEntrada = Value
            End Set
      End Property
      ' Quantidade Venda
      Private mQuantidadeVenda As Decimal
      Public Property QuantidadeVenda() As Decimal
            Get
                  QuantidadeVenda = mQuantidadeVenda
            End Get
            Set(ByVal Value As Decimal)
                  mQuantidadeVenda = Value
            End Set
      End Property
      ' Valor Venda
      Private mValorVenda As Decimal
      Public Property ValorVenda() As Decimal
            Get
                  ValorVenda = mValorVenda
            End Get
            Set(ByVal Value As Decimal)
                  mValorVenda = Value
            End Set
      End Property
      ' Quantidade Preco Anterior
      Private mQuantidadePrecoAnterior As Decimal
      ''' <summary>
      ''' Stored and loaded like the other columns, but neither cost calculation reads it.
      ''' </summary>
      Public Property QuantidadePrecoAnterior() As Decimal
            Get
                  QuantidadePrecoAnterior = mQuantidadePrecoAnterior
            End Get
            Set(ByVal Value As Decimal)
                  mQuantidadePrecoAnterior = Value
            End Set
      End Property

      ''' <summary>
      ''' Used only by MontaDS.
      ''' </summary>
      Private daTabela As OleDbDataAdapter

      ''' <summary>
      ''' Opened by AtualizaRecordset and left positioned on its first row so that AtribuiValor or
      ''' CalculaValorInicialCustoReal can read it. The method that triggered the read closes it.
      ''' </summary>
      Private drTabela As OleDbDataReader

      ''' <summary>
      ''' Shared by every query and command in the class. Each method assigns a new command here and
      ''' disposes it when done, so calls on one instance must not interleave.
      ''' </summary>
      Private cmd As OleDbCommand

      Public Function LocalizarCodigo(ByVal nEmpresa As Short, _
                                      ByVal nTipoCombustivel As String, _
                                      ByVal nData As Date, _
                                      ByVal nOrdem As Short) As Boolean
            Dim lRetorno As Boolean = False
            Dim mSQL As String = " WHERE Empresa = " & nEmpresa
            mSQL = mSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(nTipoCombustivel)
            mSQL = mSQL & " AND Data = " & PreparaData(nData)
            mSQL = mSQL & " AND Ordem = " & nOrdem
            ' If no row matches, the properties keep whatever values they held before the call.
            gSQL = PreparaSQL(mSQL, "")
            If Localizar(1) Then lRetorno = True
            ' The reader is closed before the next command runs, because an open reader on gConn
            ' blocks further commands on that connection.
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()

            Return lRetorno
      End Function

      Public Function LocalizarAnterior() As Boolean
            Dim lRetorno As Boolean = False
            ' The current properties serve as the position, so a row must already be loaded or set
            ' before stepping back from it.
            Dim mSQL As String = " WHERE Empresa = " & mEmpresa
            ' Rows before the current one in (fuel type, date, order) order. Among those, the
            ' descending sort with TOP 1 loads the nearest.
            mSQL = mSQL & " AND ([Tipo de Combustivel] < " & PreparaTexto(mTipoCombustivel) & " OR ([Tipo de Combustivel] = " & PreparaTexto(mTipoCombustivel)
            mSQL = mSQL & " AND (Data < " & PreparaData(mData) & " OR (Data = " & PreparaData(mData)
            mSQL = mSQL & " AND Ordem < " & mOrdem & "))))"
            ' Empresa is fixed by the filter, so its DESC term does not change the result.
            gSQL = PreparaSQL(mSQL, "ORDER BY Empresa DESC, [Tipo de Combustivel] DESC, Data DESC, Ordem DESC")
            If Localizar(1) Then lRetorno = True
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()

            Return lRetorno
      End Function

      Public Function LocalizarPrimeiro() As Boolean
            Dim lRetorno As Boolean = False
            Dim mSQL As String = " WHERE Empresa = " & mEmpresa
            ' Only mEmpresa is read; the ascending sort with TOP 1 loads the lowest key for that
            ' company.
            gSQL = PreparaSQL(mSQL, "ORDER BY Empresa ASC, [Tipo de Combustivel] ASC, Data ASC, Ordem ASC")
            If Localizar(1) Then lRetorno = True
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()

            Return lRetorno
      End Function

      Public Function LocalizarProximo() As Boolean
            Dim lRetorno As Boolean = False
            Dim mSQL As String = " WHERE Empresa = " & mEmpresa
            ' Mirror of LocalizarAnterior. From (fuel A, day d, order 2) it finds (A, d, 3) if
            ' present. Otherwise it finds A's next date, and failing that the next fuel type in
            ' text order.
            mSQL = mSQL & " AND ([Tipo de Combustivel] > " & PreparaTexto(mTipoCombustivel) & " OR ([Tipo de Combustivel] = " & PreparaTexto(mTipoCombustivel)
            mSQL = mSQL & " AND (Data > " & PreparaData(mData) & " OR (Data = " & PreparaData(mData)
            mSQL = mSQL & " AND Ordem > " & mOrdem & "))))"
            gSQL = PreparaSQL(mSQL, "ORDER BY Empresa ASC, [Tipo de Combustivel] ASC, Data ASC, Ordem ASC")
            If Localizar(1) Then lRetorno = True
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()

            Return lRetorno
      End Function

      Public Function LocalizarUltimo(ByVal nEmpresa As Short, _
                                       ByVal nTipoCombustivel As String, _
                                       ByVal nData As Date, _
                                       ByVal nOrdem As Short) As Boolean
            Dim lRetorno As Boolean = False
            ' Loads the row with the highest key for company nEmpresa.
            Dim mSQL As String = " WHERE Empresa = " & nEmpresa
            gSQL = PreparaSQL(mSQL, "ORDER BY Empresa DESC, [Tipo de Combustivel] DESC, Data DESC, Ordem DESC")
            If Localizar(1) Then lRetorno = True
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()

            Return lRetorno
      End Function

      ''' <summary>
      ''' Returns True when the insert affects a row. Any error is shown in a message box, and the
      ''' function returns False.
      ''' </summary>
      Public Function Incluir(ByVal xTipoCusto As String) As Boolean
            Dim lRetorno As Boolean = False
            Try
                  gSQL = "INSERT INTO Preco_Custo_Combustivel ( Empresa, [Tipo de Combustivel], Data, Ordem, [Quantidade Inicial], "
                  gSQL &= "[Valor Inicial], [Quantidade de Entrada], [Valor de Entrada], [Quantidade da Venda], [Valor da Venda], "
                  gSQL &= "[Quantidade no Preco Anterior] ) VALUES ( "

                  ' In mode 1 each builder takes the value and then the text that follows it. The
                  ' values must go in the same order as the column list, and the last one closes
                  ' the parenthesis.
                  sqlNumero(1, mEmpresa, ", ")
                  sqlTexto(1, mTipoCombustivel, ", ")
                  sqlData(1, mData, ", ")
                  sqlNumero(1, mOrdem, ", ")
                  sqlValor(1, mQuantidadeInicial, ", ")
                  ' ValorInicial is computed before ValorVenda because CalculaValorVendaCustoReal
                  ' reads mValorInicial. Both results are kept in the fields, so after the insert
                  ' the properties match the stored row.
                  If xTipoCusto = "CustoReal" Then mValorInicial = CalculaValorInicialCustoReal()
                  sqlValor(1, mValorInicial, ", ")
                  sqlValor(1, mQuantidadeEntrada, ", ")
                  sqlValor(1, mValorEntrada, ", ")
                  sqlValor(1, mQuantidadeVenda, ", ")
                  If xTipoCusto = "CustoReal" Then mValorVenda = CalculaValorVendaCustoReal()
                  sqlValor(1, mValorVenda, ", ")
                  sqlValor(1, mQuantidadePrecoAnterior, " )")

                  cmd = New OleDbCommand(gSQL, gConn)
                  If cmd.ExecuteNonQuery > 0 Then lRetorno = True
            Catch
                  MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                  cmd.Dispose()
            End Try

            Return lRetorno
      End Function

      ''' <summary>
      ''' The n arguments give the key the row has before the change. The SET list also writes the
      ''' four key columns, so an update can move the row to a new key.
      ''' </summary>
      Public Function Alterar(ByVal nEmpresa As Short, _
                             ByVal nTipoCombustivel As String, _
                             ByVal nData As Date, _
                             ByVal nOrdem As Short) As Boolean
            Dim lRetorno As Boolean = False
            Try
                  gSQL = "UPDATE Preco_Custo_Combustivel SET "
                  ' In mode 2 the builders take the column text first and the value second.
                  sqlNumero(2, "Empresa = ", mEmpresa)
                  sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
                  sqlData(2, ", Data = ", mData)
                  sqlNumero(2, ", Ordem = ", mOrdem)
                  sqlValor(2, ", [Quantidade Inicial] = ", mQuantidadeInicial)
                  sqlValor(2, ", [Valor Inicial] = ", mValorInicial)
                  sqlValor(2, ", [Quantidade de Entrada] = ", mQuantidadeEntrada)
                  sqlValor(2, ", [Valor de Entrada] = ", mValorEntrada)
                  sqlValor(2, ", [Quantidade da Venda] = ", mQuantidadeVenda)
                  sqlValor(2, ", [Valor da Venda] = ", mValorVenda)
                  sqlValor(2, ", [Quantidade no Preco Anterior] = ", mQuantidadePrecoAnterior)
                  gSQL = gSQL & " WHERE Empresa = " & nEmpresa
                  gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(nTipoCombustivel)
                  gSQL = gSQL & " AND Data = " & PreparaData(nData)
                  gSQL = gSQL & " AND Ordem = " & nOrdem

                  cmd = New OleDbCommand(gSQL, gConn)
                  If cmd.ExecuteNonQuery > 0 Then lRetorno = True
            Catch
                  MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                  cmd.Dispose()
            End Try

            Return lRetorno
      End Function

      ''' <summary>
      ''' Returns the entry value of the latest earlier date for the same company and fuel type. It
      ''' falls back to the current ValorInicial when there is no earlier row or that row had no
      ''' entry.
      ''' </summary>
      Private Function CalculaValorInicialCustoReal() As Decimal
            Dim mValor As Decimal = mValorInicial
            Dim mSQL As String = ""
            ' TOP 1 is already part of this text, which starts with a space. It therefore goes to
            ' AtualizaRecordset with 0, which skips the TOP insertion.
            mSQL &= " SELECT TOP 1 [Valor de Entrada], [Quantidade de Entrada]"
            mSQL &= "   FROM Preco_Custo_Combustivel"
            mSQL &= "  WHERE Empresa = " & mEmpresa
            mSQL &= "    AND [Tipo de Combustivel] = " & PreparaTexto(mTipoCombustivel)
            mSQL &= "    AND Data < " & PreparaData(mData)
            mSQL &= "  ORDER BY Empresa DESC, [Tipo de Combustivel] DESC, Data DESC"
            ' When called from Incluir, gSQL holds the half-built INSERT. It is saved here and
            ' restored below; otherwise the remaining values would be appended to this SELECT.
            Dim mSQLAnterior As String = gSQL
            gSQL = mSQL
            If AtualizaRecordset(0) Then
                  ' For example, a previous row with entry quantity 500 and entry value 5.20 gives
                  ' 5.20. The same row with entry quantity 0 leaves the current ValorInicial
                  ' unchanged.
                  If drTabela.Item("Quantidade de Entrada") > 0 Then mValor = drTabela.Item("Valor de Entrada")
            End If
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()
            gSQL = mSQLAnterior

            Return mValor
      End Function

      ''' <summary>
      ''' Unit cost of the sale. When there was no entry it is ValorInicial. With no opening stock
      ''' it is the higher of ValorInicial and ValorEntrada. When sales exceed opening stock it is a
      ''' weighted average, and otherwise it is ValorInicial.
      ''' </summary>
      Private Function CalculaValorVendaCustoReal() As Decimal
            Dim mValor As Decimal = mValorInicial
            If mQuantidadeEntrada > 0 Then
                  If mQuantidadeInicial <= 0 Then
                        If mValorInicial > mValorEntrada Then
                              mValor = mValorInicial
                        Else
                              mValor = mValorEntrada
                        End If
                  ElseIf mQuantidadeVenda > mQuantidadeInicial Then
                        ' Opening stock is sold at ValorInicial and the excess at ValorEntrada.
                        ' For example, QI 100 at 5.00 and QV 150 with VE 6.00 gives (500 + 300) /
                        ' 150 = 5.3333. QV is above QI, which is above 0 here, so the divisor is
                        ' positive.
                        mValor = ((mQuantidadeInicial * mValorInicial) + ((mQuantidadeVenda - mQuantidadeInicial) * mValorEntrada)) / mQuantidadeVenda
                  Else
                        mValor = mValorInicial
                  End If
            End If

            Return mValor
      End Function

      ''' <summary>
      ''' Deletes the row with the given key and returns True if a row was removed. Errors are shown
      ''' in a message box, and the function returns False.
      ''' </summary>
      Public Function Excluir(ByVal nEmpresa As Short, _
                              ByVal nTipoCombustivel As String, _
                              ByVal nData As Date, _
                              ByVal nOrdem As Short) As Boolean
            Dim lRetorno As Boolean = False
            Try
                  gSQL = "DELETE FROM Preco_Custo_Combustivel"
                  gSQL = gSQL & " WHERE Empresa = " & nEmpresa
                  gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(nTipoCombustivel)
                  gSQL = gSQL & " AND Data = " & PreparaData(nData)
                  gSQL = gSQL & " AND Ordem = " & nOrdem

                  cmd = New OleDbCommand(gSQL, gConn)
                  If cmd.ExecuteNonQuery > 0 Then lRetorno = True
            Catch
                  MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                  cmd.Dispose()
            End Try

            Return lRetorno
      End Function

      ''' <summary>
      ''' Fills a table named Preco_Custo_Combustivel from any SELECT passed in. On error the
      ''' function result is never assigned, so the caller receives Nothing.
      ''' </summary>
      Public Function MontaDS(ByVal pSQL As String) As DataSet
            Dim ds As New DataSet
            Try
                  daTabela = New OleDbDataAdapter(pSQL, gConn)
                  ' Cria a tabela Preco_Custo_Combustivel dentro do DS
                  daTabela.Fill(ds, "Preco_Custo_Combustivel")
                  MontaDS = ds
            Catch
                  MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
            End Try
      End Function

      Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
            ' Trim drops the trailing space left when no ORDER BY text is passed.
            Dim mSQL As String = Trim("SELECT" & _
                  " Empresa, [Tipo de Combustivel], Data, Ordem, [Quantidade Inicial], [Valor Inicial]," & _
                  " [Quantidade de Entrada], [Valor de Entrada], [Quantidade da Venda], [Valor da Venda]," & _
                  " [Quantidade no Preco Anterior] FROM Preco_Custo_Combustivel " & _
                  xCondicao & " " & xTipoOrdem)
            Return mSQL
      End Function

      Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
            Dim lRetorno As Boolean = False
            Dim mTamanho As Short = Len(gSQL)
            If xQtdRegistro > 0 Then
                  ' Splices the count after the first six characters, which assumes gSQL starts
                  ' with SELECT. For example, "SELECT Empresa, ..." becomes "SELECT TOP 1 Empresa,
                  ' ...".
                  gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, mTamanho - 6)
            End If
            Try
                  cmd = New OleDbCommand(gSQL, gConn)
                  drTabela = cmd.ExecuteReader
                  ' True only when at least one row came back. The reader stays open on that row
                  ' for the caller.
                  If drTabela.Read Then lRetorno = True
            Catch
                  MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Return lRetorno
      End Function

      ''' <summary>
      ''' With Option Strict Off, each Object returned by the reader is converted implicitly to the
      ''' property's type.
      ''' </summary>
      Private Sub AtribuiValor()
            ' Atribui valor as propriedades
            Empresa = drTabela.Item("Empresa")
            TipoCombustivel = drTabela.Item("Tipo de Combustivel")
            Data = drTabela.Item("Data")
            Ordem = drTabela.Item("Ordem")
            QuantidadeInicial = drTabela.Item("Quantidade Inicial")
            ValorInicial = drTabela.Item("Valor Inicial")
            QuantidadeEntrada = drTabela.Item("Quantidade de Entrada")
            ValorEntrada = drTabela.Item("Valor de Entrada")
            QuantidadeVenda = drTabela.Item("Quantidade da Venda")
            ValorVenda = drTabela.Item("Valor da Venda")
            QuantidadePrecoAnterior = drTabela.Item("Quantidade no Preco Anterior")
      End Sub

      ''' <summary>
      ''' Every caller passes 1, so at most one row is read and copied into the properties.
      ''' </summary>
      Private Function Localizar(ByVal xQtdRegistro As Short) As Boolean
            ' Se registro foi localizado
            Dim lRetorno As Boolean = False
            If AtualizaRecordset(xQtdRegistro) Then
                  lRetorno = True
                  ' Atribui valor as propriedades
                  AtribuiValor()
            End If

            Return lRetorno
      End Function

End Class
