' Keeps one row of the Tabela_Folha table in private fields exposed through properties, and moves
' it between those fields and the database through the shared connection gConn and the shared SQL
' string gSQL. The five Localizar methods each put the value for the query's single placeholder in
' mCondicaoMesAno, build a SELECT through PreparaSQL and hand off to Localizar, which limits the
' query to TOP 1, reads the row and copies its columns into the properties. Incluir, Alterar and
' Excluir write the current field values or delete by key, returning True only when a row is
' affected. Those three and the reader step catch their errors, show them in a message box and
' return False, while MontaDS fills a DataSet from whatever SQL the caller gives.
Imports System.Windows.Forms

Public Class CTabelaFolha
    ' Declaraçao das variaveis
    Private mMesAno As String
    Private mSalarioMinimo As Decimal
    Private mCestaBasica As Decimal
    Private mSalarioFamilia1 As Decimal
    Private mSalarioFamiliaAcimade As Decimal
    Private mSalarioFamilia2 As Decimal
    ''' <summary>
    ''' First of four groups, each a ValorInicial, ValorFinal and Percentual; this class only stores
    ''' and persists them, and nothing here compares a value against a group.
    ''' </summary>
    Private mValorInicial1 As Decimal
    Private mValorFinal1 As Decimal
    Private mPercentual1 As Decimal
    Private mValorInicial2 As Decimal
    Private mValorFinal2 As Decimal
    Private mPercentual2 As Decimal
    Private mValorInicial3 As Decimal
    Private mValorFinal3 As Decimal
    Private mPercentual3 As Decimal
    Private mValorInicial4 As Decimal
    Private mValorFinal4 As Decimal
    Private mPercentual4 As Decimal
    Private mObservacao1 As String
    Private mObservacao2 As String
    Private mObservacao3 As String
    ''' <summary>
    ''' Value bound to the one placeholder of every SELECT built here, set by each Localizar method
    ''' before its query runs; it is kept apart from mMesAno so LocalizarPrimeiro and
    ''' LocalizarUltimo can search from a fixed bound without overwriting the loaded record's key.
    ''' </summary>
    Private mCondicaoMesAno As String

    ' Declaraçao dos objetos
    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Reader left open by AtualizaRecordset so AtribuiValor can read the current row; Localizar
    ''' closes it afterwards.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    ''' <summary>
    ''' Command field shared by every method; each one creates a new command here and disposes it
    ''' when done, so one call's command replaces the previous one.
    ''' </summary>
    Private cmd As OleDb.OleDbCommand

