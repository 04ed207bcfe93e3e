' Reads and writes fuel-measurement rows in a table whose name is set through NomeTabela, one row
' per company, date and tank number. Each public method builds its SQL text in the shared gSQL
' string and runs it on the shared gConn connection. The private fields carry a row's values into
' Incluir and Alterar, and they receive the row found by the lookup methods. Those lookups build a
' SELECT with PreparaSQL, then hand it to Localizar, which adds TOP, runs it and copies the first
' row into the properties through AtribuiValor. NomeTabela must be set before any call, since
' every statement names that table.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cMedicaoCombustivel

    ' Campos da Tabela
    Private mNomeTabela As String
    Private mEmpresa As Short
    Private mData As Date
    Private mNumeroTanque As Short
    Private mTipoCombustivel As String
    Private mQuantidade As Decimal
    Private mObservacao1 As String
    Private mObservacao2 As String
    Private mObservacao3 As String
    Private mDescontoDiaAnterior As Decimal
    Private mMedidaRegua As Decimal

    ''' <summary>
    ''' daTabela is used only by MontaDS. drTabela and cmd are shared by Localizar and
    ''' TotalCombustivel, which keeps the reader open across the two.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Public Property NomeTabela() As String
        Get
            NomeTabela = mNomeTabela
        End Get
        Set(ByVal value As String)
            mNomeTabela = value
        End Set
    End Property

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal value As Short)
            mEmpresa = value
        End Set
    End Property

    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal value As Date)
            mData = value
        End Set
    End Property

    Public Property NumeroTanque() As Short
        Get
            NumeroTanque = mNumeroTanque
        End Get
        Set(ByVal value As Short)
            mNumeroTanque = value
        End Set
    End Property

    Public Property TipoCombustivel() As String
        Get
            TipoCombustivel = mTipoCombustivel
        End Get
        Set(ByVal value As String)
            mTipoCombustivel = value
        End Set
    End Property

    Public Property Quantidade() As Decimal
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal value As Decimal)
            mQuantidade = value
        End Set
    End Property

    Public Property Observacao1() As String
        Get
            Observacao1 = mObservacao1
        End Get
        Set(ByVal value As String)
            mObservacao1 = value
        End Set
    End Property

    Public Property Observacao2() As String
        Get
            Observacao2 = mObservacao2
        End Get
        Set(ByVal value As String)
            mObservacao2 = value
        End Set
    End Property

    Public Property Observacao3() As String
        Get
            Observacao3 = mObservacao3
        End Get
        Set(ByVal value As String)
            mObservacao3 = value
        End Set
    End Property

    Public Property DescontoDiaAnterior() As Decimal
        Get
            DescontoDiaAnterior = mDescontoDiaAnterior
        End Get
        Set(ByVal value As Decimal)
            mDescontoDiaAnterior = value
        End Set
    End Property

    Public Property MedidaRegua() As Decimal
        Get
            MedidaRegua = mMedidaRegua
        End Get
        Set(ByVal value As Decimal)
            mMedidaRegua = value
        End Set
    End Property

    ''' <summary>
    ''' Updates the row keyed by the parameters to the values now held in the properties, so the key
    ''' columns themselves can change. The SET list writes Empresa, Data and the tank number from
    ''' the fields, while the WHERE uses pEmpresa, pData and pNumeroTanque. Returns True only when
    ''' at least one row was affected. No match gives False, and so does any exception, after an
    ''' error box.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroTanque As Short) As Boolean

        Alterar = False

        Try
            gSQL = "UPDATE " & mNomeTabela & " SET "
            ' Each helper gets mode 2 with the column text first and the value second. Every
            ' column after the first carries its own leading comma, so whichever column comes
            ' first must be the one whose prefix has no comma.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlNumero(2, ", [Numero do Tanque] = ", mNumeroTanque)
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlValor(2, ", Quantidade = ", mQuantidade)
            sqlTexto(2, ", [Observacao 1] = ", mObservacao1)
            sqlTexto(2, ", [Observacao 2] = ", mObservacao2)
            sqlTexto(2, ", [Observacao 3] = ", mObservacao3)
            sqlValor(2, ", [Desconto Dia Anterior] = ", mDescontoDiaAnterior)
            sqlValor(2, ", [Medida da Regua] = ", mMedidaRegua)
            ' The WHERE matches the old key passed in, not the fields, which is what lets a key
            ' change go through.
            gSQL = gSQL & " WHERE Empresa = " & (pEmpresa)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Numero do Tanque] = " & (pNumeroTanque)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then Alterar = True

        Catch xError As Exception
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the one tank reading for the given company, date and tank. Returns True when a row
    ''' was removed, and False when none matched or the command failed.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroTanque As Short) As Boolean

        Excluir = False

        Try
            gSQL = "DELETE FROM " & mNomeTabela
            gSQL = gSQL & " WHERE Empresa = " & (pEmpresa)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Numero do Tanque] = " & (pNumeroTanque)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then Excluir = True

        Catch xError As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes every tank's reading for a company and date at once. It also returns False when
    ''' there was nothing to delete, so False alone does not mean an error.
    ''' </summary>
    Public Function ExcluirRegistros(ByVal pEmpresa As Short, ByVal pData As Date) As Boolean

        ExcluirRegistros = False

        Try
            gSQL = "DELETE FROM " & mNomeTabela
            gSQL = gSQL & " WHERE Empresa = " & (pEmpresa)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then ExcluirRegistros = True

        Catch xError As Exception
            MessageBox.Show(Err.Description, "Erro: ExcluirRegistros", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Inserts into the table NomeTabela names. The values must follow the column
    ''' order above, and the last one closes the list with " )".
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try
            gSQL = "INSERT INTO " & mNomeTabela & " ( Empresa, Data, [Numero do Tanque], [Tipo de Combustivel], Quantidade, "
            gSQL = gSQL & "[Observacao 1], [Observacao 2], [Observacao 3], [Desconto Dia Anterior], [Medida da Regua] ) VALUES ( "
            ' Mode 1 takes the value first and the separator after, the reverse of Alterar's mode
            ' 2 calls.
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlNumero(1, mNumeroTanque, ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlValor(1, mQuantidade, ", ")
            sqlTexto(1, mObservacao1, ", ")
            sqlTexto(1, mObservacao2, ", ")
            sqlTexto(1, mObservacao3, ", ")
            sqlValor(1, mDescontoDiaAnterior, ", ")
            sqlValor(1, mMedidaRegua, " )")

            cmd = New OleDbCommand(gSQL, gConn)

            ' Returns True when the insert affected a row. Any exception shows a fixed message
            ' instead of the error text and leaves the result False.
            If cmd.ExecuteNonQuery > 0 Then Incluir = True

        Catch xError As Exception
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Finds the row just before pData for the company: dates strictly earlier, sorted descending,
    ''' top 1. With readings on the 3rd for tanks 1 and 2 and pData the 5th, it loads the 3rd's tank
    ''' 2. Other tanks on pData's own date are never reached, so this steps by date.
    ''' </summary>
    Public Function LocalizarAnterior(ByVal pEmpresa As Short, ByVal pData As Date) As Boolean

        LocalizarAnterior = False

        Dim xCondicao As String
        Dim xOrdem As String

        xCondicao = " WHERE Empresa = " & (pEmpresa)
        xCondicao = xCondicao & " AND Data < " & PreparaData(pData)
        xOrdem = "ORDER BY Empresa DESC, Data DESC, [Numero do Tanque] DESC"

        gSQL = PreparaSQL(xCondicao, xOrdem)
        LocalizarAnterior = Localizar(1)

    End Function

    ''' <summary>
    ''' Loads the first row matching company, date and tank into the properties and returns whether
    ''' one was found. When none is found, AtribuiValor is not reached and the properties keep their
    ''' previous values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNumeroTanque As Short) As Boolean

        LocalizarCodigo = False

        Dim xCondicao As String

        xCondicao = " WHERE Empresa = " & (pEmpresa)
        xCondicao = xCondicao & " AND Data = " & PreparaData(pData)
        xCondicao = xCondicao & " AND [Numero do Tanque] = " & (pNumeroTanque)

        gSQL = PreparaSQL(xCondicao, "")
        LocalizarCodigo = Localizar(1)

    End Function

    ''' <summary>
    ''' Unlike the other lookups, this one filters on the Empresa property instead of a parameter,
    ''' so Empresa must be set before the call. It loads the earliest date's lowest-numbered tank.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        LocalizarPrimeiro = False

        Dim xCondicao As String
        Dim xOrdem As String

        xCondicao = " WHERE Empresa = " & (mEmpresa)
        xOrdem = "ORDER BY Empresa ASC, Data ASC, [Numero do Tanque] ASC"

        gSQL = PreparaSQL(xCondicao, xOrdem)
        LocalizarPrimeiro = Me.Localizar(1)

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: dates strictly after pData in ascending order. It loads the
    ''' lowest tank of the next later date and skips any other tanks on pData itself.
    ''' </summary>
    Public Function LocalizarProximo(ByVal pEmpresa As Short, ByVal pData As Date) As Boolean

        LocalizarProximo = False

        Dim xCondicao As String
        Dim xOrdem As String

        xCondicao = " WHERE Empresa = " & (pEmpresa)
        xCondicao = xCondicao & " AND Data > " & PreparaData(pData)
        xOrdem = "ORDER BY Empresa ASC, Data ASC, [Numero do Tanque] ASC"

        gSQL = PreparaSQL(xCondicao, xOrdem)
        LocalizarProximo = Localizar(1)

    End Function

    ''' <summary>
    ''' Loads the latest date's highest-numbered tank for the company. Empresa can stay out of the
    ''' ORDER BY because the WHERE already fixes it.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean

        LocalizarUltimo = False

        Dim xCondicao As String

        xCondicao = " WHERE Empresa = " & (pEmpresa)

        gSQL = PreparaSQL(xCondicao, "ORDER BY Data DESC, [Numero do Tanque] DESC")
        LocalizarUltimo = Localizar(1)

    End Function

    ''' <summary>
    ''' Runs a query supplied by the caller into a new DataSet whose table is named after
    ''' NomeTabela. On error the function value is never assigned, so it returns Nothing after the
    ''' message box.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim Ds As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(Ds, mNomeTabela)

            MontaDS = Ds

        Catch xError As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Sums Quantidade for a company and date, limited to one fuel type when pTipoCombustivel is
    ''' not empty. An empty type sums every type on that date.
    ''' </summary>
    Public Function TotalCombustivel(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String, ByVal pData As Date) As Decimal

        Dim xQuantidade As Decimal = 0

        gSQL = " SELECT SUM(Quantidade) AS Quantidade"
        gSQL = gSQL & "   FROM " & mNomeTabela
        gSQL = gSQL & "  WHERE Empresa = " & (pEmpresa)
        gSQL = gSQL & "    AND Data = " & PreparaData(pData)
        If pTipoCombustivel <> "" Then gSQL = gSQL & "    AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)

        ' Passing 0 keeps Localizar from splicing in TOP, which matters because gSQL here starts
        ' with a space rather than SELECT. It reads the single aggregate row, skips AtribuiValor
        ' because these columns differ from the full row, and leaves the reader open so Item can
        ' be read here.
        If Localizar(0, True, False, False) Then
            ' SUM over no matching rows yields NULL. That case leaves the total at 0 instead of
            ' failing the conversion.
            If Not IsDBNull(drTabela.Item("Quantidade")) Then xQuantidade = drTabela.Item("Quantidade")
        End If

        ' Closing falls to this method because Localizar was told not to close.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        TotalCombustivel = xQuantidade

    End Function

    ''' <summary>
    ''' Copies the reader's current row into the properties by column name. Nothing here checks for
    ''' NULL, so a NULL in any of these columns fails the implicit conversion and lands in
    ''' Localizar's Catch.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela.Item("Empresa")
        Data = drTabela.Item("Data")
        NumeroTanque = drTabela.Item("Numero do Tanque")
        TipoCombustivel = drTabela.Item("Tipo de Combustivel")
        Quantidade = drTabela.Item("Quantidade")
        Observacao1 = drTabela.Item("Observacao 1")
        Observacao2 = drTabela.Item("Observacao 2")
        Observacao3 = drTabela.Item("Observacao 3")
        DescontoDiaAnterior = drTabela.Item("Desconto Dia Anterior")
        MedidaRegua = drTabela.Item("Medida da Regua")
    End Sub

    ''' <summary>
    ''' Runs gSQL, optionally reads the first row and optionally copies it into the properties.
    ''' Returns True when a row was read, or whenever the query ran if pLeRegistro is False.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, _
                                Optional ByVal pLeRegistro As Boolean = True, _
                                Optional ByVal pAtribuiValor As Boolean = True, _
                                Optional ByVal pFecha As Boolean = True) As Boolean

        Localizar = False

        Dim xLen As Short
        xLen = Len(gSQL)

        ' Inserts TOP n after the first six characters: with 1, "SELECT Empresa, ..." becomes
        ' "SELECT Top 1 Empresa, ...". This assumes gSQL begins exactly with SELECT, which
        ' PreparaSQL's Trim provides.
        If pQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, xLen - 6)

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then

                If drTabela.Read() Then

                    Localizar = True

                    If pAtribuiValor Then
                        AtribuiValor()
                    End If

                End If

            Else
                Localizar = True
            End If

        Catch
            ' Exit Function returns the value set so far, and the Finally block still runs.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        Finally
            ' With pFecha False, the reader and command stay open and the caller must close them,
            ' as TotalCombustivel does.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try


    End Function

    ''' <summary>
    ''' Builds the SELECT of all ten columns. Trim drops the trailing space left when the order text
    ''' is empty and makes the result begin with SELECT for Localizar's TOP splice. pCondicao must
    ''' start with WHERE and pTipoOrdem with ORDER BY, or be empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, Data, [Numero do Tanque], [Tipo de Combustivel], Quantidade, " _
                            & "[Observacao 1], [Observacao 2], [Observacao 3], [Desconto Dia Anterior], [Medida da Regua]" _
                            & " FROM " & mNomeTabela & " " & pCondicao & " " & pTipoOrdem)

    End Function

End Class
