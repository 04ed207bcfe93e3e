Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cCombustivel

    ''' <summary>
    ''' Fields mEmpresa through mOrdem hold one Combustivel row: the Localizar methods fill them
    ''' from the reader, and Incluir and Alterar write them back into the SQL text.
    ''' </summary>
    Private mEmpresa As Short
    Private mCodigo As String
    Private mNome As String
    Private mQuantidadeEmEstoque As Decimal
    Private mCapacidadeArmazenamento As Decimal
    Private mPrecoMedio As Decimal
    Private mOrdem As Short
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
    Public Property Empresa() As Short
       Get
            Empresa = mEmpresa
       End Get
       Set(ByVal Value As Short)
            mEmpresa = Value
       End Set
    End Property
    Public Property Codigo() As String
       Get
            Codigo = mCodigo
       End Get
       Set(ByVal Value As String)
            mCodigo = Value
       End Set
    End Property
    Public Property Nome() As String
       Get
            Nome = mNome
       End Get
       Set(ByVal Value As String)
            mNome = Value
       End Set
    End Property
    Public Property QuantidadeEmEstoque() As Decimal
       Get
            QuantidadeEmEstoque = mQuantidadeEmEstoque
       End Get
       Set(ByVal Value As Decimal)
            mQuantidadeEmEstoque = Value
       End Set
    End Property
    Public Property CapacidadeArmazenamento() As Decimal
       Get
            CapacidadeArmazenamento = mCapacidadeArmazenamento
       End Get
       Set(ByVal Value As Decimal)
            mCapacidadeArmazenamento = Value
       End Set
    End Property
    Public Property PrecoMedio() As Decimal
       Get
            PrecoMedio = mPrecoMedio
       End Get
       Set(ByVal Value As Decimal)
            mPrecoMedio = Value
       End Set
    End Property
    Public Property Ordem() As Short
       Get
            Ordem = mOrdem
       End Get
       Set(ByVal Value As Short)
            mOrdem = Value
       End Set
    End Property

    ''' <summary>
    ''' Updates the row found by nEmpresa and nCodigo, not by the current fields, so a key can be
    ''' changed this way: locate with the old key, set Empresa or Codigo, then pass the old key
    ''' here. True only when at least one row was affected; no matching row gives False with no
    ''' message, and a database error shows a message box and also gives False.
    ''' </summary>
    Public Function Alterar(ByVal nEmpresa As Short, ByVal nCodigo As String) As Boolean

        Dim fRetorno As Boolean = False

        Try
            ' gSQL is reset and then extended by the sqlNumero, sqlTexto and sqlValor calls, which
            ' here take the column prefix first and the value last; every prefix but the first
            ' starts with a comma so the SET list joins up.
            gSQL = "UPDATE Combustivel SET "

            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlTexto(2, ", Codigo = ", mCodigo)
            sqlTexto(2, ", Nome = ", mNome)
            sqlValor(2, ", [Quantidade em Estoque] = ", mQuantidadeEmEstoque.ToString)
            sqlValor(2, ", [Capacidade de Armazenamento] = ", mCapacidadeArmazenamento.ToString)
            sqlValor(2, ", [Preco Medio] = ", mPrecoMedio.ToString)
            sqlNumero(2, ", Ordem = ", mOrdem.ToString)

            ' The WHERE clause must come after the last SET pair; the key values come from the
            ' parameters, with the code passed through PreparaTexto.
            gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
            gSQL = gSQL & " AND Codigo = " & PreparaTexto(nCodigo)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                fRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Alterar = fRetorno

    End Function

    ''' <summary>
    ''' Deletes the row with the given company and code; the current fields are neither read nor
    ''' cleared.
    ''' </summary>
    Public Function Excluir(ByVal nEmpresa As Short, ByVal nCodigo As String) As Boolean

        Dim fRetorno As Boolean = False

        Try
            gSQL = "DELETE FROM Combustivel"

            gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
            gSQL = gSQL & " AND Codigo = " & PreparaTexto(nCodigo)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                fRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Excluir = fRetorno

    End Function

    ''' <summary>
    ''' Inserts a row from the current fields. VALUES is matched to the column list by position, so
    ''' the seven calls must keep this order; here each call takes the value first and the text that
    ''' follows it, and the last one closes the parenthesis.
    ''' </summary>
    Public Function Incluir() As Boolean

        Dim fRetorno As Boolean = False

        Try
            gSQL = "INSERT INTO Combustivel ( Empresa, Codigo, Nome, [Quantidade em Estoque], [Capacidade de Armazenamento], "
            gSQL = gSQL & "[Preco Medio], Ordem ) VALUES ( "

            sqlNumero(1, mEmpresa.ToString, ", ")
            sqlTexto(1, mCodigo, ", ")
            sqlTexto(1, mNome, ", ")
            sqlValor(1, mQuantidadeEmEstoque.ToString, ", ")
            sqlValor(1, mCapacidadeArmazenamento.ToString, ", ")
            sqlValor(1, mPrecoMedio.ToString, ", ")
            sqlNumero(1, Ordem.ToString, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                fRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            cmd.Dispose()
        End Try

        Incluir = fRetorno

    End Function

    ''' <summary>
    ''' Steps to the previous code in the current company: Codigo below mCodigo in descending order,
    ''' limited to TOP 1 by AtualizaRecordset, loads the nearest lower code. Needs mEmpresa and
    ''' mCodigo from an earlier locate; at the first code it returns False and the fields keep their
    ''' values.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Empresa = " & CStr(mEmpresa)
        Condicao = Condicao & " AND Codigo < " & PreparaTexto(mCodigo)

        gSQL = PreparaSQL(Condicao, "ORDER BY Empresa DESC, Codigo DESC")
        fRetorno = Localizar()

        LocalizarAnterior = fRetorno

    End Function

    Public Function LocalizarCodigo(ByVal nEmpresa As Short, ByVal nCodigo As String) As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Empresa = " & CStr(nEmpresa)
        Condicao = Condicao & " AND Codigo = " & PreparaTexto(nCodigo)

        gSQL = PreparaSQL(Condicao, "")
        fRetorno = Localizar()

        LocalizarCodigo = fRetorno

    End Function

    ''' <summary>
    ''' No ORDER BY is given, so when several rows share the name the one loaded is whichever the
    ''' database returns first.
    ''' </summary>
    Public Function LocalizarNome(ByVal nEmpresa As Short, ByVal nNome As String) As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Empresa = " & CStr(nEmpresa)
        Condicao = Condicao & " AND Nome = " & PreparaTexto(nNome)

        gSQL = PreparaSQL(Condicao, "")
        fRetorno = Localizar()

        LocalizarNome = fRetorno

    End Function

    ''' <summary>
    ''' Loads the lowest code of the company in mEmpresa, so Empresa must be set before calling:
    ''' codes above the literal given to PreparaTexto, ascending, top row only.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Empresa = " & CStr(mEmpresa)
        Condicao = Condicao & " AND Codigo > " & PreparaTexto("  ")

        gSQL = PreparaSQL(Condicao, "ORDER BY Empresa ASC, Codigo ASC")
        fRetorno = Localizar()

        LocalizarPrimeiro = fRetorno

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: codes above mCodigo in ascending order give the next one, and
    ''' False after the last.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Empresa = " & CStr(mEmpresa)
        Condicao = Condicao & " AND Codigo > " & PreparaTexto(mCodigo)

        gSQL = PreparaSQL(Condicao, "ORDER BY Empresa ASC, Codigo ASC")
        fRetorno = Localizar()

        LocalizarProximo = fRetorno

    End Function

    ''' <summary>
    ''' The company comes from the parameter rather than mEmpresa, so this can run on a fresh
    ''' object; codes are taken in descending order below the literal given to PreparaTexto.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean

        Dim fRetorno As Boolean = False

        Dim Condicao As String = " WHERE Empresa = " & CStr(nEmpresa)
        Condicao = Condicao & " AND Codigo < " & PreparaTexto("ZZ")

        gSQL = PreparaSQL(Condicao, "ORDER BY Empresa DESC, Codigo DESC")
        fRetorno = Localizar()

        LocalizarUltimo = fRetorno

    End Function

    ''' <summary>
    ''' Fills a DataSet table named Combustivel from any query the caller passes, independent of the
    ''' fields; on error a message is shown and the function returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Combustivel")

            MontaDS = ds

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Copies the reader's current row into the properties in column order. iPonto marks the column
    ''' being read, so the log names the failing step, e.g. xLocal=4 for Quantidade em Estoque;
    ''' columns before it are already overwritten, and the rethrown exception is caught in
    ''' Localizar.
    ''' </summary>
    Private Sub AtribuiValor()

        Dim iPonto As Short

        Try

            iPonto = 1
            Empresa = CShort(drTabela("Empresa"))

            iPonto = 2
            Codigo = CStr(drTabela("Codigo"))

            iPonto = 3
            Nome = CStr(drTabela("Nome"))

            iPonto = 4
            QuantidadeEmEstoque = CDec(drTabela("Quantidade em Estoque"))

            iPonto = 5
            CapacidadeArmazenamento = CDec(drTabela("Capacidade de Armazenamento"))

            iPonto = 6
            PrecoMedio = CDec(drTabela("Preco Medio"))

            iPonto = 7
            Ordem = CShort(drTabela("Ordem"))

        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & CStr(iPonto))
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Inserts TOP n after the first six characters of gSQL, which PreparaSQL starts with SELECT:
    ''' for n = 1, "SELECT Empresa, ..." becomes "SELECT TOP 1 Empresa, ...". n of zero or less
    ''' leaves the query as is. The reader is left open on its first row for AtribuiValor.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean

        Dim fRetorno As Boolean = False

        Dim i As Short = CShort(Len(gSQL))
        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, i - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If drTabela.Read() Then
                fRetorno = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

        AtualizaRecordset = fRetorno

    End Function

    ''' <summary>
    ''' Runs the SELECT already stored in gSQL for one row, copies it into the properties, then
    ''' closes the reader and disposes the command whether or not a row was found; a failure inside
    ''' AtribuiValor becomes False here.
    ''' </summary>
    Private Function Localizar() As Boolean

        Dim fRetorno As Boolean = False

        If AtualizaRecordset(1) Then
            Try
                AtribuiValor()
                fRetorno = True
            Catch
                fRetorno = False
            End Try
        End If
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Cancel()
        cmd.Dispose()

        Localizar = fRetorno

    End Function

    ''' <summary>
    ''' Builds the seven-column SELECT whose column names AtribuiValor reads, followed by the WHERE
    ''' and ORDER BY texts; with an empty order the trailing space is removed by Trim.
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String

        Dim fRetorno As String = ""

        fRetorno = Trim("SELECT Empresa, Codigo, Nome, [Quantidade em Estoque], [Capacidade de Armazenamento], [Preco Medio], Ordem FROM Combustivel " & xCondicao & " " & xTipoOrdem)

        PreparaSQL = fRetorno

    End Function


End Class