#Region " Propriedades publicas "
    '----------------------------------------------------------------
    Public Property MesAno() As String
        Get
            MesAno = mMesAno
        End Get
        Set(ByVal Value As String)
            mMesAno = Value
        End Set
    End Property
    Public Property SalarioMinimo() As Decimal
        Get
            SalarioMinimo = mSalarioMinimo
        End Get
        Set(ByVal Value As Decimal)
            mSalarioMinimo = Value
        End Set
    End Property
    Public Property CestaBasica() As Decimal
        Get
            CestaBasica = mCestaBasica
        End Get
        Set(ByVal Value As Decimal)
            mCestaBasica = Value
        End Set
    End Property
    Public Property SalarioFamilia1() As Decimal
        Get
            SalarioFamilia1 = mSalarioFamilia1
        End Get
        Set(ByVal Value As Decimal)
            mSalarioFamilia1 = Value
        End Set
    End Property
    Public Property SalarioFamiliaAcimade() As Decimal
        Get
            SalarioFamiliaAcimade = mSalarioFamiliaAcimade
        End Get
        Set(ByVal Value As Decimal)
            mSalarioFamiliaAcimade = Value
        End Set
    End Property
    Public Property SalarioFamilia2() As Decimal
        Get
            SalarioFamilia2 = mSalarioFamilia2
        End Get
        Set(ByVal Value As Decimal)
            mSalarioFamilia2 = Value
        End Set
    End Property
    Public Property ValorInicial1() As Decimal
        Get
            ValorInicial1 = mValorInicial1
        End Get
        Set(ByVal Value As Decimal)
            mValorInicial1 = Value
        End Set
    End Property
    Public Property ValorFinal1() As Decimal
        Get
            ValorFinal1 = mValorFinal1
        End Get
        Set(ByVal Value As Decimal)
            mValorFinal1 = Value
        End Set
    End Property
    Public Property Percentual1() As Decimal
        Get
            Percentual1 = mPercentual1
        End Get
        Set(ByVal Value As Decimal)
            mPercentual1 = Value
        End Set
    End Property
    Public Property ValorInicial2() As Decimal
        Get
            ValorInicial2 = mValorInicial2
        End Get
        Set(ByVal Value As Decimal)
            mValorInicial2 = Value
        End Set
    End Property
    Public Property ValorFinal2() As Decimal
        Get
            ValorFinal2 = mValorFinal2
        End Get
        Set(ByVal Value As Decimal)
            mValorFinal2 = Value
        End Set
    End Property
    Public Property Percentual2() As Decimal
        Get
            Percentual2 = mPercentual2
        End Get
        Set(ByVal Value As Decimal)
            mPercentual2 = Value
        End Set
    End Property
    Public Property ValorInicial3() As Decimal
        Get
            ValorInicial3 = mValorInicial3
        End Get
        Set(ByVal Value As Decimal)
            mValorInicial3 = Value
        End Set
    End Property
    Public Property ValorFinal3() As Decimal
        Get
            ValorFinal3 = mValorFinal3
        End Get
        Set(ByVal Value As Decimal)
            mValorFinal3 = Value
        End Set
    End Property
    Public Property Percentual3() As Decimal
        Get
            Percentual3 = mPercentual3
        End Get
        Set(ByVal Value As Decimal)
            mPercentual3 = Value
        End Set
    End Property
    Public Property ValorInicial4() As Decimal
        Get
            ValorInicial4 = mValorInicial4
        End Get
        Set(ByVal Value As Decimal)
            mValorInicial4 = Value
        End Set
    End Property
    Public Property ValorFinal4() As Decimal
        Get
            ValorFinal4 = mValorFinal4
        End Get
        Set(ByVal Value As Decimal)
            mValorFinal4 = Value
        End Set
    End Property
    Public Property Percentual4() As Decimal
        Get
            Percentual4 = mPercentual4
        End Get
        Set(ByVal Value As Decimal)
            mPercentual4 = Value
        End Set
    End Property
    Public Property Observacao1() As String
        Get
            Observacao1 = mObservacao1
        End Get
        Set(ByVal Value As String)
            mObservacao1 = Value
        End Set
    End Property
    Public Property Observacao2() As String
        Get
            Observacao2 = mObservacao2
        End Get
        Set(ByVal Value As String)
            mObservacao2 = Value
        End Set
    End Property
    Public Property Observacao3() As String
        Get
            Observacao3 = mObservacao3
        End Get
        Set(ByVal Value As String)
            mObservacao3 = Value
        End Set
    End Property
#End Region

