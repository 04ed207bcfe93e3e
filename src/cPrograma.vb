Imports System.Data.OleDb
''' <summary>
''' Holds one Programa record in its properties and finds records by code, by name or by position in
''' [Nome no Disco] order. Every search loads the found row into the properties, replacing the
''' previous values.
''' </summary>
Public Class cPrograma
    Private mTipo As String
    Private mNomeInterno As String
    Private mNomeparaMenu As String
    ''' <summary>
    ''' This current disk name is the cursor that LocalizarAnterior and LocalizarProximo move from.
    ''' </summary>
    Private mNomenoDisco As String
    Private mConfiguravel As String
    Private mObservacao As String
    Private mCodigo As Short
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
    Public Property Tipo() As String
        Get
            Return mTipo
        End Get
        Set(ByVal Value As String)
            mTipo = Value
        End Set
    End Property
    Public Property NomeInterno() As String
        Get
            Return mNomeInterno
        End Get
        Set(ByVal Value As String)
            mNomeInterno = Value
        End Set
    End Property
    Public Property NomeparaMenu() As String
        Get
            Return mNomeparaMenu
        End Get
        Set(ByVal Value As String)
            mNomeparaMenu = Value
        End Set
    End Property
    Public Property NomenoDisco() As String
        Get
            Return mNomenoDisco
        End Get
        Set(ByVal Value As String)
            mNomenoDisco = Value
        End Set
    End Property
    Public Property Configuravel() As String
        Get
            Return mConfiguravel
        End Get
        Set(ByVal Value As String)
            mConfiguravel = Value
        End Set
    End Property
    Public Property Observacao() As String
        Get
            Return mObservacao
        End Get
        Set(ByVal Value As String)
            mObservacao = Value
        End Set
    End Property
    Public Property Codigo() As Short
        Get
            Return mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property

    ''' <summary>
    ''' Every Localizar call here asks for TOP 1, so at most one row is loaded.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pCodigo As Short) As Boolean
        LocalizarCodigo = False
        Dim mCondicao As String = " WHERE Codigo = " & CStr(pCodigo)
        gSQL = PreparaSQL(mCondicao)
        LocalizarCodigo = Localizar(1)
    End Function
    ''' <summary>
    ''' Finds the largest disk name strictly below the current one by sorting in descending order
    ''' and taking the top row. With names A, B and C and the current name B, it loads A. It returns
    ''' False at the start of the list.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        LocalizarAnterior = False
        Dim mCondicao As String = " WHERE [Nome no Disco] < " & PreparaTexto(mNomenoDisco)
        gSQL = PreparaSQL(mCondicao, "ORDER BY [Nome no Disco] DESC")
        LocalizarAnterior = Localizar(1)
    End Function
    Public Function LocalizarNomeDisco(ByVal pNomeNoDisco As String) As Boolean
        LocalizarNomeDisco = False
        gSQL = PreparaSQL(" WHERE [Nome no Disco] = " & PreparaTexto(pNomeNoDisco))
        LocalizarNomeDisco = Localizar(1)
    End Function
    Public Function LocalizarNomeInterno(ByVal pNomeInterno As String) As Boolean
        LocalizarNomeInterno = False
        gSQL = PreparaSQL(" WHERE [Nome Interno] = " & PreparaTexto(pNomeInterno))
        LocalizarNomeInterno = Localizar(1)
    End Function
    Public Function LocalizarNomeMenu(ByVal pNomeParaMenu As String, ByVal pTipo As String) As Boolean
        LocalizarNomeMenu = False
        Dim mCondicao As String = " WHERE [Nome para Menu] = " & PreparaTexto(pNomeParaMenu)
        mCondicao &= " AND Tipo = " & PreparaTexto(pTipo)
        gSQL = PreparaSQL(mCondicao)
        LocalizarNomeMenu = Localizar(1)
    End Function
    ''' <summary>
    ''' Starts navigation at the smallest disk name greater than a single space, so names that sort
    ''' at or below a space are not reached.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        LocalizarPrimeiro = False
        Dim mCondicao As String = " WHERE [Nome no Disco] > " & PreparaTexto(" ")
        gSQL = PreparaSQL(mCondicao, "ORDER BY [Nome no Disco] ASC")
        LocalizarPrimeiro = Localizar(1)
    End Function
    ''' <summary>
    ''' Counterpart of LocalizarAnterior: with names A, B and C and the current name B, it loads C.
    ''' It returns False after the last name.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        LocalizarProximo = False
        Dim mCondicao As String = " WHERE [Nome no Disco] > " & PreparaTexto(mNomenoDisco)
        gSQL = PreparaSQL(mCondicao, "ORDER BY [Nome no Disco] ASC")
        LocalizarProximo = Localizar(1)
    End Function
    ''' <summary>
    ''' Same filter as LocalizarNomeMenu with the parameters in the opposite order.
    ''' </summary>
    Public Function LocalizarTipoNome(ByVal nTipo As String, ByVal nNomeMenu As String) As Boolean
        LocalizarTipoNome = False
        Dim mCondicao As String = ""
        mCondicao = mCondicao & " WHERE Tipo = " & PreparaTexto(nTipo)
        mCondicao = mCondicao & " AND [Nome para Menu] = " & PreparaTexto(nNomeMenu)
        gSQL = PreparaSQL(mCondicao)
        LocalizarTipoNome = Localizar(1)
    End Function
    ''' <summary>
    ''' Takes the highest disk name below a run of twenty Z characters. Names sorting at or above
    ''' that string are skipped.
    ''' </summary>
    Public Function LocalizarUltimo() As Boolean
        LocalizarUltimo = False
        Dim mCondicao As String = " WHERE [Nome no Disco] < " & PreparaTexto("ZZZZZZZZZZZZZZZZZZZZ")
        gSQL = PreparaSQL(mCondicao, "ORDER BY [Nome no Disco] DESC")
        LocalizarUltimo = Localizar(1)
    End Function
    ''' <summary>
    ''' Inserts the current property values, including Codigo, which must already be set.
    ''' ProximoCodigo can supply it.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO Programa ( Tipo, [Nome Interno], [Nome para Menu], [Nome no Disco], Configuravel, "
            gSQL &= "Observacao, Codigo ) VALUES ( "
            sqlTexto(1, mTipo, ", ")
            sqlTexto(1, mNomeInterno, ", ")
            sqlTexto(1, mNomeparaMenu, ", ")
            sqlTexto(1, mNomenoDisco, ", ")
            sqlTexto(1, mConfiguravel, ", ")
            sqlTexto(1, mObservacao, ", ")
            sqlNumero(1, CStr(mCodigo), " )")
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
    ''' nNomenoDisco identifies the row as it is stored now. The new disk name comes from the
    ''' property, so a record can be renamed this way.
    ''' </summary>
    Public Function Alterar(ByVal nNomenoDisco As String) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE Programa SET "
            sqlTexto(2, "Tipo = ", mTipo)
            sqlTexto(2, ", [Nome Interno] = ", mNomeInterno)
            sqlTexto(2, ", [Nome para Menu] = ", mNomeparaMenu)
            sqlTexto(2, ", [Nome no Disco] = ", mNomenoDisco)
            sqlTexto(2, ", Configuravel = ", mConfiguravel)
            sqlTexto(2, ", Observacao = ", mObservacao)
            sqlNumero(2, ", Codigo = ", CStr(mCodigo))
            gSQL &= " WHERE [Nome no Disco] = " & PreparaTexto(nNomenoDisco)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
    Public Function Excluir(ByVal nNomenoDisco As String) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Programa"
            gSQL &= " WHERE [Nome no Disco] = " & PreparaTexto(nNomenoDisco)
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
    ''' Returns one more than the highest Codigo below 9999, or 1 when no such code exists. With
    ''' codes 3, 7 and 9999, the value 9999 is filtered out and 8 is returned. Because it goes
    ''' through Localizar, it also loads that row into the properties, so it should be called before
    ''' filling them for an insert.
    ''' </summary>
    Public Function ProximoCodigo() As Short
        Dim mProxCodigo As Short = 1
        Dim mCondicao As String = " WHERE Codigo < " & CStr(9999)
        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo DESC")
        If Localizar(1) Then
            mProxCodigo = CShort(Codigo + 1)
        End If
        Return mProxCodigo
    End Function
    ''' <summary>
    ''' Runs any SELECT into a DataSet table named Programa. On error it shows the message and
    ''' returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As System.Data.DataSet
        Dim mDataSet As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(mDataSet, "Programa")
            Return mDataSet
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function
    Private Function PreparaSQL(ByVal xCondicao As String, Optional ByVal xTipoOrdem As String = "") As String
        PreparaSQL = Trim("SELECT Tipo, [Nome Interno], [Nome para Menu], [Nome no Disco], Configuravel, Observacao, Codigo" & _
                            " FROM Programa " & xCondicao & " " & xTipoOrdem)
    End Function
    ''' <summary>
    ''' Inserts TOP n after SELECT, as in the other classes, opens the reader and reads the first
    ''' row. The reader stays open so Localizar can load that row and then close it.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        AtualizaRecordset = False
        Dim mTamanho As Short = Len(gSQL)
        If xQtdRegistro > 0 Then gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, mTamanho - 6)
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If drTabela.Read Then
                AtualizaRecordset = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' The conversions need non-null values. This runs outside any Try block, so a conversion error
    ''' reaches the caller of the search method.
    ''' </summary>
    Private Sub AtribuiValor()
        Tipo = CStr(drTabela("Tipo"))
        NomeInterno = CStr(drTabela("Nome Interno"))
        NomeparaMenu = CStr(drTabela("Nome para Menu"))
        NomenoDisco = CStr(drTabela("Nome no Disco"))
        Configuravel = CStr(drTabela("Configuravel"))
        Observacao = CStr(drTabela("Observacao"))
        Codigo = CShort(drTabela("Codigo"))
    End Sub
    ''' <summary>
    ''' Closes the reader and disposes the command after every search, whether or not a row was
    ''' found.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short) As Boolean
        Localizar = False
        If AtualizaRecordset(xQtdRegistro) Then
            Localizar = True
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
End Class
