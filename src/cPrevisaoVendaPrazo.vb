' Reads and writes rows of the Previsao_Venda_Prazo table. Each row holds, per company, fuel type,
' date and time, a forecast, a percentage used as the daily credit-sale average, total sales, the
' credit quantity granted and a remaining balance. Every lookup builds its SELECT into the shared
' gSQL through PreparaSQL and runs it through Localizar and AtualizaRecordset, which leave an open
' reader in drTabela and a command in cmd. AtribuiValor then copies the current row into the
' properties, and the public method closes drTabela and disposes cmd before returning.
' GravaVendaPrazoDia combines the previous row's percentage and balance with the day's running
' total to decide how much credit sale to record, then writes it with Incluir.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Public Class cPrevisaoVendaPrazo

    ''' <summary>
    ''' These fields back the properties and together describe one table row; AtribuiValor fills
    ''' them from the reader, and GravaVendaPrazoDia sets them directly before Incluir writes them.
    ''' </summary>
    Private mEmpresa As Short
    Private mData As Date
    Private mTipoCombustivel As String
    Private mPrevisaoVendaPrazo As Decimal
    Private mMediaVendaDiariaPrazo As Decimal
    Private mTotalVenda As Decimal
    Private mQuantidadeVendaPrazo As Decimal
    Private mSaldo As Decimal
    ''' <summary>
    ''' Only the time of day matters here; with Data and TipoCombustivel it identifies the current
    ''' row for LocalizarAnterior and LocalizarProximo, which compare all three.
    ''' </summary>
    Private mHora As Date

    ''' <summary>
    ''' Used only by MontaDS.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' The reader and command are shared by every query method; AtualizaRecordset replaces them on
    ''' each call, so each public method closes and disposes them before returning.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    Private cmd As OleDb.OleDbCommand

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
    Public Property TipoCombustivel() As String
        Get
            TipoCombustivel = mTipoCombustivel
        End Get
        Set(ByVal Value As String)
            mTipoCombustivel = Value
        End Set
    End Property
    Public Property PrevisaoVendaPrazo() As Decimal
        Get
            PrevisaoVendaPrazo = mPrevisaoVendaPrazo
        End Get
        Set(ByVal Value As Decimal)
            mPrevisaoVendaPrazo = Value
        End Set
    End Property
    Public Property MediaVendaDiariaPrazo() As Decimal
        Get
            MediaVendaDiariaPrazo = mMediaVendaDiariaPrazo
        End Get
        Set(ByVal Value As Decimal)
            mMediaVendaDiariaPrazo = Value
        End Set
    End Property
    Public Property TotalVenda() As Decimal
        Get
            TotalVenda = mTotalVenda
        End Get
        Set(ByVal Value As Decimal)
            mTotalVenda = Value
        End Set
    End Property
    Public Property QuantidadeVendaPrazo() As Decimal
        Get
            QuantidadeVendaPrazo = mQuantidadeVendaPrazo
        End Get
        Set(ByVal Value As Decimal)
            mQuantidadeVendaPrazo = Value
        End Set
    End Property
    Public Property Saldo() As Decimal
        Get
            Saldo = mSaldo
        End Get
        Set(ByVal Value As Decimal)
            mSaldo = Value
        End Set
    End Property
    Public Property Hora() As Date
        Get
            Hora = mHora
        End Get
        Set(ByVal Value As Date)
            mHora = Value
        End Set
    End Property

    'PREVISAO DE VENDA A PRAZO
    Public Function LocalizarCodigo(ByVal nEmpresa As Short, ByVal nTipoCombustivel As String, ByVal nData As Date) As Boolean

        Dim xCondicao As String
        Dim achou As Boolean

        achou = False

        ' The filter matches one whole day, and Hora is not part of it; with no ORDER BY, when a
        ' day holds several rows the TOP 1 row is whichever the database yields first.
        xCondicao = " WHERE Empresa = " & CInt(nEmpresa)
        xCondicao = xCondicao & " AND [Tipo de Combustivel] = " & PreparaTexto(nTipoCombustivel)
        xCondicao = xCondicao & " AND Data = " & PreparaData(nData)

        gSQL = PreparaSQL(xCondicao, "")

        If Localizar(1, True) Then
            achou = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        LocalizarCodigo = achou
    End Function
    ''' <summary>
    ''' Steps back one row in the order Data, Tipo de Combustivel, Hora from the row held in the
    ''' properties. All of the company's rows up to mData are read newest first, the scan looks for
    ''' the current row, and the row read right after it becomes current.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim xCondicao As String
        Dim xTipoOrdem As String
        Dim achou As Boolean
        Dim encontrou As Boolean

        achou = False
        encontrou = False

        xCondicao = " WHERE Empresa = " & CInt(mEmpresa)
        xCondicao = xCondicao & " AND Data <= " & PreparaData(mData)

        ' This sort is the exact reverse of LocalizarProximo's, so both walk the same sequence.
        ' Example: with rows (Mon, A, 08:00), (Mon, B, 07:00), (Tue, A, 09:00) and the current row
        ' (Tue, A, 09:00), the scan reads it first and then (Mon, B, 07:00), which is loaded.
        xTipoOrdem = "ORDER BY Data DESC, [Tipo de Combustivel] DESC, Hora DESC"

        gSQL = PreparaSQL(xCondicao, xTipoOrdem)

        ' If the current row is the last one, this returns False and leaves the properties
        ' unchanged.
        If Localizar(0, False) Then
            Do While drTabela.Read
                If Not encontrou Then
                    ' Empresa is not compared because the WHERE clause already limits the rows to
                    ' mEmpresa.
                    If drTabela("Data") = mData And drTabela("Tipo de Combustivel") = mTipoCombustivel And drTabela("Hora") = mHora Then
                        encontrou = True
                    End If
                Else
                    achou = True
                    Exit Do
                End If
            Loop
        End If

        If achou Then
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        LocalizarAnterior = achou
    End Function
    ''' <summary>
    ''' Moves to the company's earliest row in navigation order; the properties change only when
    ''' such a row exists.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim xCondicao As String
        Dim achou As Boolean

        achou = False

        xCondicao = " WHERE Empresa = " & CInt(mEmpresa)

        gSQL = PreparaSQL(xCondicao, "ORDER BY Data ASC, [Tipo de Combustivel] ASC, Hora ASC")

        If Localizar(1, True) Then
            achou = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        LocalizarPrimeiro = achou
    End Function
    ''' <summary>
    ''' Mirrors LocalizarAnterior. It reads rows from mData onward in ascending order, finds the
    ''' current row and loads the one read after it. It returns False and leaves the properties
    ''' unchanged when the current row is the last one or is not found.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim xCondicao As String
        Dim xTipoOrdem As String
        Dim achou As Boolean
        Dim encontrou As Boolean

        achou = False
        encontrou = False

        xCondicao = " WHERE Empresa = " & CInt(mEmpresa)
        xCondicao = xCondicao & " AND Data >= " & PreparaData(mData)

        xTipoOrdem = "ORDER BY Data ASC, [Tipo de Combustivel] ASC, Hora ASC"

        gSQL = PreparaSQL(xCondicao, xTipoOrdem)

        If Localizar(0, False) Then
            Do While drTabela.Read
                If Not encontrou Then
                    If drTabela("Data") = mData And drTabela("Tipo de Combustivel") = mTipoCombustivel And drTabela("Hora") = mHora Then
                        encontrou = True
                    End If
                Else
                    achou = True
                    Exit Do
                End If
            Loop
        End If

        If achou Then
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        LocalizarProximo = achou
    End Function
    ''' <summary>
    ''' Takes the company as an argument instead of using mEmpresa, so navigation can start on a
    ''' fresh object; the DESC sort with TOP 1 yields the newest row.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal nEmpresa As Short) As Boolean

        Dim xCondicao As String
        Dim achou As Boolean

        achou = False

        xCondicao = " WHERE Empresa = " & CInt(nEmpresa)

        gSQL = PreparaSQL(xCondicao, "ORDER BY Data DESC, [Tipo de Combustivel] DESC, Hora DESC")

        If Localizar(1, True) Then
            achou = True
            AtribuiValor()
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        LocalizarUltimo = achou
    End Function
    ''' <summary>
    ''' Inserts the properties as one new row and returns True when the database reports at least
    ''' one affected row; an error is shown in a message box and becomes False instead of being
    ''' raised.
    ''' </summary>
    Public Function Incluir() As Boolean

        Dim funcionou As Boolean
        funcionou = False

        Try

            gSQL = "INSERT INTO Previsao_Venda_Prazo ( Empresa, Data, [Tipo de Combustivel], [Previsao de Venda a Prazo], [Media de Venda Diaria a Prazo], "
            gSQL = gSQL & "[Total da Venda], [Quantidade de Venda a Prazo], Saldo, Hora ) VALUES ( "

            ' The value helpers are called in the order of the column list above, each given the
            ' text that follows its value; the last one closes the VALUES list with " )".
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlValor(1, CStr(mPrevisaoVendaPrazo), ", ")
            sqlValor(1, CStr(mMediaVendaDiariaPrazo), ", ")
            sqlValor(1, CStr(mTotalVenda), ", ")
            sqlValor(1, CStr(mQuantidadeVendaPrazo), ", ")
            sqlValor(1, CStr(mSaldo), ", ")
            sqlHora(1, CStr(mHora), " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                funcionou = True
            End If

        Catch ex As Exception

            MessageBox.Show(Err.Description, "Erro: " & "Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            cmd.Dispose()

        End Try

        Incluir = funcionou
    End Function
    ''' <summary>
    ''' Removes every row for that company, fuel type and day, whatever its Hora. It returns False
    ''' both when nothing matched and when an error occurred.
    ''' </summary>
    Public Function ExcluiRegistros(ByVal nEmpresa As Short, ByVal nTipoCombustivel As String, ByVal nData As Date) As Boolean

        Dim funcionou As Boolean
        funcionou = False

        Try

            gSQL = "DELETE FROM Previsao_Venda_Prazo"
            gSQL = gSQL & " WHERE Empresa = " & CInt(nEmpresa)
            gSQL = gSQL & " AND [Tipo de Combustivel] = " & PreparaTexto(nTipoCombustivel)
            gSQL = gSQL & " AND Data = " & PreparaData(nData)

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                funcionou = True
            End If

        Catch ex As Exception

            MessageBox.Show(Err.Description, "Erro: " & "ExcluiRegistros", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            cmd.Dispose()

        End Try

        ExcluiRegistros = funcionou
    End Function
    ''' <summary>
    ''' Records one credit sale for the day and returns the quantity granted, or 0 when nothing is
    ''' written.
    ''' </summary>
    Public Function GravaVendaPrazoDia(ByVal nEmpresa As Short, ByVal nTipoCombustivel As String, ByVal nData As Date, ByVal nQtdParaVendaPrazo As Decimal, ByVal nQtdVendaCombustivel As Decimal) As Decimal

        Dim xCondicao As String
        Dim MediaVendaDiariaPrazoAnterior As Decimal
        Dim MediaVendaDiariaPrazo As Decimal
        Dim VendaAPrazoDoDia As Decimal
        Dim SaldoAnterior As Decimal
        Dim TotalVendido As Decimal

        GravaVendaPrazoDia = 0
        TotalVendido = 0
        MediaVendaDiariaPrazoAnterior = 0
        SaldoAnterior = 0

        xCondicao = " WHERE Empresa = " & CInt(nEmpresa)
        xCondicao = xCondicao & " AND [Tipo de Combustivel] = " & PreparaTexto(nTipoCombustivel)
        xCondicao = xCondicao & " AND Data <= " & PreparaData(nData)

        ' TOP 1 with Data DESC, Hora DESC picks the latest row for this fuel on or before nData;
        ' its percentage and balance are the starting point.
        gSQL = PreparaSQL(xCondicao, "ORDER BY Data DESC, Hora DESC")

        If Localizar(1, True) Then
            MediaVendaDiariaPrazoAnterior = drTabela("Media de Venda Diaria a Prazo")
            MediaVendaDiariaPrazo = drTabela("Media de Venda Diaria a Prazo")
            SaldoAnterior = drTabela("Saldo")
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        ' No earlier row, a zero percentage or a zero balance all end here: 0 is returned and the
        ' properties are left untouched.
        If MediaVendaDiariaPrazoAnterior = 0 Or SaldoAnterior = 0 Then

            Exit Function

        Else

            gSQL = ""
            gSQL = gSQL & "SELECT SUM([Quantidade de Venda a Prazo]) AS Total"
            gSQL = gSQL & "  FROM Previsao_Venda_Prazo"
            gSQL = gSQL & " WHERE Empresa = " & CInt(nEmpresa)
            gSQL = gSQL & "   AND [Tipo de Combustivel] = " & PreparaTexto(nTipoCombustivel)
            gSQL = gSQL & "   AND Data = " & PreparaData(nData)

            ' SUM returns one row even when the day has no entries; its value is then DBNull,
            ' which is taken as 0.
            If Localizar(1, True) Then
                If IsDBNull(drTabela("Total")) Then
                    TotalVendido = 0
                Else
                    TotalVendido = drTabela("Total")
                End If

            Else
                drTabela.Close()
                cmd.Dispose()
                Exit Function
            End If

            drTabela.Close()
            cmd.Dispose()

            ' From here the properties describe the new row. They stay changed even when no insert
            ' follows because the day's allowance is already used up.
            mEmpresa = nEmpresa
            mData = nData
            mTipoCombustivel = nTipoCombustivel
            mPrevisaoVendaPrazo = 0
            mMediaVendaDiariaPrazo = MediaVendaDiariaPrazoAnterior
            mTotalVenda = nQtdVendaCombustivel
            mQuantidadeVendaPrazo = 0
            mSaldo = SaldoAnterior
            ' Hora is the current time of day, passed through a formatted string so fractions of a
            ' second are dropped before the implicit conversion back to Date.
            mHora = VB6.Format(TimeOfDay, "hh:mm:ss")

            ' The percentage applied to the day's fuel sales gives the day's credit allowance,
            ' less what was already granted. Example: 1000 sold at 20 gives 200, and with 150
            ' already recorded, 50 remains.
            VendaAPrazoDoDia = ((nQtdVendaCombustivel * MediaVendaDiariaPrazoAnterior) / 100) - TotalVendido

            If VendaAPrazoDoDia > 0 Then

                ' The request is capped by the remaining allowance: a request for 80 against 50
                ' grants 50, while a request for 30 grants 30.
                If (VendaAPrazoDoDia - nQtdParaVendaPrazo) >= 0 Then
                    mQuantidadeVendaPrazo = nQtdParaVendaPrazo
                Else
                    mQuantidadeVendaPrazo = VendaAPrazoDoDia
                End If

                ' A second cap comes from the balance. With Saldo 30, the 50 above becomes 30, and
                ' the new row's Saldo becomes 0 once the quantity is subtracted.
                If mSaldo < mQuantidadeVendaPrazo Then
                    mQuantidadeVendaPrazo = mSaldo
                End If

                ' The return value is set before the insert and set back to 0 when Incluir
                ' fails.
                GravaVendaPrazoDia = mQuantidadeVendaPrazo
                mSaldo = mSaldo - mQuantidadeVendaPrazo

                If Not Incluir() Then
                    GravaVendaPrazoDia = 0
                End If

            End If

        End If

    End Function
    ''' <summary>
    ''' Returns the percentage from the latest row for that company and fuel that lies before the
    ''' given date and time, or 0 when there is none.
    ''' </summary>
    Public Function MediaAnterior(ByVal nEmpresa As Short, ByVal nTipoCombustivel As String, ByVal nData As Date, ByVal nHora As Date) As Decimal

        Dim xCondicao As String
        Dim TipoOrdem As String

        MediaAnterior = 0

        xCondicao = " WHERE Empresa = " & CInt(nEmpresa)
        xCondicao = xCondicao & " AND [Tipo de Combustivel] = " & PreparaTexto(nTipoCombustivel)
        xCondicao = xCondicao & " AND Data <= " & PreparaData(nData)

        TipoOrdem = "ORDER BY Data DESC, Hora DESC"

        gSQL = PreparaSQL(xCondicao, TipoOrdem)

        ' Localizar(0, False) runs the query without TOP and without reading, so the loop starts
        ' at the first row. Example: for today at 10:00, with rows today 11:00 and today 09:00,
        ' the 11:00 row is skipped and the 09:00 row supplies the value.
        If Localizar(0, False) Then
            Do While drTabela.Read
                ' The first row earlier than the given moment is taken: either an earlier date, or
                ' the same date at an earlier time. If none turns up, the result stays 0.
                If Not drTabela("Data") = nData Or drTabela("Hora") < nHora Then
                    MediaAnterior = drTabela("Media de Venda Diaria a Prazo")
                    Exit Do
                End If
            Loop
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function
    ''' <summary>
    ''' Balance counterpart of MediaAnterior: it returns the Saldo of the latest row before the
    ''' given moment, using the same descending scan.
    ''' </summary>
    Public Function SaldoAnterior(ByVal nEmpresa As Short, ByVal nTipoCombustivel As String, ByVal nData As Date, ByVal nHora As Date) As Decimal

        Dim xCondicao As String
        Dim TipoOrdem As String

        SaldoAnterior = 0

        xCondicao = " WHERE Empresa = " & CInt(nEmpresa)
        xCondicao = xCondicao & " AND [Tipo de Combustivel] = " & PreparaTexto(nTipoCombustivel)
        xCondicao = xCondicao & " AND Data <= " & PreparaData(nData)

        TipoOrdem = "ORDER BY Data DESC, Hora DESC"

        gSQL = PreparaSQL(xCondicao, TipoOrdem)

        If Localizar(0, False) Then
            Do While drTabela.Read
                ' Same rule as in MediaAnterior: the first row strictly before the given date and
                ' time. The result is 0 when none is found.
                If Not drTabela("Data") = nData Or drTabela("Hora") < nHora Then
                    SaldoAnterior = drTabela("Saldo")
                    Exit Do
                End If
            Loop
        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function
    ''' <summary>
    ''' Sums the credit quantities granted to that company and fuel on one day, across all times. A
    ''' day without rows makes SUM return DBNull, which comes back as 0. GravaVendaPrazoDia runs the
    ''' same query for its running total.
    ''' </summary>
    Public Function TotalVendaPrazoDia(ByVal nEmpresa As Short, ByVal nTipoCombustivel As String, ByVal nData As Date) As Decimal

        TotalVendaPrazoDia = 0


        gSQL = ""
        gSQL = gSQL & "SELECT SUM([Quantidade de Venda a Prazo]) AS Total"
        gSQL = gSQL & "  FROM Previsao_Venda_Prazo"
        gSQL = gSQL & " WHERE Empresa = " & CInt(nEmpresa)
        gSQL = gSQL & "   AND [Tipo de Combustivel] = " & PreparaTexto(nTipoCombustivel)
        gSQL = gSQL & "   AND Data = " & PreparaData(nData)

        If Localizar(1, True) Then
            If IsDBNull(drTabela("Total")) Then
                TotalVendaPrazoDia = 0
            Else
                TotalVendaPrazoDia = drTabela("Total")
            End If

        End If

        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Runs any SELECT the caller passes into a new DataSet, under the table name
    ''' Previsao_Venda_Prazo. On error the message is shown and the function returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim dsTabela As New DataSet

        Try

            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTabela, "Previsao_Venda_Prazo")
            MontaDS = dsTabela

        Catch ex As Exception

            MessageBox.Show(Err.Description, "Erro: " & "MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

        End Try

    End Function
    ''' <summary>
    ''' Builds the full-column SELECT used by every lookup; Trim removes the trailing space left
    ''' when no ORDER BY is given. AtribuiValor reads these same column names, so the two lists have
    ''' to change together.
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, Data, [Tipo de Combustivel], [Previsao de Venda a Prazo], [Media de Venda Diaria a Prazo], [Total da Venda], [Quantidade de Venda a Prazo], Saldo, Hora FROM Previsao_Venda_Prazo " & xCondicao & " " & xTipoOrdem)

    End Function
    ''' <summary>
    ''' Runs gSQL and leaves the reader open in drTabela for the caller. A positive xQtdRegistro
    ''' inserts TOP n after the first six characters, which must therefore be SELECT: "SELECT
    ''' Empresa, ..." becomes "SELECT TOP 1 Empresa, ...", and gSQL itself is rewritten.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        Dim funcionou As Boolean
        Dim xTamanho As Short

        funcionou = False
        xTamanho = Len(gSQL)

        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CInt(xQtdRegistro) & Mid(gSQL, 7, xTamanho - 6)
        End If

        Try

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            ' With xLeRegistro set, the first row is read here and success means a row exists.
            ' Without it, the cursor stays before the first row, success only means the query ran,
            ' and the caller's loop does the reading.
            If xLeRegistro Then
                If drTabela.Read Then
                    funcionou = True
                End If
            Else
                funcionou = True
            End If
        Catch ex As Exception

            MessageBox.Show(Err.Description, "Erro: " & "AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        AtualizaRecordset = funcionou

    End Function
    ''' <summary>
    ''' Copies the current reader row into the properties; only Hora is checked for DBNull, and a
    ''' missing time becomes midnight.
    ''' </summary>
    Private Sub AtribuiValor()
        With Me
            .Empresa = drTabela("Empresa")
            .Data = drTabela("Data")
            .TipoCombustivel = drTabela("Tipo de Combustivel")
            .PrevisaoVendaPrazo = drTabela("Previsao de Venda a Prazo")
            .MediaVendaDiariaPrazo = drTabela("Media de Venda Diaria a Prazo")
            .TotalVenda = drTabela("Total da Venda")
            .QuantidadeVendaPrazo = drTabela("Quantidade de Venda a Prazo")
            .Saldo = drTabela("Saldo")
            If IsDBNull(drTabela("Hora")) Then
                .Hora = "00:00:00"
            Else
                .Hora = drTabela("Hora")
            End If
        End With
    End Sub
    ''' <summary>
    ''' Passes its arguments straight to AtualizaRecordset and returns the same result.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        Dim achou As Boolean

        achou = False

        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
            achou = True
        End If

        Localizar = achou

    End Function
End Class