#Region " Funções Particulares "
    '------------------------------------------------------------------------------------------
    ' Função para localizar o registro pela Chave Primária
    '------------------------------------------------------------------------------------------
    Public Function LocalizarCodigo(ByVal nMesAno As String) As Boolean
        Dim tCondicao As String
        Dim nQtdRegistro As Short = 1
        LocalizarCodigo = False
        ' Exact match on the key passed in; TOP 1 is added later in AtualizaRecordset, so only one
        ' row is ever read. On no match the properties keep their earlier values.
        mCondicaoMesAno = nMesAno
        tCondicao = " WHERE [Mes Ano] = ?"
        ' The result goes into the shared gSQL, which AtualizaRecordset then edits and runs.
        gSQL = PreparaSQL(tCondicao, "")
        LocalizarCodigo = Localizar(nQtdRegistro)
    End Function
    '------------------------------------------------------------------------------------------
    ' Função que pega o registro Anterior
    '------------------------------------------------------------------------------------------
    Public Function LocalizarAnterior() As Boolean
        Dim tCondicao As String
        Dim nQtdRegistro As Short = 1
        LocalizarAnterior = False
        ' Searches from the record currently loaded: with keys A < B < C and B loaded, descending
        ' order plus TOP 1 returns A, the nearest smaller key; with A loaded nothing qualifies,
        ' the method returns False and the properties stay on A.
        mCondicaoMesAno = mMesAno
        tCondicao = " WHERE [Mes Ano] < ?"
        gSQL = PreparaSQL(tCondicao, "ORDER BY [Mes Ano] DESC")
        LocalizarAnterior = Localizar(nQtdRegistro)
    End Function
    '------------------------------------------------------------------------------------------
    ' Função que pega o Primeiro Registro
    '------------------------------------------------------------------------------------------
    Public Function LocalizarPrimeiro() As Boolean
        Dim tCondicao As String
        Dim nQtdRegistro As Short = 1
        LocalizarPrimeiro = False
        ' Six spaces serve as the lower bound, so ascending order with TOP 1 returns the first key
        ' that compares greater than that string.
        mCondicaoMesAno = "      "
        tCondicao = " WHERE [Mes Ano] > ?"
        gSQL = PreparaSQL(tCondicao, "ORDER BY [Mes Ano] ASC")
        LocalizarPrimeiro = Localizar(nQtdRegistro)
    End Function
    '------------------------------------------------------------------------------------------
    ' Função que pega o registro Próximo
    '------------------------------------------------------------------------------------------
    Public Function LocalizarProximo() As Boolean
        Dim tCondicao As String
        Dim nQtdRegistro As Short = 1
        LocalizarProximo = False
        ' Mirror of LocalizarAnterior: ascending order with TOP 1 gives the nearest key strictly
        ' greater than the loaded one, and at the last record it returns False without changing
        ' the properties.
        mCondicaoMesAno = mMesAno
        tCondicao = " WHERE [Mes Ano] > ?"
        gSQL = PreparaSQL(tCondicao, "ORDER BY [Mes Ano] ASC")
        LocalizarProximo = Localizar(nQtdRegistro)
    End Function
    '------------------------------------------------------------------------------------------
    ' Função que pega o Ultimo Registro
    '------------------------------------------------------------------------------------------
    Public Function LocalizarUltimo() As Boolean
        Dim tCondicao As String
        Dim nQtdRegistro As Short = 1
        LocalizarUltimo = False
        ' This string is the upper bound for a descending search, so the highest key comparing
        ' below it comes back.
        mCondicaoMesAno = "999999"
        tCondicao = " WHERE [Mes Ano] < ?"
        gSQL = PreparaSQL(tCondicao, "ORDER BY [Mes Ano] DESC")
        LocalizarUltimo = Localizar(nQtdRegistro)
    End Function
    '------------------------------------------------------------------------------------------
    ' Funçao para inserir um registro no cadastro
    '------------------------------------------------------------------------------------------
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            ' SQL com Comando de Inserçao do Banco de Dados 
            gSQL = "INSERT INTO Tabela_Folha ( [Mes Ano], [Salario Minimo], [Cesta Basica], [Salario Familia 1], [Salario Familia Acima de], "
            gSQL &= "[Salario Familia 2], [Valor Inicial 1], [Valor Final 1], [Percentual 1], [Valor Inicial 2], "
            gSQL &= "[Valor Final 2], [Percentual 2], [Valor Inicial 3], [Valor Final 3], [Percentual 3], "
            gSQL &= "[Valor Inicial 4], [Valor Final 4], [Percentual 4], [Observacao 1], [Observacao 2], "
            gSQL &= "[Observacao 3] ) VALUES ( "
            ' Preparando a tabela
            gSQL &= "?, "
            sqlValor(1, mSalarioMinimo, ", ")
            sqlValor(1, mCestaBasica, ", ")
            sqlValor(1, mSalarioFamilia1, ", ")
            sqlValor(1, mSalarioFamiliaAcimade, ", ")
            sqlValor(1, mSalarioFamilia2, ", ")
            sqlValor(1, mValorInicial1, ", ")
            sqlValor(1, mValorFinal1, ", ")
            sqlValor(1, mPercentual1, ", ")
            sqlValor(1, mValorInicial2, ", ")
            sqlValor(1, mValorFinal2, ", ")
            sqlValor(1, mPercentual2, ", ")
            sqlValor(1, mValorInicial3, ", ")
            sqlValor(1, mValorFinal3, ", ")
            sqlValor(1, mPercentual3, ", ")
            sqlValor(1, mValorInicial4, ", ")
            sqlValor(1, mValorFinal4, ", ")
            sqlValor(1, mPercentual4, ", ")
            ' These three placeholders close the VALUES list for the observation columns.
            gSQL &= "?, ?, ? )"
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' OleDb binds parameters by position, not by name, so these four must be added in the
            ' order their placeholders appear: key first, then the three observations.
            cmd.Parameters.AddWithValue("@MesAno", TextoParametro(mMesAno))
            cmd.Parameters.AddWithValue("@Observacao1", TextoParametro(mObservacao1))
            cmd.Parameters.AddWithValue("@Observacao2", TextoParametro(mObservacao2))
            cmd.Parameters.AddWithValue("@Observacao3", TextoParametro(mObservacao3))
            '  exec direto
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch
            ' On any error the message is shown and the function keeps the False set at its start.
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
    '------------------------------------------------------------------------------------------
    ' Funçao para alterar um registro no cadastro
    '------------------------------------------------------------------------------------------
    Public Function Alterar(ByVal nMesAno As String) As Boolean
        Alterar = False
        Try
            ' SQL com Comando de executar a Alterar do Banco de Dados
            gSQL = "UPDATE Tabela_Folha SET "
            ' The key itself is in the SET list, so an update can rename the record: the row found
            ' by nMesAno takes the value of mMesAno.
            gSQL &= "[Mes Ano] = ?"
            ' Here sqlValor gets mode 2 with the column fragment before the value, the argument
            ' order reversed from the mode 1 calls in Incluir.
            sqlValor(2, ", [Salario Minimo] = ", mSalarioMinimo)
            sqlValor(2, ", [Cesta Basica] = ", mCestaBasica)
            sqlValor(2, ", [Salario Familia 1] = ", mSalarioFamilia1)
            sqlValor(2, ", [Salario Familia Acima de] = ", mSalarioFamiliaAcimade)
            sqlValor(2, ", [Salario Familia 2] = ", mSalarioFamilia2)
            sqlValor(2, ", [Valor Inicial 1] = ", mValorInicial1)
            sqlValor(2, ", [Valor Final 1] = ", mValorFinal1)
            sqlValor(2, ", [Percentual 1] = ", mPercentual1)
            sqlValor(2, ", [Valor Inicial 2] = ", mValorInicial2)
            sqlValor(2, ", [Valor Final 2] = ", mValorFinal2)
            sqlValor(2, ", [Percentual 2] = ", mPercentual2)
            sqlValor(2, ", [Valor Inicial 3] = ", mValorInicial3)
            sqlValor(2, ", [Valor Final 3] = ", mValorFinal3)
            sqlValor(2, ", [Percentual 3] = ", mPercentual3)
            sqlValor(2, ", [Valor Inicial 4] = ", mValorInicial4)
            sqlValor(2, ", [Valor Final 4] = ", mValorFinal4)
            sqlValor(2, ", [Percentual 4] = ", mPercentual4)
            gSQL &= ", [Observacao 1] = ?"
            gSQL &= ", [Observacao 2] = ?"
            gSQL &= ", [Observacao 3] = ?"
            ' This placeholder is the fifth and last, matching the @MesAnoAtual parameter added
            ' last below.
            gSQL &= " WHERE [Mes Ano] = ?"
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            cmd.Parameters.AddWithValue("@MesAno", TextoParametro(mMesAno))
            cmd.Parameters.AddWithValue("@Observacao1", TextoParametro(mObservacao1))
            cmd.Parameters.AddWithValue("@Observacao2", TextoParametro(mObservacao2))
            cmd.Parameters.AddWithValue("@Observacao3", TextoParametro(mObservacao3))
            ' Old key from the caller; if it matches no row, ExecuteNonQuery returns 0 and the
            ' function returns False without a message.
            cmd.Parameters.AddWithValue("@MesAnoAtual", TextoParametro(nMesAno))
            '  exec direto
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
    '------------------------------------------------------------------------------------------
    ' Funçao para excluir um registro no cadastro
    '------------------------------------------------------------------------------------------
    Public Function Excluir(ByVal nMesAno As String) As Boolean
        Excluir = False
        Try
            ' SQL com Comando de executar a exclusao do Banco de Dados 
            gSQL = "DELETE FROM Tabela_Folha"
            gSQL &= " WHERE [Mes Ano] = ?"
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            cmd.Parameters.AddWithValue("@MesAno", TextoParametro(nMesAno))
            '  exec direto
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function
    '------------------------------------------------------------------------------------------
    ' Função que vai definir e preencher o DATASET da aplicaçao
    '------------------------------------------------------------------------------------------
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        ' A new adapter is stored in daTabela on each call, and the DataSet table is always named
        ' Tabela_Folha whatever pSQL selects.
        Dim ds As New DataSet
        Try
            ' Inicializa o objeto de conexao com o Banco de Dados
            daTabela = New OleDb.OleDbDataAdapter(pSQL, gConn)
            ' preenche o objeto DS
            daTabela.Fill(ds, "Tabela_Folha")
            Return ds
        Catch
            ' After an error the function ends without a Return, so the caller gets Nothing rather
            ' than the empty DataSet.
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Function
#End Region

