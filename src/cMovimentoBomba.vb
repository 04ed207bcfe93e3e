Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Holds one pump-reading row in its properties. It reads and writes those rows in the table named
''' by NomeTabela through the shared connection gConn. Every query method replaces drTabela and cmd,
''' so a reader must be closed before the next query on this instance starts.
''' </summary>
Public Class cMovimentoBomba

#Region "Declaração de Variáveis/Estruturas"

    ''' <summary>
    ''' Table name joined into every statement this class builds. MontaDS also uses it as the name
    ''' of the DataTable it fills. Changing it sends every later query of this instance to another
    ''' table.
    ''' </summary>
    Private mNomeTabela As String
    ''' <summary>
    ''' These fields mirror the columns of one nozzle row. AtribuiValor fills them from the reader,
    ''' and Incluir and Alterar read them to build their statements. The navigation methods treat
    ''' Data, Periodo, Numero da Ilha and SubCaixa, and CodigoBomba for the Movimento walks, as the
    ''' current position they step from.
    ''' </summary>
    Private mEmpresa As Short
    Private mData As Date
    Private mPeriodo As Short
    Private mCodigoBomba As Short
    Private mAbertura As Decimal
    Private mEncerrante As Decimal
    Private mQuantidadeSaida As Decimal
    Private mPrecoCusto As Decimal
    Private mPrecoVenda As Decimal
    Private mTipoCombustivel As String
    Private mNumeroTanque As Short
    Private mNumeroIlha As Short
    Private mSubCaixa As Short

    ''' <summary>
    ''' Only MontaDS assigns this adapter, and it stays referenced after the call returns.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Every query method shares this reader, which AtualizaRecordset opens. Each caller closes it
    ''' when done. Methods that start a nested lookup close it first, because the nested call puts a
    ''' new reader in the same field.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    ''' <summary>
    ''' Command of the latest statement. Each method disposes it in its own cleanup, so between
    ''' calls it may refer to a command that is already disposed.
    ''' </summary>
    Private cmd As OleDbCommand
    ''' <summary>
    ''' Holds a transaction only while AgrupaPeriodoData deletes and rewrites a day. Incluir passes
    ''' it to its command, so inserts made then join that transaction. At all other times it is
    ''' Nothing and Incluir runs on its own.
    ''' </summary>
    Private mTransacao As OleDbTransaction

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Setting this redirects every later query of the instance, including the reads that
    ''' navigation methods make.
    ''' </summary>
    Public Property NomeTabela() As String
        Get
            NomeTabela = mNomeTabela
        End Get
        Set(ByVal Value As String)
            mNomeTabela = Value
        End Set
    End Property

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    Public Property Periodo() As Short
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
        End Set
    End Property

    Public Property CodigoBomba() As Short
        Get
            CodigoBomba = mCodigoBomba
        End Get
        Set(ByVal Value As Short)
            mCodigoBomba = Value
        End Set
    End Property

    Public Property Abertura() As Decimal
        Get
            Abertura = mAbertura
        End Get
        Set(ByVal Value As Decimal)
            mAbertura = Value
        End Set
    End Property

    Public Property Encerrante() As Decimal
        Get
            Encerrante = mEncerrante
        End Get
        Set(ByVal Value As Decimal)
            mEncerrante = Value
        End Set
    End Property

    Public Property QuantidadeSaida() As Decimal
        Get
            QuantidadeSaida = mQuantidadeSaida
        End Get
        Set(ByVal Value As Decimal)
            mQuantidadeSaida = Value
        End Set
    End Property

    Public Property PrecoCusto() As Decimal
        Get
            PrecoCusto = mPrecoCusto
        End Get
        Set(ByVal Value As Decimal)
            mPrecoCusto = Value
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

    Public Property TipoCombustivel() As String
        Get
            TipoCombustivel = mTipoCombustivel
        End Get
        Set(ByVal Value As String)
            mTipoCombustivel = Value
        End Set
    End Property

    Public Property NumeroTanque() As Short
        Get
            NumeroTanque = mNumeroTanque
        End Get
        Set(ByVal Value As Short)
            mNumeroTanque = Value
        End Set
    End Property

    Public Property NumeroIlha() As Short
        Get
            NumeroIlha = mNumeroIlha
        End Get
        Set(ByVal Value As Short)
            mNumeroIlha = Value
        End Set
    End Property


    Public Property SubCaixa() As Short
        Get
            SubCaixa = mSubCaixa
        End Get
        Set(ByVal Value As Short)
            mSubCaixa = Value
        End Set
    End Property


#End Region

#Region "Métodos Agrupamento"

    ''' <summary>
    ''' Merges all shifts and sub-tills of one day into period 1, with one row per nozzle. Returns
    ''' True when the day has nothing to merge or when every merged row was written.
    ''' </summary>
    Public Function AgrupaPeriodoData(ByVal pEmpresa As Short, ByVal pData As Date) As Boolean
        ' Becomes True only on the nothing-to-merge path or after every insert succeeded. At Final
        ' this value alone chooses commit or rollback.
        Dim vRetorno As Boolean
        Dim vLoop As Short
        ' Arrays are indexed by nozzle code and start with slots 0 to 20. Slot n holds the merged
        ' reading of nozzle n. All ten arrays are grown together, so they always share one upper
        ' bound.
        Dim vCodigoBomba(20) As Short
        Dim vAbertura(20) As Decimal
        Dim vEncerrante(20) As Decimal
        Dim vQuantidadeSaida(20) As Decimal
        Dim vPrecoCusto(20) As Decimal
        Dim vPrecoVenda(20) As Decimal
        Dim vTipoCombustivel(20) As String
        Dim vNumeroTanque(20) As Short
        Dim vNumeroIlha(20) As Short
        Dim vSubCaixa(20) As Short
        Dim vExistePeriodo1 As Boolean

        vRetorno = False
        vExistePeriodo1 = False

        ' INICIALIZA VETOR
        For vLoop = 0 To 20
            ' A slot with zero in both Abertura and Encerrante counts as unused. The write loop
            ' below skips such slots.
            vCodigoBomba(vLoop) = 0
            vAbertura(vLoop) = 0
            vEncerrante(vLoop) = 0
            vQuantidadeSaida(vLoop) = 0
            vPrecoCusto(vLoop) = 0
            vPrecoVenda(vLoop) = 0
            vTipoCombustivel(vLoop) = ""
            vNumeroTanque(vLoop) = 0
            vNumeroIlha(vLoop) = 0
            vSubCaixa(vLoop) = 0
        Next vLoop

        ' Reads the whole day for the company. The ORDER BY puts each nozzle's rows from earliest
        ' period and sub-till to latest, so the last row merged for a nozzle carries its final
        ' closing reading.
        gSQL = ""
        gSQL = gSQL & "   SELECT *"
        gSQL = gSQL & "     FROM " & mNomeTabela
        gSQL = gSQL & "    WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & "      AND Data = " & PreparaData(pData)
        gSQL = gSQL & " ORDER BY Periodo, SubCaixa, [Numero da Ilha], [Codigo da Bomba]"

        ' No TOP is added, and the reader is left before the first row for the While loop. If the
        ' query fails, vExistePeriodo1 stays False and the method returns True without touching
        ' the day.
        If Localizar(0, False) Then
            While drTabela.Read()

                ' The nozzle code is the array index. A code past the arrays' end grows them.
                vLoop = drTabela("Codigo da Bomba")
                If vLoop > UBound(vAbertura) Then
                    ReDim Preserve vCodigoBomba(vLoop), vAbertura(vLoop), vEncerrante(vLoop), vQuantidadeSaida(vLoop), vPrecoCusto(vLoop), _
                                   vPrecoVenda(vLoop), vTipoCombustivel(vLoop), vNumeroTanque(vLoop), vNumeroIlha(vLoop), vSubCaixa(vLoop)
                End If

                ' MATRIZ DE DADOS
                If vAbertura(vLoop) = 0 Or vEncerrante(vLoop) = 0 Then
                    ' First row seen for a nozzle, so every column is copied. The merged row
                    ' therefore takes its opening reading, tank, island and sub-till from the
                    ' earliest period. A slot whose held opening or closing is zero counts as
                    ' empty again, so the next row for it replaces its values instead of merging
                    ' into them.
                    vCodigoBomba(vLoop) = drTabela("Codigo da Bomba")
                    vAbertura(vLoop) = drTabela("Abertura")
                    vEncerrante(vLoop) = drTabela("Encerrante")
                    vQuantidadeSaida(vLoop) = drTabela("Quantidade da Saida")
                    vPrecoCusto(vLoop) = drTabela("Preco de Custo")
                    vPrecoVenda(vLoop) = drTabela("Preco de Venda")
                    vTipoCombustivel(vLoop) = drTabela("Tipo de Combustivel")
                    vNumeroTanque(vLoop) = drTabela("Numero do Tanque")
                    vNumeroIlha(vLoop) = drTabela("Numero da Ilha")
                    vSubCaixa(vLoop) = drTabela("SubCaixa")
                Else
                    ' Later rows only move the closing reading forward. Example: period 1 reads
                    ' 1000 to 1100 and period 2 reads 1100 to 1250. The merged row then reads 1000
                    ' to 1250, with quantity 100 + 150 = 250 added at the step below.
                    vEncerrante(vLoop) = drTabela("Encerrante")

                    ' Guards the division below. When the held and new quantities together are
                    ' zero or negative, no average is taken.
                    If vQuantidadeSaida(vLoop) + drTabela("Quantidade da Saida") > 0 Then
                        ' Weighted average price over the litres merged so far. Example: 100 L at
                        ' 5.00 already held plus a row of 50 L at 5.30 gives (500 + 265) / 150 =
                        ' 5.10. The result goes through a four-decimal format string and back to
                        ' Decimal, so the stored price keeps at most four decimals.
                        vPrecoCusto(vLoop) = VB6.Format((vPrecoCusto(vLoop) * vQuantidadeSaida(vLoop) + drTabela("Preco de Custo") * drTabela("Quantidade da Saida")) _
                            / (vQuantidadeSaida(vLoop) + drTabela("Quantidade da Saida")), "00000000.0000")
                        vPrecoVenda(vLoop) = VB6.Format((vPrecoVenda(vLoop) * vQuantidadeSaida(vLoop) + drTabela("Preco de Venda") * drTabela("Quantidade da Saida")) _
                            / (vQuantidadeSaida(vLoop) + drTabela("Quantidade da Saida")), "00000000.0000")
                    Else
                        ' With no litres to weight, the prices of the newest row replace the held
                        ' ones.
                        vPrecoCusto(vLoop) = drTabela("Preco de Custo")
                        vPrecoVenda(vLoop) = drTabela("Preco de Venda")
                    End If

                    ' The quantity is added only after the averages above, because they need the
                    ' quantity held before this row.
                    vQuantidadeSaida(vLoop) = vQuantidadeSaida(vLoop) + drTabela("Quantidade da Saida")
                End If

                ' Set when any row of the day has a period other than 1. If none does, the day is
                ' left untouched and the method returns True without deleting or rewriting
                ' anything.
                If drTabela("Periodo") <> 1 Then
                    vExistePeriodo1 = True
                End If
            End While
        End If
        ' The reader is closed before the DELETE, which runs on the same connection. An OleDb
        ' connection allows only one open reader, and the DELETE needs the connection.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        ' No row outside period 1, or no row at all. Nothing is deleted, no transaction is opened,
        ' and Final sees mTransacao as Nothing, so it only returns True.
        If vExistePeriodo1 = False Then
            vRetorno = True
            GoTo Final
        End If

        ' Every row of the day is removed before the merged rows are written back, in one
        ' transaction. An error here is shown and ends the merge with the day left as it was.
        Try
            mTransacao = gConn.BeginTransaction()
            gSQL = ""
            gSQL = gSQL & "   DELETE"
            gSQL = gSQL & "     FROM " & mNomeTabela
            gSQL = gSQL & "    WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "      AND Data = " & PreparaData(pData)

            ' The command is bound to mTransacao, so Final can still roll the delete back if a
            ' later insert fails.
            cmd = New OleDbCommand(gSQL, gConn, mTransacao)
            cmd.ExecuteNonQuery()

        Catch Erro As Exception
            ' Jumping to Final with vRetorno still False rolls back any transaction already begun.
            ' If BeginTransaction itself failed, mTransacao is Nothing and nothing is rolled back.
            MessageBox.Show(Err.Description, "Erro: AgrupaPeriodoData", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GoTo Final

        Finally
            cmd.Dispose()

        End Try

        ' Writes one row per nozzle under period 1. Nozzles whose opening and closing are both
        ' zero are skipped. The values go through the public properties because Incluir builds its
        ' INSERT from them, so the object is left holding the last nozzle written.
        For vLoop = 0 To UBound(vAbertura)
            ' UBound also covers slots added by ReDim Preserve, so nozzle codes above 20 are
            ' written back as well.
            If vAbertura(vLoop) <> 0 Or vEncerrante(vLoop) <> 0 Then
                ' Empresa, Data and Periodo are set again for each nozzle because Incluir reads
                ' every field. Periodo 1 is what makes the merged rows a single shift.
                Empresa = pEmpresa
                Data = pData
                Periodo = 1
                CodigoBomba = vCodigoBomba(vLoop)
                Abertura = vAbertura(vLoop)
                Encerrante = vEncerrante(vLoop)
                QuantidadeSaida = vQuantidadeSaida(vLoop)
                PrecoCusto = vPrecoCusto(vLoop)
                PrecoVenda = vPrecoVenda(vLoop)
                TipoCombustivel = vTipoCombustivel(vLoop)
                NumeroTanque = vNumeroTanque(vLoop)
                NumeroIlha = vNumeroIlha(vLoop)
                SubCaixa = vSubCaixa(vLoop)

                ' If an insert fails, the method stops and returns False, and the rollback below
                ' puts the day's rows back.
                If Not Incluir() Then
                    GoTo Final
                End If
            End If
        Next vLoop

        ' Reached only when every kept nozzle was inserted inside the transaction.
        vRetorno = True

Final:
        ' After commit or rollback the field is cleared, so later Incluir calls from elsewhere run
        ' without a transaction again.
        If Not mTransacao Is Nothing Then
            If vRetorno Then mTransacao.Commit() Else mTransacao.Rollback()
            mTransacao = Nothing
        End If
        Return vRetorno

    End Function

#End Region

#Region "Métodos Alteração"

    ''' <summary>
    ''' Updates one nozzle row. The WHERE key is company, date, period, sub-till and nozzle code,
    ''' and the island is not part of it. Returns False both on no match and on an error.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, _
                            ByVal pPeriodo As Short, _
                            ByVal pSubCaixa As Short, _
                            ByVal pCodigoBomba As Short) As Boolean
        Dim vRetorno As Boolean = False
        Try

            ' The SET list comes from the current properties and the WHERE from the parameters. A
            ' row's key can therefore be moved by loading the new values and passing the old key.
            ' Returns False when no row matched.
            gSQL = "UPDATE " & mNomeTabela & " SET "
            ' Here the first argument is 2 and the column text comes before the value. Incluir
            ' uses 1, with the value first and the separator after it.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            ' In the SET list the date reaches sqlData as CStr text. The WHERE clause below
            ' formats its date through PreparaData.
            sqlData(2, ", Data = ", CStr(mData))
            sqlNumero(2, ", Periodo = ", CStr(mPeriodo))
            sqlNumero(2, ", [Codigo da Bomba] = ", CStr(mCodigoBomba))
            sqlValor(2, ", Abertura = ", CStr(mAbertura))
            sqlValor(2, ", Encerrante = ", CStr(mEncerrante))
            sqlValor(2, ", [Quantidade da Saida] = ", CStr(mQuantidadeSaida))
            sqlValor(2, ", [Preco de Custo] = ", CStr(mPrecoCusto))
            sqlValor(2, ", [Preco de Venda] = ", CStr(mPrecoVenda))
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlNumero(2, ", [Numero do Tanque] = ", CStr(mNumeroTanque))
            sqlNumero(2, ", [Numero da Ilha] = ", CStr(mNumeroIlha))
            sqlNumero(2, ", SubCaixa = ", CStr(mSubCaixa))

            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & CStr(pPeriodo)
            gSQL = gSQL & " AND SubCaixa = " & CStr(pSubCaixa)
            gSQL = gSQL & " AND [Codigo da Bomba] = " & CStr(pCodigoBomba)

            ' No transaction is passed, so this update stands alone even while mTransacao holds
            ' one.
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                vRetorno = True
            End If

        Catch Erro As Exception
            ' The error text is shown in a message box, and the method returns False.
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

        Return vRetorno
    End Function

    ''' <summary>
    ''' Sets the cost price on every row of that fuel on that day, across all periods, islands and
    ''' sub-tills.
    ''' </summary>
    Public Function AlteraPrecoCusto(ByVal pEmpresa As Short, ByVal pData As Date, _
                                     ByVal pTipoCombustivel As String, ByVal pPrecoCusto As Decimal) As Boolean

        Dim vRetorno As Boolean = False
        Try

            gSQL = "UPDATE " & mNomeTabela & " SET "
            ' Only the cost column changes; sale prices and quantities stay as they are. Returns
            ' True when at least one row was updated, and False on no match or on an error.
            sqlValor(2, "[Preco de Custo] = ", CStr(pPrecoCusto))

            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                vRetorno = True
            End If

        Catch Erro As Exception
            MessageBox.Show(Err.Description, "Erro: AlteraPrecoCusto", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

        Return vRetorno
    End Function

#End Region

#Region "Métodos Encerrante"

    ' -------------------------------------------------------------------------
    Public Function EncerranteBicoAnatesDataPeriodo(ByVal pEmpresa As Short, ByVal pData As Date, _
                                                    ByVal pCodigoBico As Short, ByVal pPeriodo As Short, _
                                                    ByVal pSubCaixa As Short) As Decimal

        Dim vRetorno As Decimal = 0

        Try
            ' Reads every reading of the nozzle up to the requested date, across all islands and
            ' sub-tills. The leading space does not matter, because the TOP insertion replaces the
            ' word SELECT wherever it stands.
            gSQL = " SELECT [Codigo da Bomba], Data, Periodo, SubCaixa, Encerrante "
            gSQL = gSQL & "   FROM " & mNomeTabela
            gSQL = gSQL & "  WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "    AND [Codigo da Bomba] = " & CStr(pCodigoBico)
            gSQL = gSQL & "    AND Data <= " & PreparaData(pData)
            gSQL = gSQL & "  ORDER BY Data DESC, Periodo DESC, SubCaixa DESC"

            If Localizar(30, False) Then
                While drTabela.Read
                    ' Rows come newest first. On the requested date, the first row from an earlier
                    ' period qualifies, or a row from the same period with a lower sub-till. A row
                    ' from an earlier date qualifies at once. Returns 0 when no row qualifies
                    ' among the 30 read.
                    If drTabela("Data") = pData Then
                        ' Example: asking for period 2, sub-till 1 on date D. Row (D, 2, 1) fails
                        ' both tests and is passed over. Row (D, 1, 3) has an earlier period, so
                        ' its closing reading is returned.
                        If drTabela("Periodo") < pPeriodo Then
                            vRetorno = drTabela("Encerrante")
                            Exit While
                        ElseIf drTabela("Periodo") = pPeriodo And drTabela("SubCaixa") < pSubCaixa Then
                            vRetorno = drTabela("Encerrante")
                            Exit While
                        End If
                    Else
                        If vRetorno = 0 Then
                            vRetorno = drTabela("Encerrante")
                            Exit While
                        End If

                    End If
                End While
            End If

        Catch Erro As Exception
            ' This method logs errors through CriaLogRN instead of showing them. It returns
            ' whatever value was found before the error, which is normally 0.
            CriaLogRN(Me.GetType.Name & ".EncerranteBicoAnatesDataPeriodo Erro Inesperado.", Err.Description, gSQL)
            GoTo Final

        Finally
            ' Finally runs before control reaches Final, so the reader is closed and the command
            ' disposed on both the normal and the error path.
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()

        End Try

Final:
        Return vRetorno

    End Function

#End Region

#Region "Métodos Exclusão"

    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, _
                            ByVal pPeriodo As Short, _
                            ByVal pSubCaixa As Short, _
                            ByVal pCodigoBomba As Short) As Boolean
        Dim vRetorno As Boolean = False
        Try

            gSQL = "DELETE FROM " & mNomeTabela
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & CStr(pPeriodo)
            gSQL = gSQL & " AND SubCaixa = " & CStr(pSubCaixa)
            ' Removes only the one nozzle row. ExcluirMovimento below removes every nozzle of an
            ' island's sub-till.
            gSQL = gSQL & " AND [Codigo da Bomba] = " & CStr(pCodigoBomba)
            cmd = New OleDbCommand(gSQL, gConn)

            ' True only when a row was deleted. A missing row is not an error and simply gives
            ' False.
            If cmd.ExecuteNonQuery() > 0 Then
                vRetorno = True
            End If

        Catch Erro As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

        Return vRetorno
    End Function

    ''' <summary>
    ''' Deletes a whole reading sheet: every nozzle of that island and sub-till in that shift,
    ''' whatever its fuel.
    ''' </summary>
    Public Function ExcluirMovimento(ByVal pEmpresa As Short, ByVal pData As Date, _
                            ByVal pPeriodo As Short, ByVal pIlha As Short, ByVal pSubCaixa As Short) As Boolean
        Dim vRetorno As Boolean = False
        Try

            gSQL = "DELETE FROM " & mNomeTabela
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & CStr(pPeriodo)
            gSQL = gSQL & " AND [Numero da Ilha] = " & CStr(pIlha)
            gSQL = gSQL & " AND SubCaixa = " & CStr(pSubCaixa)
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                vRetorno = True
            End If

        Catch Erro As Exception
            MessageBox.Show(Err.Description, "Erro: ExcluirMovimento", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

        Return vRetorno
    End Function

    Public Function ExcluirMovimentoCombustivel(ByVal pEmpresa As Short, ByVal pData As Date, _
                                                ByVal pPeriodo As Short, ByVal pIlha As Short, _
                                                ByVal pSubCaixa As Short, ByVal pTipoCombustivel As String) As Boolean
        Dim vRetorno As Boolean = False
        Try

            ' Same sheet as ExcluirMovimento narrowed to one fuel, so the sheet's rows of other
            ' fuels remain.
            gSQL = "DELETE FROM " & mNomeTabela
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "   AND Data = " & PreparaData(pData)
            gSQL = gSQL & "   AND Periodo = " & CStr(pPeriodo)
            gSQL = gSQL & "   AND [Numero da Ilha] = " & CStr(pIlha)
            gSQL = gSQL & "   AND SubCaixa = " & CStr(pSubCaixa)
            gSQL = gSQL & "   AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                vRetorno = True
            End If

        Catch Erro As Exception
            MessageBox.Show(Err.Description, "Erro: ExcluirMovimento", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

        Return vRetorno
    End Function

#End Region

#Region "Metodos Existencia"

    Public Function ExisteMovimento(ByVal pEmpresa As Short, ByVal pData As Date, _
                            ByVal pPeriodo As Short, ByVal pIlha As Short, _
                            ByVal pNumeroSubCaixa As Short) As Boolean

        Dim vRetorno As Boolean = False

        gSQL = "SELECT Data"
        gSQL = gSQL & "  FROM " & mNomeTabela
        gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & "   AND Data = " & PreparaData(pData)
        gSQL = gSQL & "   AND Periodo = " & CStr(pPeriodo)
        gSQL = gSQL & "   AND [Numero da Ilha] = " & CStr(pIlha)
        gSQL = gSQL & "   AND SubCaixa = " & CStr(pNumeroSubCaixa)

        ' TOP 1 is enough here, because existence only needs one row.
        If Localizar(1, True) Then
            ' With TOP 1 and the reader already on the first row, Localizar's result already says
            ' whether any row matched. Data is one of the equality filters, so a matched row
            ' carries a date.
            If Not IsDBNull(drTabela("Data")) Then
                vRetorno = True
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function ExisteMovimentoCombustivel(ByVal pEmpresa As Short, ByVal pData As Date, _
                                               ByVal pPeriodo As Short, ByVal pIlha As Short, _
                                               ByVal pNumeroSubCaixa As Short, ByVal pTipoCombustivel As String) As Boolean

        Dim vRetorno As Boolean = False

        ' Same test as ExisteMovimento with the fuel added, so a sheet holding only other fuels
        ' answers False.
        gSQL = "SELECT Data"
        gSQL = gSQL & "  FROM " & mNomeTabela
        gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & "   AND Data = " & PreparaData(pData)
        gSQL = gSQL & "   AND Periodo = " & CStr(pPeriodo)
        gSQL = gSQL & "   AND [Numero da Ilha] = " & CStr(pIlha)
        gSQL = gSQL & "   AND SubCaixa = " & CStr(pNumeroSubCaixa)
        gSQL = gSQL & "   AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)

        If Localizar(1, True) Then
            If Not IsDBNull(drTabela("Data")) Then
                vRetorno = True
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

#End Region

#Region "Métodos Inclusão"

    ''' <summary>
    ''' Inserts the current property values as one row. Returns True only when the provider reports
    ''' a row written. Errors are shown and give False.
    ''' </summary>
    Public Function Incluir() As Boolean
        Dim vRetorno As Boolean = False

        Try

            ' The column order here must follow the order of the sql calls below, which supply the
            ' values in the same sequence.
            gSQL = "INSERT INTO " & mNomeTabela & " ( Empresa, Data, Periodo, [Codigo da Bomba], Abertura, "
            gSQL = gSQL & "Encerrante, [Quantidade da Saida], [Preco de Custo], [Preco de Venda], [Tipo de Combustivel], "
            gSQL = gSQL & "[Numero do Tanque], [Numero da Ilha], SubCaixa ) VALUES ( "

            ' Mode 1 takes the value first and the separator second. The final call closes the
            ' VALUES list with " )".
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlNumero(1, CStr(mPeriodo), ", ")
            sqlNumero(1, CStr(mCodigoBomba), ", ")
            sqlValor(1, CStr(mAbertura), ", ")
            sqlValor(1, CStr(mEncerrante), ", ")
            sqlValor(1, CStr(mQuantidadeSaida), ", ")
            sqlValor(1, CStr(mPrecoCusto), ", ")
            sqlValor(1, CStr(mPrecoVenda), ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlNumero(1, CStr(mNumeroTanque), ", ")
            sqlNumero(1, CStr(mNumeroIlha), ", ")
            sqlNumero(1, CStr(mSubCaixa), " )")

            ' Joins mTransacao while AgrupaPeriodoData holds one open. Otherwise the transaction
            ' argument is Nothing and the insert stands alone.
            cmd = New OleDbCommand(gSQL, gConn, mTransacao)
            If cmd.ExecuteNonQuery() > 0 Then
                vRetorno = True
            End If

        Catch Erro As Exception
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

        Return vRetorno
    End Function

#End Region

#Region "Métodos Localização"

    ''' <summary>
    ''' Steps back to the previous reading sheet. Sheets are the distinct (Data, Periodo, island,
    ''' SubCaixa) groups, newest first. The loop skips rows until it meets the current sheet, then
    ''' loads the first nozzle of the next one. Returns False when the current sheet is not found,
    ''' or when it is the oldest.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim vRetorno As Boolean = False
        Dim vLocalizou As Boolean = False

        ' Grouping turns nozzle rows into one row per sheet, and Data <= mData keeps the current
        ' sheet and every older one. Example: the current sheet is (D, period 2, island 1,
        ' sub-till 1). A sheet (D, 2, island 2) sorts first and is skipped, then the current sheet
        ' is matched, and the row after it becomes the target.
        gSQL = "SELECT Data, Periodo, [Numero da Ilha], SubCaixa"
        gSQL = gSQL & "  FROM " & mNomeTabela
        gSQL = gSQL & " WHERE Empresa = " & CStr(mEmpresa)
        gSQL = gSQL & "   AND Data <= " & PreparaData(mData)
        gSQL = gSQL & " GROUP BY Data, Periodo, [Numero da Ilha], SubCaixa"
        gSQL = gSQL & " ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, SubCaixa DESC"

        If Localizar(0, False) Then
            While drTabela.Read()
                ' Until the current sheet is seen, rows are only compared and no field changes.
                If vLocalizou = False Then
                    If drTabela("Data") = mData And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("Numero da Ilha") = mNumeroIlha And _
                       drTabela("SubCaixa") = mSubCaixa Then
                        vLocalizou = True
                    End If
                Else
                    ' The key fields are overwritten before LocalizarData runs. If that lookup
                    ' fails, the object already holds the new sheet's key while its other fields
                    ' keep the old values.
                    mData = drTabela("Data")
                    mPeriodo = drTabela("Periodo")
                    mNumeroIlha = drTabela("Numero da Ilha")
                    mSubCaixa = drTabela("SubCaixa")
                    ' LocalizarData overwrites drTabela and cmd, so this reader has to be closed
                    ' before the nested call.
                    drTabela.Close()
                    cmd.Dispose()

                    ' LocalizarData loads the full row of the sheet's lowest nozzle through
                    ' AtribuiValor.
                    If LocalizarData(mEmpresa, mData, mPeriodo, mNumeroIlha, mSubCaixa) Then
                        vRetorno = True
                    End If
                    Exit While
                End If
            End While
        End If

        ' Also reached after the nested call. The reader then is the one LocalizarData opened and
        ' already closed.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    ''' <summary>
    ''' Same walk as LocalizarAnterior, but only sheets holding this fuel count. The current sheet
    ''' must hold it too. Otherwise the sheet is never matched, no field changes, and False is
    ''' returned.
    ''' </summary>
    Public Function LocalizarAnteriorCombustivel(ByVal pTipoCombustivel As String) As Boolean
        Dim vRetorno As Boolean = False
        Dim vLocalizou As Boolean = False

        gSQL = "SELECT Data, Periodo, [Numero da Ilha], SubCaixa"
        gSQL = gSQL & "  FROM " & mNomeTabela
        gSQL = gSQL & " WHERE Empresa = " & CStr(mEmpresa)
        gSQL = gSQL & "   AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        gSQL = gSQL & "   AND Data <= " & PreparaData(mData)
        gSQL = gSQL & " GROUP BY Data, Periodo, [Numero da Ilha], SubCaixa"
        gSQL = gSQL & " ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, SubCaixa DESC"

        If Localizar(0, False) Then
            While drTabela.Read()
                If vLocalizou = False Then
                    If drTabela("Data") = mData And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("Numero da Ilha") = mNumeroIlha And _
                       drTabela("SubCaixa") = mSubCaixa Then
                        vLocalizou = True
                    End If
                Else
                    mData = drTabela("Data")
                    mPeriodo = drTabela("Periodo")
                    mNumeroIlha = drTabela("Numero da Ilha")
                    mSubCaixa = drTabela("SubCaixa")
                    drTabela.Close()
                    cmd.Dispose()

                    ' The target row is the lowest nozzle of that fuel on the sheet, not the
                    ' sheet's lowest nozzle overall.
                    If LocalizarDataCombustivel(mEmpresa, mData, mPeriodo, mNumeroIlha, mSubCaixa, pTipoCombustivel) Then
                        vRetorno = True
                    End If
                    Exit While
                End If
            End While
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    ''' <summary>
    ''' Loads one nozzle row by its full key, island included. It returns False and leaves every
    ''' field unchanged when no row matches.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, _
                                    ByVal pPeriodo As Short, ByVal pIlha As Short, _
                                    ByVal pSubCaixa As Short, ByVal pCodigoBomba As Short) As Boolean
        Dim vRetorno As Boolean = False
        Dim Condicao As String

        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        Condicao = Condicao & " AND Data = " & PreparaData(pData)
        Condicao = Condicao & " AND Periodo = " & CStr(pPeriodo)
        Condicao = Condicao & " AND [Numero da Ilha] = " & CStr(pIlha)
        Condicao = Condicao & " AND SubCaixa = " & CStr(pSubCaixa)
        Condicao = Condicao & " AND [Codigo da Bomba] = " & CStr(pCodigoBomba)

        gSQL = PreparaSQL(Condicao, "")

        ' PreparaSQL's text begins with SELECT, so TOP 1 goes right after it and the reader is
        ' already on the row AtribuiValor reads.
        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    ''' <summary>
    ''' Loads a sheet from its key. It returns False and leaves the fields unchanged when the sheet
    ''' has no rows. The navigation walks rely on this for their final step.
    ''' </summary>
    Public Function LocalizarData(ByVal pEmpresa As Short, ByVal pData As Date, _
                                  ByVal pPeriodo As Short, ByVal pIlha As Short, _
                                  ByVal pSubCaixa As Short) As Boolean
        Dim vRetorno As Boolean = False
        Dim Condicao, Ordem As String

        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        Condicao = Condicao & " AND Data = " & PreparaData(pData)
        Condicao = Condicao & " AND Periodo = " & CStr(pPeriodo)
        Condicao = Condicao & " AND [Numero da Ilha] = " & CStr(pIlha)
        Condicao = Condicao & " AND SubCaixa = " & CStr(pSubCaixa)
        ' Loads the lowest nozzle code of the sheet, which is the row the navigation methods land
        ' on.
        Ordem = "ORDER BY [Codigo da Bomba] ASC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    ''' <summary>
    ''' Same lookup as LocalizarData restricted to one fuel. The combustivel walks call it to land
    ''' on a sheet's first row of that fuel.
    ''' </summary>
    Public Function LocalizarDataCombustivel(ByVal pEmpresa As Short, ByVal pData As Date, _
                                             ByVal pPeriodo As Short, ByVal pIlha As Short, _
                                             ByVal pSubCaixa As Short, ByVal pTipoCombustivel As String) As Boolean
        Dim vRetorno As Boolean = False
        Dim Condicao, Ordem As String

        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        Condicao = Condicao & " AND Data = " & PreparaData(pData)
        Condicao = Condicao & " AND Periodo = " & CStr(pPeriodo)
        Condicao = Condicao & " AND [Numero da Ilha] = " & CStr(pIlha)
        Condicao = Condicao & " AND SubCaixa = " & CStr(pSubCaixa)
        Condicao = Condicao & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        Ordem = "ORDER BY [Codigo da Bomba] ASC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function LocalizarDataPeriodo(ByVal pEmpresa As Short, ByVal pData As Date, _
                                         ByVal pPeriodo As Short, ByVal pSubCaixa As Short) As Boolean
        Dim vRetorno As Boolean = False
        Dim Condicao As String

        ' The island is neither filtered nor ordered. When several islands or nozzles share the
        ' shift and sub-till, the row the provider returns first is loaded.
        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        Condicao = Condicao & " AND Data = " & PreparaData(pData)
        Condicao = Condicao & " AND Periodo = " & CStr(pPeriodo)
        Condicao = Condicao & " AND SubCaixa = " & CStr(pSubCaixa)

        gSQL = PreparaSQL(Condicao, "")

        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    ''' <summary>
    ''' Moves to the previous group in (Data, Periodo, SubCaixa) order, ignoring the island. Once
    ''' the current nozzle row is found, the first row of a different group is loaded. Because
    ''' nozzles run in descending order, that lands on the highest nozzle code of the previous
    ''' group.
    ''' </summary>
    Public Function LocalizarMovimentoAnterior() As Boolean
        Dim vRetorno As Boolean = False

        Dim Condicao As String
        Dim Ordem As String
        Dim vLocalizou As Boolean
        ' The island is neither in the filter nor in the order, so rows of every island with the
        ' same date, period and sub-till form one group.
        Condicao = " WHERE Empresa = " & CStr(mEmpresa)
        Condicao = Condicao & " AND Data <= " & PreparaData(mData)

        Ordem = "ORDER BY Data DESC, Periodo DESC, SubCaixa DESC, [Codigo da Bomba] DESC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(0, False) Then
            While drTabela.Read()
                ' vLocalizou starts False, the default VB gives an unassigned Boolean.
                If vLocalizou = False Then
                    If drTabela("Data") = mData And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("SubCaixa") = mSubCaixa And _
                       drTabela("Codigo da Bomba") = mCodigoBomba Then
                        vLocalizou = True
                    End If
                Else
                    ' Rows of the current group after the current nozzle, which have lower codes,
                    ' are skipped. Example: at (D, 2, sub-till 1, nozzle 3), nozzles 2 and 1 of
                    ' that group are passed over, and a row such as (D, 1, sub-till 4, nozzle 6)
                    ' is loaded.
                    If drTabela("Data") <> mData Or _
                       drTabela("Periodo") <> mPeriodo Or _
                       drTabela("SubCaixa") <> mSubCaixa Then
                        vRetorno = True
                        Exit While
                    End If
                End If
            End While
        End If
        ' AtribuiValor reads the row the loop stopped on. When the loop ran out, the reader has no
        ' current row, so nothing is loaded and the fields keep their values.
        If vRetorno Then
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function LocalizarMovimentoBicoAntesDe(ByVal pEmpresa As Short, _
                                                  ByVal pData As Date, ByVal pPeriodo As Short, _
                                                  ByVal pIlha As Short, ByVal pNumeroSubCaixa As Short, ByVal pCodigoBomba As Short) As Decimal
        Dim vRetorno As Decimal = 0
        ' There is no Try here. A failing query is logged and shown by AtualizaRecordset, and 0 is
        ' returned.
        gSQL = "SELECT Data, Periodo, SubCaixa, Encerrante"
        gSQL = gSQL & "  FROM " & mNomeTabela
        gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & "   AND [Codigo da Bomba] = " & CStr(pCodigoBomba)
        gSQL = gSQL & "   AND Data <= " & PreparaData(pData)
        gSQL = gSQL & " ORDER BY Data DESC, Periodo DESC, SubCaixa DESC"

        If Localizar(30, False) Then
            While drTabela.Read()
                ' A row qualifies when it comes before the requested date, period and sub-till,
                ' taken as one ordered key. The first such row in newest-first order gives the
                ' closing reading, and 0 means none was found among 30 rows.
                If drTabela("Data") < pData Or _
                   (drTabela("Data") = pData And drTabela("Periodo") < pPeriodo) Or _
                   (drTabela("Data") = pData And drTabela("Periodo") = pPeriodo And drTabela("SubCaixa") < pNumeroSubCaixa) Then
                    ' Example: asking for (D, period 1, sub-till 1). Rows of D in period 1 with
                    ' sub-till 1 or higher fail all three tests. A row dated the day before, in
                    ' any period, passes the first test, so its closing reading is returned.
                    vRetorno = drTabela("Encerrante")
                    Exit While
                End If
            End While
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    ''' <summary>
    ''' Mirror of LocalizarMovimentoAnterior in ascending order. It lands on the lowest nozzle code
    ''' of the next group.
    ''' </summary>
    Public Function LocalizarMovimentoProximo() As Boolean
        Dim vRetorno As Boolean = False

        Dim Condicao As String
        Dim Ordem As String
        Dim vLocalizou As Boolean
        Condicao = " WHERE Empresa = " & CStr(mEmpresa)
        ' Data >= mData with ascending order. The group after the current one is entered at its
        ' lowest nozzle code.
        Condicao = Condicao & " AND Data >= " & PreparaData(mData)

        Ordem = "ORDER BY Data ASC, Periodo ASC, SubCaixa ASC, [Codigo da Bomba] ASC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(0, False) Then
            While drTabela.Read()
                If vLocalizou = False Then
                    If drTabela("Data") = mData And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("SubCaixa") = mSubCaixa And _
                       drTabela("Codigo da Bomba") = mCodigoBomba Then
                        vLocalizou = True
                    End If
                Else
                    ' Example: at (D, 1, sub-till 1, nozzle 6), nozzles 7 and up of that group are
                    ' skipped. The first row of (D, 1, sub-till 2), or of a later group, is then
                    ' loaded.
                    If drTabela("Data") <> mData Or _
                       drTabela("Periodo") <> mPeriodo Or _
                       drTabela("SubCaixa") <> mSubCaixa Then
                        vRetorno = True
                        Exit While
                    End If
                End If
            End While
        End If
        If vRetorno Then
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    ''' <summary>
    ''' Same walk as LocalizarAnterior in ascending order, so the group after the current sheet is
    ''' loaded.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim vRetorno As Boolean = False
        Dim vLocalizou As Boolean = False

        ' Ascending sheets from the current date on. Sheets of the same date in earlier periods or
        ' islands come before the current sheet and are skipped while it is being sought.
        gSQL = "SELECT Data, Periodo, [Numero da Ilha], SubCaixa"
        gSQL = gSQL & "  FROM " & mNomeTabela
        gSQL = gSQL & " WHERE Empresa = " & CStr(mEmpresa)
        gSQL = gSQL & "   AND Data >= " & PreparaData(mData)
        gSQL = gSQL & " GROUP BY Data, Periodo, [Numero da Ilha], SubCaixa"
        gSQL = gSQL & " ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, SubCaixa ASC"

        If Localizar(0, False) Then
            While drTabela.Read()
                If vLocalizou = False Then
                    If drTabela("Data") = mData And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("Numero da Ilha") = mNumeroIlha And _
                       drTabela("SubCaixa") = mSubCaixa Then
                        vLocalizou = True
                    End If
                Else
                    ' As in LocalizarAnterior, the key fields change before the nested load, which
                    ' can still fail.
                    mData = drTabela("Data")
                    mPeriodo = drTabela("Periodo")
                    mNumeroIlha = drTabela("Numero da Ilha")
                    mSubCaixa = drTabela("SubCaixa")
                    drTabela.Close()
                    cmd.Dispose()

                    If LocalizarData(mEmpresa, mData, mPeriodo, mNumeroIlha, mSubCaixa) Then
                        vRetorno = True
                    End If
                    Exit While
                End If
            End While
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    ''' <summary>
    ''' Forward counterpart of LocalizarAnteriorCombustivel. The current sheet must hold the fuel
    ''' for the walk to move.
    ''' </summary>
    Public Function LocalizarProximoCombustivel(ByVal pTipoCombustivel As String) As Boolean
        Dim vRetorno As Boolean = False
        Dim vLocalizou As Boolean = False

        gSQL = "SELECT Data, Periodo, [Numero da Ilha], SubCaixa"
        gSQL = gSQL & "  FROM " & mNomeTabela
        gSQL = gSQL & " WHERE Empresa = " & CStr(mEmpresa)
        gSQL = gSQL & "   AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        gSQL = gSQL & "   AND Data >= " & PreparaData(mData)
        gSQL = gSQL & " GROUP BY Data, Periodo, [Numero da Ilha], SubCaixa"
        gSQL = gSQL & " ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, SubCaixa ASC"

        If Localizar(0, False) Then
            While drTabela.Read()
                If vLocalizou = False Then
                    If drTabela("Data") = mData And _
                       drTabela("Periodo") = mPeriodo And _
                       drTabela("Numero da Ilha") = mNumeroIlha And _
                       drTabela("SubCaixa") = mSubCaixa Then
                        vLocalizou = True
                    End If
                Else
                    mData = drTabela("Data")
                    mPeriodo = drTabela("Periodo")
                    mNumeroIlha = drTabela("Numero da Ilha")
                    mSubCaixa = drTabela("SubCaixa")
                    drTabela.Close()
                    cmd.Dispose()

                    If LocalizarDataCombustivel(mEmpresa, mData, mPeriodo, mNumeroIlha, mSubCaixa, pTipoCombustivel) Then
                        vRetorno = True
                    End If
                    Exit While
                End If
            End While
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    ''' <summary>
    ''' Answers a question about the table rather than loading a row, so no field of the object is
    ''' changed.
    ''' </summary>
    Public Function LocalizarPDPM1() As Date
        Dim vRetorno As Date

        ' Converts to the Date default value, which is returned when no row has a period above 1.
        vRetorno = "00:00:00"

        gSQL = ""
        gSQL = gSQL & "SELECT Data"
        gSQL = gSQL & "  FROM " & mNomeTabela
        ' Not filtered by Empresa, so this finds the earliest date with more than one period
        ' across all companies.
        gSQL = gSQL & " WHERE Periodo > 1"
        gSQL = gSQL & " ORDER BY Data ASC"

        ' TOP 1 over ascending dates gives the earliest date that has any period above 1.
        If Localizar(1, True) Then
            vRetorno = drTabela("Data")
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    ''' <summary>
    ''' Loads the oldest row of the company: earliest date, then period, island, sub-till and
    ''' nozzle, all ascending.
    ''' </summary>
    Public Function LocalizarPrimeiro(ByVal pEmpresa As Short) As Boolean
        Dim vRetorno As Boolean = False
        Dim Condicao, Ordem As String

        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        Ordem = "ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, SubCaixa ASC, [Codigo da Bomba] ASC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function LocalizarPrimeiroCombustivel(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String) As Boolean
        Dim vRetorno As Boolean = False
        Dim Condicao, Ordem As String

        ' Same as LocalizarPrimeiro for one fuel. Unlike LocalizarUltimoCombustivel, a blank fuel
        ' type here still filters on that blank value.
        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        Condicao = Condicao & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        Ordem = "ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, SubCaixa ASC, [Codigo da Bomba] ASC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function LocalizarPrimeiroPeriodoBico(ByVal pEmpresa As Short, _
                                                 ByVal pData As Date, ByVal pCodigoBomba As Short) As Boolean
        Dim vRetorno As Boolean = False
        Dim Condicao, Ordem As String

        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        Condicao = Condicao & " AND Data = " & PreparaData(pData)
        Condicao = Condicao & " AND [Codigo da Bomba] = " & CStr(pCodigoBomba)
        ' Earliest shift and sub-till of the day for this nozzle. LocalizarUltimoPeriodoBico gives
        ' the latest one by reversing this order.
        Ordem = "ORDER BY Periodo ASC, SubCaixa ASC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        Dim vRetorno As Boolean = False
        Dim Condicao, Ordem As String

        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        ' Exact reverse of LocalizarPrimeiro's order, so the highest nozzle of the newest sheet is
        ' loaded.
        Ordem = "ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, SubCaixa DESC, [Codigo da Bomba] DESC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function LocalizarUltimoCombustivel(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String) As Boolean
        Dim vRetorno As Boolean = False
        Dim Condicao, Ordem As String

        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        ' A blank or all-space fuel type means any fuel. Nothing raises an error at Trim.
        If pTipoCombustivel.Trim.Length > 0 Then
            Condicao = Condicao & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        End If

        ' With the fuel filter dropped, this order gives the same row as LocalizarUltimo.
        Ordem = "ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, SubCaixa DESC, [Codigo da Bomba] DESC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function LocalizarUltimoPeriodoBico(ByVal pEmpresa As Short, _
                                               ByVal pData As Date, ByVal pCodigoBomba As Short) As Boolean
        Dim vRetorno As Boolean = False
        Dim Condicao, Ordem As String

        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        Condicao = Condicao & " AND Data = " & PreparaData(pData)
        Condicao = Condicao & " AND [Codigo da Bomba] = " & CStr(pCodigoBomba)
        ' The island is not in the order. If the nozzle appears on two islands in the same period
        ' and sub-till, which of those rows loads is up to the provider.
        Ordem = "ORDER BY Periodo DESC, SubCaixa DESC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function LocalizarUltimoMovimentoBico(ByVal pEmpresa As Short, _
                                                 ByVal pCodigoBomba As Short) As Boolean

        Dim vRetorno As Boolean = False
        Dim Condicao, Ordem As String

        ' No date bound applies, so this loads the nozzle's newest row in the whole table for the
        ' company.
        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        Condicao = Condicao & " AND [Codigo da Bomba] = " & CStr(pCodigoBomba)
        Ordem = "ORDER BY Data DESC, Periodo DESC, SubCaixa DESC"

        gSQL = PreparaSQL(Condicao, Ordem)

        If Localizar(1, True) Then
            vRetorno = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

#End Region

#Region "Métodos Totalizadores"

    Public Function AberturaPrimeiroSubCaixa(ByVal pEmpresa As Short, ByVal pData As Date, _
                                             ByVal pPeriodo As Short, ByVal pIlha As Short, _
                                             ByVal pCodigoBomba As Short) As Decimal
        Dim vRetorno As Decimal = 0

        ' The sub-till is not filtered, so rows of every sub-till of that shift, island and nozzle
        ' match.
        gSQL = " SELECT Abertura"
        gSQL = gSQL & "   FROM " & mNomeTabela
        gSQL = gSQL & "  WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & " AND Data = " & PreparaData(pData)
        gSQL = gSQL & " AND Periodo = " & CStr(pPeriodo)
        gSQL = gSQL & " AND [Numero da Ilha] = " & CStr(pIlha)
        gSQL = gSQL & " AND [Codigo da Bomba] = " & CStr(pCodigoBomba)

        ' No ORDER BY is given, so the opening comes from whichever matching row the provider
        ' returns first. A NULL opening returns 0.
        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("Abertura")) Then
                vRetorno = drTabela("Abertura")
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function TotalQuantidadeVendaData(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String, _
                                          ByVal pDataInicial As Date, ByVal pDataFinal As Date) As Decimal
        Dim vRetorno As Decimal = 0

        ' Both date bounds are inclusive. Every period, island and nozzle in the range is summed.
        gSQL = " SELECT SUM([Quantidade da Saida]) AS QuantidadeVenda"
        gSQL = gSQL & "   FROM " & mNomeTabela
        gSQL = gSQL & "  WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & "    AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & "    AND Data <= " & PreparaData(pDataFinal)

        ' An empty fuel type drops the fuel filter and totals every fuel. SUM over no rows is
        ' NULL, which returns 0.
        If pTipoCombustivel <> "" Then
            gSQL = gSQL & "    AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        End If

        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("QuantidadeVenda")) Then
                vRetorno = drTabela("QuantidadeVenda")
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function
    ''' <summary>
    ''' Litres of one nozzle across all fuels and islands, within the date range and period bounds.
    ''' SUM over no rows gives NULL, which returns 0.
    ''' </summary>
    Public Function TotalLitrosBicoPeriodo(ByVal pEmpresa As Short, ByVal pDataInicial As Date, _
                                           ByVal pDataFinal As Date, ByVal pCodigoBico As Short, _
                                           ByVal pPeriodoInicial As Short, ByVal pPeriodoFinal As Short) As Decimal
        Dim vRetorno As Decimal = 0

        gSQL = " SELECT SUM([Quantidade da Saida]) AS QuantidadeVenda"
        gSQL = gSQL & "   FROM " & mNomeTabela
        gSQL = gSQL & "  WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & "    AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & "    AND Data <= " & PreparaData(pDataFinal)
        ' The period bounds apply on every day of the date range, not as one span running from the
        ' first day's start period to the last day's end period.
        gSQL = gSQL & "    AND Periodo >= " & CStr(pPeriodoInicial)
        gSQL = gSQL & "    AND Periodo <= " & CStr(pPeriodoFinal)
        gSQL = gSQL & "    AND [Codigo da Bomba] = " & CStr(pCodigoBico)

        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("QuantidadeVenda")) Then
                vRetorno = drTabela("QuantidadeVenda")
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function TotalQtdVendaPeriodo(ByVal pEmpresa As Short, ByVal pDataInicial As Date, _
                                         ByVal pDataFinal As Date, ByVal pTipoCombustivel As String, _
                                         ByVal pPeriodoInicial As Short, ByVal pPeriodoFinal As Short) As Decimal
        Dim vRetorno As Decimal = 0

        gSQL = " SELECT SUM([Quantidade da Saida]) AS QuantidadeVenda"
        gSQL = gSQL & "   FROM " & mNomeTabela
        gSQL = gSQL & "  WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & "    AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & "    AND Data <= " & PreparaData(pDataFinal)
        ' Example: day 1 to day 3 with periods 2 to 3 sums periods 2 and 3 of each of the three
        ' days and leaves period 1 out on every day.
        gSQL = gSQL & "    AND Periodo >= " & CStr(pPeriodoInicial)
        gSQL = gSQL & "    AND Periodo <= " & CStr(pPeriodoFinal)

        If pTipoCombustivel <> "" Then
            gSQL = gSQL & "    AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        End If

        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("QuantidadeVenda")) Then
                vRetorno = drTabela("QuantidadeVenda")
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function TotalCustoVendaPeriodo(ByVal pEmpresa As Short, ByVal pDataInicial As Date, _
                                           ByVal pDataFinal As Date, ByVal pTipoCombustivel As String, _
                                           ByVal pPeriodoInicial As Short, ByVal pPeriodoFinal As Short) As Decimal
        Dim vRetorno As Decimal = 0

        ' Each row is rounded to cents before summing. Example: 33.333 L at 5.999 counts as
        ' 199.96, so the total can differ from rounding the overall sum.
        gSQL = " SELECT SUM(Round([Quantidade da Saida] * [Preco de Custo],2)) AS ValorVenda"
        gSQL = gSQL & "   FROM " & mNomeTabela
        gSQL = gSQL & "  WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & "    AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & "    AND Data <= " & PreparaData(pDataFinal)
        gSQL = gSQL & "    AND Periodo >= " & CStr(pPeriodoInicial)
        gSQL = gSQL & "    AND Periodo <= " & CStr(pPeriodoFinal)
        ' An empty fuel type totals every fuel, as in the quantity totals. A NULL sum returns 0.
        If pTipoCombustivel <> "" Then
            gSQL = gSQL & "    AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        End If

        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("ValorVenda")) Then
                vRetorno = drTabela("ValorVenda")
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

    Public Function TotalValorVendaPeriodo(ByVal pEmpresa As Short, ByVal pDataInicial As Date, _
                                           ByVal pDataFinal As Date, ByVal pTipoCombustivel As String, _
                                           ByVal pPeriodoInicial As Short, ByVal pPeriodoFinal As Short) As Decimal
        Dim vRetorno As Decimal = 0

        ' Same per-row rounding to cents as TotalCustoVendaPeriodo, applied to the sale price.
        ' Matching filters give totals that compare row by row.
        gSQL = " SELECT SUM(ROUND([Quantidade da Saida] * [Preco de Venda], 2)) AS ValorVenda"
        gSQL = gSQL & "   FROM " & mNomeTabela
        gSQL = gSQL & "  WHERE Empresa = " & CStr(pEmpresa)
        gSQL = gSQL & "    AND Data >= " & PreparaData(pDataInicial)
        gSQL = gSQL & "    AND Data <= " & PreparaData(pDataFinal)
        gSQL = gSQL & "    AND Periodo >= " & CStr(pPeriodoInicial)
        gSQL = gSQL & "    AND Periodo <= " & CStr(pPeriodoFinal)
        If pTipoCombustivel <> "" Then
            gSQL = gSQL & "    AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        End If

        If Localizar(0, True) Then
            If Not IsDBNull(drTabela("ValorVenda")) Then
                vRetorno = drTabela("ValorVenda")
            End If
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        Return vRetorno
    End Function

