' Loads, navigates and writes rows of Tabela_Premiacao, each holding a company, a month, a base
' value and three pairs of base and commission percentages, kept in this object's fields. A lookup
' builds a WHERE and ORDER BY fragment, PreparaSQL wraps it into a SELECT held in the shared gSQL,
' and Localizar adds TOP, runs a reader and copies the first row into the fields. Incluir and
' Alterar write the current field values through the sqlNumero, sqlData and sqlValor calls, which
' extend gSQL, while Excluir deletes by key. LocalizarAnterior, LocalizarPrimeiro and
' LocalizarProximo read mEmpresa and mMesAno, so a record must be loaded or those properties set
' first. Errors are shown in a message box and the method returns False.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Public Class cPremiacao
    Private mEmpresa As Short
    Private mMesAno As Date
    ''' <summary>
    ''' Each field matches one column; the numbered pairs match the columns with the same suffix in
    ''' every SQL statement below.
    ''' </summary>
    Private mValorBase, mPercentualBase1, mPercentualComissao1 As Decimal
    Private mPercentualBase2, mPercentualComissao2 As Decimal
    Private mPercentualBase3, mPercentualComissao3 As Decimal
    ''' <summary>
    ''' The adapter, reader and command are shared between methods; each method creates a new
    ''' command and disposes it before returning.
    ''' </summary>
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

    Public Property MesAno() As Date
        Get
            MesAno = mMesAno
        End Get
        Set(ByVal Value As Date)
            mMesAno = Value
        End Set
    End Property

    Public Property ValorBase() As Decimal
        Get
            ValorBase = mValorBase
        End Get
        Set(ByVal Value As Decimal)
            mValorBase = Value
        End Set
    End Property

    Public Property PercentualBase1() As Decimal
        Get
            PercentualBase1 = mPercentualBase1
        End Get
        Set(ByVal Value As Decimal)
            mPercentualBase1 = Value
        End Set
    End Property

    Public Property PercentualComissao1() As Decimal
        Get
            PercentualComissao1 = mPercentualComissao1
        End Get
        Set(ByVal Value As Decimal)
            mPercentualComissao1 = Value
        End Set
    End Property

    Public Property PercentualBase2() As Decimal
        Get
            PercentualBase2 = mPercentualBase2
        End Get
        Set(ByVal Value As Decimal)
            mPercentualBase2 = Value
        End Set
    End Property

    Public Property PercentualComissao2() As Decimal
        Get
            PercentualComissao2 = mPercentualComissao2
        End Get
        Set(ByVal Value As Decimal)
            mPercentualComissao2 = Value
        End Set
    End Property

    Public Property PercentualBase3() As Decimal
        Get
            PercentualBase3 = mPercentualBase3
        End Get
        Set(ByVal Value As Decimal)
            mPercentualBase3 = Value
        End Set
    End Property

    Public Property PercentualComissao3() As Decimal
        Get
            PercentualComissao3 = mPercentualComissao3
        End Get
        Set(ByVal Value As Decimal)
            mPercentualComissao3 = Value
        End Set
    End Property
    ''' <summary>
    ''' Exact key lookup. On success the fields take the row's values; on failure they keep whatever
    ''' they held before.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal nEmpresa As Short, ByVal nMesAno As Date) As Boolean
        Dim xSQL As String
        LocalizarCodigo = False
        xSQL = " WHERE Empresa = " & CStr(nEmpresa)
        xSQL = xSQL & " AND [Mes Ano] = " & PreparaData(nMesAno)
        gSQL = PreparaSQL(xSQL, "")
        ' Passing 1 makes AtualizaRecordset add TOP 1, so at most one row is read.
        LocalizarCodigo = Localizar(1)
    End Function

    ''' <summary>
    ''' Strictly earlier months, newest first, so TOP 1 gives the nearest earlier month: with
    ''' January, February and March stored and March current, February is loaded.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        Dim xSQL As String
        LocalizarAnterior = False
        xSQL = " WHERE Empresa = " & CStr(mEmpresa)
        xSQL = xSQL & " AND [Mes Ano] < " & PreparaData(mMesAno)
        gSQL = PreparaSQL(xSQL, "ORDER BY [Mes Ano] DESC")
        LocalizarAnterior = Localizar(1)
    End Function

    ''' <summary>
    ''' Ignores mMesAno and returns the company's oldest month.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        Dim xSQL As String
        LocalizarPrimeiro = False
        xSQL = " WHERE Empresa = " & CStr(mEmpresa)
        gSQL = PreparaSQL(xSQL, "ORDER BY [Mes Ano] ASC")
        LocalizarPrimeiro = Localizar(1)
    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: strictly later months, oldest first, so the nearest later month
    ''' is loaded.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        Dim xSQL As String
        LocalizarProximo = False
        xSQL = " WHERE Empresa = " & CStr(mEmpresa)
        xSQL = xSQL & " AND [Mes Ano] > " & PreparaData(mMesAno)
        gSQL = PreparaSQL(xSQL, "ORDER BY [Mes Ano] ASC")
        LocalizarProximo = Localizar(1)
    End Function

    ''' <summary>
    ''' Unlike the other navigation methods, it takes the company as a parameter instead of reading
    ''' mEmpresa.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean
        Dim xSQL As String
        LocalizarUltimo = False
        xSQL = " WHERE Empresa = " & CStr(nEmpresa)
        gSQL = PreparaSQL(xSQL, "ORDER BY [Mes Ano] DESC")
        LocalizarUltimo = Localizar(1)
    End Function

    Public Function Incluir() As Boolean
        Incluir = False
        Try
            ' The column list and the nine value calls that follow must stay in the same order,
            ' because values are matched to columns by position.
            gSQL = "INSERT INTO Tabela_Premiacao ( Empresa, [Mes Ano], [Valor Base], [Percentual Base 1], [Percentual Comissao 1], "
            gSQL = gSQL & "[Percentual Base 2], [Percentual Comissao 2], [Percentual Base 3], [Percentual Comissao 3] ) VALUES ( "
            ' In mode 1 each call gets the value and then the text that follows it; the last call
            ' closes the VALUES parenthesis.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mMesAno), ", ")
            sqlValor(1, CStr(mValorBase), ", ")
            sqlValor(1, CStr(mPercentualBase1), ", ")
            sqlValor(1, CStr(mPercentualComissao1), ", ")
            sqlValor(1, CStr(mPercentualBase2), ", ")
            sqlValor(1, CStr(mPercentualComissao2), ", ")
            sqlValor(1, CStr(mPercentualBase3), ", ")
            sqlValor(1, CStr(mPercentualComissao3), " )")
            cmd = New OleDbCommand(gSQL, gConn)
            ' True only when the insert affected at least one row.
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch e As Exception
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The parameters find the existing row, while the fields supply every new value, including
    ''' Empresa and Mes Ano, so this call can also move a row to a new key.
    ''' </summary>
    Public Function Alterar(ByVal nEmpresa As Short, ByVal nMesAno As Date) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE Tabela_Premiacao SET "
            ' In mode 2 each call gets the column text before the value and then the value; every
            ' column after the first starts with a comma.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlData(2, ", [Mes Ano] = ", CStr(mMesAno))
            sqlValor(2, ", [Valor Base] = ", CStr(mValorBase))
            sqlValor(2, ", [Percentual Base 1] = ", CStr(mPercentualBase1))
            sqlValor(2, ", [Percentual Comissao 1] = ", CStr(mPercentualComissao1))
            sqlValor(2, ", [Percentual Base 2] = ", CStr(mPercentualBase2))
            sqlValor(2, ", [Percentual Comissao 2] = ", CStr(mPercentualComissao2))
            sqlValor(2, ", [Percentual Base 3] = ", CStr(mPercentualBase3))
            sqlValor(2, ", [Percentual Comissao 3] = ", CStr(mPercentualComissao3))
            gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
            gSQL = gSQL & " AND [Mes Ano] = " & PreparaData(nMesAno)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch e As Exception
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the given key only; the object's fields are neither read nor changed.
    ''' </summary>
    Public Function Excluir(ByVal nEmpresa As Short, ByVal nMesAno As Date) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Tabela_Premiacao"
            gSQL = gSQL & " WHERE Empresa = " & CStr(nEmpresa)
            gSQL = gSQL & " AND [Mes Ano] = " & PreparaData(nMesAno)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch e As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Fills a DataSet from any query, under the table name Tabela_Premiacao. If the fill fails,
    ''' the return value is never assigned, so the function returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim dsTabela As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "Tabela_Premiacao")
            MontaDS = dsTabela
        Catch e As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Trim removes the trailing space left when the ordering is empty, as in LocalizarCodigo, so
    ''' the text ends with the condition.
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        PreparaSQL = Trim("SELECT Empresa, [Mes Ano], [Valor Base], [Percentual Base 1], [Percentual Comissao 1]," _
            & " [Percentual Base 2], [Percentual Comissao 2], [Percentual Base 3], [Percentual Comissao 3]" _
            & " FROM Tabela_Premiacao " _
            & xCondicao & " " _
            & xTipoOrdem)
    End Function

    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        AtualizaRecordset = False
        Dim xTamanho As Short
        xTamanho = Len(gSQL)
        If xQtdRegistro > 0 Then
            ' Inserts TOP after the first six characters, which is the word SELECT written by
            ' PreparaSQL: "SELECT Empresa, ..." with 1 becomes "SELECT TOP 1 Empresa, ...". Any
            ' text in gSQL that does not start with SELECT would be split in the wrong place.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, xTamanho - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            ' The reader is left open and positioned on the first row so AtribuiValor can read it;
            ' Localizar closes it afterwards.
            drTabela = cmd.ExecuteReader()
            If drTabela.Read Then
                AtualizaRecordset = True
            End If
        Catch e As Exception
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Option Strict Off lets each Object column convert implicitly to the property's type. Only
    ''' valid after Read has returned True.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela("Empresa")
        MesAno = drTabela("Mes Ano")
        ValorBase = drTabela("Valor Base")
        PercentualBase1 = drTabela("Percentual Base 1")
        PercentualComissao1 = drTabela("Percentual Comissao 1")
        PercentualBase2 = drTabela("Percentual Base 2")
        PercentualComissao2 = drTabela("Percentual Comissao 2")
        PercentualBase3 = drTabela("Percentual Base 3")
        PercentualComissao3 = drTabela("Percentual Comissao 3")
    End Sub

    ''' <summary>
    ''' The steps run in this order: query and read, copy into the fields, then close the reader and
    ''' dispose the command. The close step runs whether or not a row was found.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short) As Boolean
        Localizar = False
        If AtualizaRecordset(xQtdRegistro) Then
            Localizar = True
            AtribuiValor()
        End If
        ' The reader is closed here so the next command on the shared connection does not start
        ' while this reader is still open.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

End Class