#Region " Funções Compartilhadas Internas "
    '------------------------------------------------------------------------------------------
    ' Função de preparar a string SQL a executar
    '------------------------------------------------------------------------------------------
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        ' The column names here must match those AtribuiValor reads. Trim only strips the trailing
        ' space left when xTipoOrdem is empty, as in LocalizarCodigo; the text always begins with
        ' SELECT, which AtualizaRecordset relies on.
        Dim lSQL As String = Trim("SELECT [Mes Ano], [Salario Minimo], [Cesta Basica], [Salario Familia 1], [Salario Familia Acima de], [Salario Familia 2], [Valor Inicial 1], [Valor Final 1], [Percentual 1], [Valor Inicial 2], [Valor Final 2], [Percentual 2], [Valor Inicial 3], [Valor Final 3], [Percentual 3], [Valor Inicial 4], [Valor Final 4], [Percentual 4], [Observacao 1], [Observacao 2], [Observacao 3] FROM Tabela_Folha " & xCondicao & " " & xTipoOrdem)
        Return lSQL
    End Function
    '------------------------------------------------------------------------------------------
    ' Função que pega o registro PROCURADO para o programa
    '------------------------------------------------------------------------------------------
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        Dim lTamanho As Short
        AtualizaRecordset = False
        ' The length is taken before the edit so Mid can copy everything after the first six
        ' characters.
        lTamanho = Len(gSQL)
        If xQtdRegistro > 0 Then
            ' Splices TOP n right after SELECT: for n = 1, "SELECT [Mes Ano], ..." becomes "SELECT
            ' TOP 1 [Mes Ano], ...", since the part taken from position 7 keeps its leading space.
            ' A count of 0 or less leaves gSQL unlimited and unchanged.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, lTamanho - 6)
        End If
        Try
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' Every SELECT built by PreparaSQL has exactly one placeholder, filled from
            ' mCondicaoMesAno.
            cmd.Parameters.AddWithValue("@MesAno", TextoParametro(mCondicaoMesAno))
            drTabela = cmd.ExecuteReader()
            ' Only the first row is read; the reader stays open on it for AtribuiValor and is
            ' closed by Localizar.
            If drTabela.Read Then
                AtualizaRecordset = True
            End If
        Catch
            ' On a query error the message is shown and False is returned, so Localizar skips
            ' AtribuiValor.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    '------------------------------------------------------------------------------------------
    ' Funçao para retornar os dados a serem utilizados pelo programa
    '------------------------------------------------------------------------------------------
    Private Sub AtribuiValor()
        ' Columns are read by name and assigned through the properties, converting each value to
        ' the property's type; this runs outside any Try, so a failure here reaches the caller of
        ' the Localizar method.
        MesAno = drTabela("Mes Ano")
        SalarioMinimo = drTabela("Salario Minimo")
        CestaBasica = drTabela("Cesta Basica")
        SalarioFamilia1 = drTabela("Salario Familia 1")
        SalarioFamiliaAcimade = drTabela("Salario Familia Acima de")
        SalarioFamilia2 = drTabela("Salario Familia 2")
        ValorInicial1 = drTabela("Valor Inicial 1")
        ValorFinal1 = drTabela("Valor Final 1")
        Percentual1 = drTabela("Percentual 1")
        ValorInicial2 = drTabela("Valor Inicial 2")
        ValorFinal2 = drTabela("Valor Final 2")
        Percentual2 = drTabela("Percentual 2")
        ValorInicial3 = drTabela("Valor Inicial 3")
        ValorFinal3 = drTabela("Valor Final 3")
        Percentual3 = drTabela("Percentual 3")
        ValorInicial4 = drTabela("Valor Inicial 4")
        ValorFinal4 = drTabela("Valor Final 4")
        Percentual4 = drTabela("Percentual 4")
        Observacao1 = drTabela("Observacao 1")
        Observacao2 = drTabela("Observacao 2")
        Observacao3 = drTabela("Observacao 3")
    End Sub
    '------------------------------------------------------------------------------------------
    ' Função que vai definir e preencher o objeto de leitura dos dados
    '------------------------------------------------------------------------------------------
    Private Function Localizar(ByVal xQtdRegistro As Short) As Boolean
        Localizar = False
        ' Properties are overwritten only when a row was read, so a failed search leaves the
        ' previously loaded record in place.
        If AtualizaRecordset(xQtdRegistro) = True Then
            Localizar = True
            AtribuiValor()
        End If
        ' The reader can still be Nothing if no query has ever opened one.
        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    '------------------------------------------------------------------------------------------
    ' Função que prepara o valor texto de um parâmetro
    '------------------------------------------------------------------------------------------
    Private Function TextoParametro(ByVal xTexto As String) As String
        ' A Nothing text becomes an empty string, so each text parameter is bound with a string
        ' value and a missing key or observation is written as empty text.
        Return If(xTexto, String.Empty)
    End Function
#End Region

End Class
