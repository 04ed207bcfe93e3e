' Keeps one AcertoVendaECF row, identified by company, date and fuel type, in private fields
' exposed as properties, and writes it back with INSERT, UPDATE or DELETE text built in the shared
' gSQL and run on gConn. Lookups build a SELECT with PreparaSQL and hand it to Localizar, which
' can add a Top clause and opens drTabela; AtribuiValor then copies the row the reader is on into
' the properties. The first, last and key lookups close the reader inside Localizar. The previous
' and next lookups keep it open, walk it themselves and close it afterwards. Failures are shown in
' a message box and come back as a False or Nothing result.
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cAcertoVendaECF
    Private mEmpresa As Int16
    Private mData As Date
    Private mTipoCombustivel As String
    Private mOperacao As String
    Private mPrecoVenda As [Decimal]
    Private mQuantidade As [Decimal]
    Private mValorTotal As [Decimal]
    Private mObservacao As String
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' The reader and command are fields rather than locals because Localizar opens them and
    ''' LocalizarAnterior and LocalizarProximo keep reading and then close them after Localizar has
    ''' returned.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Public Property Empresa() As Int16
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Int16)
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

    Public Property Operacao() As String
        Get
            Operacao = mOperacao
        End Get
        Set(ByVal Value As String)
            mOperacao = Value
        End Set
    End Property

    Public Property PrecoVenda() As [Decimal]
        Get
            PrecoVenda = mPrecoVenda
        End Get
        Set(ByVal Value As [Decimal])
            mPrecoVenda = Value
        End Set
    End Property

    Public Property Quantidade() As [Decimal]
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal Value As [Decimal])
            mQuantidade = Value
        End Set
    End Property

    Public Property ValorTotal() As [Decimal]
        Get
            ValorTotal = mValorTotal
        End Get
        Set(ByVal Value As [Decimal])
            mValorTotal = Value
        End Set
    End Property

    Public Property Observacao() As String
        Get
            Observacao = mObservacao
        End Get
        Set(ByVal Value As String)
            mObservacao = Value
        End Set
    End Property

    ''' <summary>
    ''' Rewrites every column, key columns included, from the current properties on the row matched
    ''' by the three parameters. A record can therefore be moved to a new company, date or fuel type
    ''' by setting the properties and passing the old key. Returns True only when at least one row
    ''' was affected; an exception shows a message and leaves False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Int16, ByVal pData As Date, ByVal pTipoCombustivel As String) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE AcertoVendaECF SET "
            ' Mode 2 calls take a column prefix and then a value. The first prefix has no comma
            ' and each later one starts with one, so the order of these calls shapes the SET list.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlTexto(2, ", Operacao = ", mOperacao)
            sqlValor(2, ", [Preco de Venda] = ", mPrecoVenda)
            sqlValor(2, ", Quantidade = ", mQuantidade)
            sqlValor(2, ", [Valor Total] = ", mValorTotal)
            sqlTexto(2, ", Observacao = ", mObservacao)
            gSQL &= " WHERE Empresa = " & pEmpresa
            gSQL &= " AND Data = " & PreparaData(pData)
            gSQL &= " AND [Tipo de Combustivel]= " & PreparaTexto(pTipoCombustivel)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the given key only. The properties are left as they were, so after a True result
    ''' they still describe the removed row.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Int16, ByVal pData As Date, ByVal pTipoCombustivel As String) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM AcertoVendaECF"
            gSQL &= " WHERE Empresa = " & pEmpresa
            gSQL &= " AND Data = " & PreparaData(pData)
            gSQL &= " AND [Tipo de Combustivel]= " & PreparaTexto(pTipoCombustivel)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current properties as a new row. Mode 1 calls take the value first and the
    ''' separator after it, and they must follow the order of the column list written just above;
    ''' the last one closes VALUES with " )".
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO AcertoVendaECF ( Empresa, Data, [Tipo de Combustivel], Operacao, [Preco de Venda], "
            gSQL &= "Quantidade, [Valor Total], Observacao ) VALUES ( "
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlTexto(1, mOperacao, ", ")
            sqlValor(1, mPrecoVenda, ", ")
            sqlValor(1, mQuantidade, ", ")
            sqlValor(1, mValorTotal, ", ")
            sqlTexto(1, mObservacao, " )")
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Moves to the record before the current one in descending date and fuel-type order. All
    ''' rows at or before the current date are read. If the current record is not among them, or
    ''' is the oldest, this returns False and the properties stay unchanged.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False
        Dim mAchouAtual As Boolean = False
        Dim vCondicao As String = " WHERE Empresa = " & mEmpresa
        ' Only rows dated on or before the current date can precede it. No Top is applied because
        ' the position of the current row among rows of the same date is not known in advance.
        vCondicao &= " AND Data <= " & PreparaData(mData)
        gSQL = PreparaSQL(vCondicao, "ORDER BY Data DESC, [Tipo de Combustivel] DESC")
        ' Passing zero and three False flags leaves drTabela open and unread. Localizar then
        ' returns True even for an empty result, and the loop below does the reading.
        If Localizar(0, False, False, False) Then
            ' Example: rows 1st/Diesel, 2nd/Alcool and 2nd/Gasolina, with 2nd/Gasolina current.
            ' The descending scan sees 2nd/Gasolina first and sets the flag, then loads
            ' 2nd/Alcool.
            While drTabela.Read
                If Not mAchouAtual Then
                    If drTabela("Data") = mData And drTabela("Tipo de Combustivel") = mTipoCombustivel Then
                        mAchouAtual = True
                    End If
                Else
                    LocalizarAnterior = True
                    AtribuiValor()
                    Exit While
                End If
            End While
        End If
        ' Closing here is required because Localizar was told not to close; later queries reassign
        ' the same reader and command fields.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Reads at most one row matching the full key. On a match the properties take its values;
    ''' otherwise they keep their previous contents and False is returned.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Int16, ByVal pData As Date, ByVal pTipoCombustivel As String) As Boolean
        LocalizarCodigo = False
        Dim vCondicao As String = " WHERE Empresa = " & pEmpresa
        vCondicao &= " AND Data = " & PreparaData(pData)
        vCondicao &= " AND [Tipo de Combustivel]= " & PreparaTexto(pTipoCombustivel)
        gSQL = PreparaSQL(vCondicao, "")
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Filters on the current Empresa property, so it must be set before the call, unlike
    ''' LocalizarUltimo, which takes the company as a parameter.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False
        Dim vCondicao As String = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(vCondicao, "ORDER BY Data ASC, [Tipo de Combustivel] ASC")
        LocalizarPrimeiro = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Same scan as LocalizarAnterior in ascending order. It reads the rows from the current
    ''' date onward and returns False when the current record is not among them or is the
    ''' newest.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False
        Dim mAchouAtual As Boolean = False
        Dim vCondicao As String = " WHERE Empresa = " & mEmpresa
        ' Same scan as LocalizarAnterior with >= and ascending order. With the rows of that
        ' example and 2nd/Alcool current, the flag is set on 2nd/Alcool and 2nd/Gasolina is
        ' loaded.
        vCondicao &= " AND Data >= " & PreparaData(mData)
        gSQL = PreparaSQL(vCondicao, "ORDER BY Data ASC, [Tipo de Combustivel] ASC")
        If Localizar(0, False, False, False) Then
            While drTabela.Read
                If Not mAchouAtual Then
                    If drTabela("Data") = mData And drTabela("Tipo de Combustivel") = mTipoCombustivel Then
                        mAchouAtual = True
                    End If
                Else
                    LocalizarProximo = True
                    AtribuiValor()
                    Exit While
                End If
            End While
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Top 1 over descending date and fuel type yields the newest record of the given company.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Int16) As Boolean
        LocalizarUltimo = False
        Dim vCondicao As String = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(vCondicao, "ORDER BY Data DESC, [Tipo de Combustivel] DESC")
        LocalizarUltimo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Runs the caller's SQL as given and fills the result into a table named AcertoVendaECF in a
    ''' new DataSet. When Fill throws, the message box shows the error and the function returns
    ''' Nothing, because its return value was never assigned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "AcertoVendaECF")
            MontaDS = ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Must only be called while drTabela is positioned on a row. The column names read here match
    ''' the select list built by PreparaSQL.
    ''' </summary>
    Private Sub AtribuiValor()
        Empresa = drTabela("Empresa")
        Data = drTabela("Data")
        TipoCombustivel = drTabela("Tipo de Combustivel")
        Operacao = drTabela("Operacao")
        PrecoVenda = drTabela("Preco de Venda")
        Quantidade = drTabela("Quantidade")
        ValorTotal = drTabela("Valor Total")
        Observacao = drTabela("Observacao")
    End Sub

    ''' <summary>
    ''' Runs gSQL as a reader. A pQtdRegistro above zero inserts a Top clause. pLeRegistro reads the
    ''' first row and bases the result on it, pAtribuiValor copies that row into the properties, and
    ''' pFecha closes the reader and command before returning.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Localizar = False
        Dim vTamStr As Int16 = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Splices the clause in after the six characters of SELECT. For "SELECT Empresa, ..."
            ' and 1 this gives "SELECT" & " Top 1" & " Empresa, ...". It relies on gSQL starting
            ' exactly with SELECT, which the Trim in PreparaSQL keeps true.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, vTamStr - 6)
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
    ''' Trim drops the trailing space left when no ORDER BY is passed, and it keeps SELECT at the
    ''' very start for the Top splice in Localizar.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        PreparaSQL = Trim("SELECT Empresa, Data, [Tipo de Combustivel], Operacao, [Preco de Venda], Quantidade, [Valor Total], Observacao FROM AcertoVendaECF " & pCondicao & " " & pTipoOrdem)
    End Function
End Class