#End Region

#Region "Métodos SubCaixa"

    ''' <summary>
    ''' Next free sub-till number for the shift. Sub-till 999 is left out of the maximum. Example:
    ''' existing 1, 2 and 999 give 3. With no rows MAX is NULL and the result stays 1, and on an
    ''' error it also stays 1.
    ''' </summary>
    Public Function ProximoSubCaixa(ByVal pEmpresa As Short, ByVal pData As Date, _
                                    ByVal pPeriodo As Short) As Short
        Try
            ' Assigning the function name sets the result up front. Every path that does not read
            ' a MAX therefore returns 1.
            ProximoSubCaixa = 1

            gSQL = " SELECT Max(SubCaixa) As SubCaixa"
            gSQL = gSQL & "   FROM " & mNomeTabela
            gSQL = gSQL & "  WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & "    AND Data = " & PreparaData(pData)
            gSQL = gSQL & "    AND Periodo = " & CStr(pPeriodo)
            gSQL = gSQL & "    AND SubCaixa <> 999"

            If Localizar(0, True) Then
                If Not IsDBNull(drTabela("SubCaixa")) Then
                    ' The new number is one above the highest existing sub-till of the shift, so
                    ' gaps left by deleted sub-tills are not reused.
                    ProximoSubCaixa = drTabela("SubCaixa") + 1
                End If
            End If

        Catch Erro As Exception
            CriaLogRN(Me.GetType.Name & ".ProximoSubCaixa Erro Inesperado.", Err.Description, gSQL)
            GoTo Final

        Finally
            If Not drTabela Is Nothing Then drTabela.Close()
            cmd.Dispose()

        End Try

Final:
        Return ProximoSubCaixa

    End Function

#End Region

#Region "Montagem DS"

    ''' <summary>
    ''' Fills a table named after NomeTabela. On an error the message is shown and the function
    ''' returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim vDs As New DataSet

        Try
            ' The adapter runs pSQL exactly as passed, and gSQL is neither used nor changed. Fill
            ' opens the connection if it is closed and leaves it as it found it.
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(vDs, mNomeTabela)

            Return vDs

        Catch Erro As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

        End Try

    End Function

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' The reader must sit on a row that has every column of PreparaSQL. A DBNull in any of them
    ''' fails the conversion to the property type.
    ''' </summary>
    Private Sub AtribuiValor()
        ' Columns are read by name, so the SELECT may list them in any order, but it must contain
        ' all thirteen.
        Empresa = drTabela("Empresa")
        Data = drTabela("Data")
        Periodo = drTabela("Periodo")
        CodigoBomba = drTabela("Codigo da Bomba")
        Abertura = drTabela("Abertura")
        Encerrante = drTabela("Encerrante")
        QuantidadeSaida = drTabela("Quantidade da Saida")
        PrecoCusto = drTabela("Preco de Custo")
        PrecoVenda = drTabela("Preco de Venda")
        TipoCombustivel = drTabela("Tipo de Combustivel")
        NumeroTanque = drTabela("Numero do Tanque")
        NumeroIlha = drTabela("Numero da Ilha")
        SubCaixa = drTabela("SubCaixa")

    End Sub

    ''' <summary>
    ''' pQtdRegistro above zero puts TOP n after every "SELECT" in gSQL, and zero leaves the row
    ''' count open. With pLeRegistro True the reader is moved onto the first row and the result says
    ''' whether one exists. With False the reader stays before the first row for a While Read loop,
    ''' and the result only says the query ran.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
        Dim vRetorno As Boolean = False

        Dim vLen As Short = Len(gSQL)

        ' Example: Localizar(1, True) on "SELECT Data FROM ..." runs "SELECT TOP 1 Data FROM ...".
        If pQtdRegistro > 0 Then
            ' Replace is case-sensitive and matches every occurrence, so the query text must spell
            ' SELECT in upper case, and only once.
            gSQL = gSQL.Replace("SELECT", "SELECT TOP " & CStr(pQtdRegistro))
        End If

        Try
            ' Replaces cmd and drTabela without closing the previous ones. Callers close and
            ' dispose them after each query.
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If pLeRegistro Then
                If drTabela.Read() Then
                    vRetorno = True
                End If
            Else
                vRetorno = True
            End If

        Catch Erro As Exception
            ' On failure the error is both logged and shown, the result is False, and drTabela
            ' keeps whatever reader it held before.
            CriaLogRN(Me.GetType.Name & ".AtualizaRecordset Erro Inesperado.", Err.Description, gSQL)
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return vRetorno
    End Function

    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean) As Boolean
        Dim vRetorno As Boolean = False

        ' Every query method goes through this pass-through, which adds nothing to
        ' AtualizaRecordset's result.
        If AtualizaRecordset(pQtdRegistro, pLeRegistro) Then
            vRetorno = True
        End If

        Return vRetorno
    End Function

    ''' <summary>
    ''' The column list must match what AtribuiValor reads. Trim drops the trailing space left when
    ''' no ORDER BY is passed.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        ' Example: the condition " WHERE Empresa = 1" with an empty order gives text that ends in
        ' a space before Trim. Trim removes that space, and the condition's own leading space
        ' keeps it apart from the table name.
        PreparaSQL = "SELECT Empresa, Data, Periodo, [Codigo da Bomba], Abertura, Encerrante, [Quantidade da Saida], [Preco de Custo], [Preco de Venda], [Tipo de Combustivel], [Numero do Tanque], [Numero da Ilha], SubCaixa " & _
                        "FROM " & mNomeTabela & " " & _
                        pCondicao & " " & _
                        pTipoOrdem
        PreparaSQL = Trim(PreparaSQL)
    End Function

#End Region

End Class
