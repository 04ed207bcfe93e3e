Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Holds one cash-till top-up, keyed by company, date, shift, island and composition code. It loads
''' and saves that record through the shared connection gConn and the shared SQL text gSQL.
''' </summary>
Public Class cSuprimentoCaixa

    'Definição das Variáveis da Classe
    Private mEmpresa As Short
    Private mData As Date
    Private mPeriodo As Short
    Private mNumeroIlha As Short
    Private mCodigoComposicao As Short
    Private mValor As Decimal

    'Definição dos Objetos para Acesso ao Banco de Dados
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    'Definição das Propriedades do Objeto
    Public Property Empresa() As Short
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    Public Property Data() As Date
        Get
            Return mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property
    Public Property Periodo() As Short
        Get
            Return mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
        End Set
    End Property
    Public Property NumeroIlha() As Short
        Get
            Return mNumeroIlha
        End Get
        Set(ByVal Value As Short)
            mNumeroIlha = Value
        End Set
    End Property
    Public Property CodigoComposicao() As Short
        Get
            Return mCodigoComposicao
        End Get
        Set(ByVal Value As Short)
            mCodigoComposicao = Value
        End Set
    End Property
    Public Property Valor() As Decimal
        Get
            Return mValor
        End Get
        Set(ByVal Value As Decimal)
            mValor = Value
        End Set
    End Property

    'Rotina para Localizar uma chave
    'Retorno TRUE  --> A Chave Existe
    '        FALSE --> A Chave não Existe
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, _
                                    ByVal pData As Date, ByVal pPeriodo As Short, _
                                    ByVal pNumeroIlha As Short, ByVal pCodigoComposicao As Short) As Boolean

        'Declaração de Variáveis
        Dim xWhere As String

        'Inicializaçao das Variáveis
        LocalizarCodigo = False

        xWhere = " WHERE Empresa = " & pEmpresa
        xWhere = xWhere & " AND Data = " & PreparaData(pData)
        xWhere = xWhere & " AND Periodo = " & pPeriodo
        xWhere = xWhere & " AND [Numero da Ilha] = " & pNumeroIlha
        xWhere = xWhere & " AND [Codigo da Composicao] = " & pCodigoComposicao
        gSQL = PreparaSQL(xWhere, "")
        ' Top 1 with an immediate read, so on success the reader is already positioned for
        ' AtribuiValor.
        If Localizar(1, True) Then
            LocalizarCodigo = True
            AtribuiValor() 'Atribui o Registro Lido para o Objeto
        End If
        ' The reader and command are released here on both outcomes, before any further command is
        ' run on gConn.
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function
    'Rotina para Localizar a Chave Anterior
    'Retorno TRUE  --> Existe um registro anterior
    '        FALSE --> Este é o primeiro registro
    Public Function LocalizarAnterior() As Boolean

        'Declaração de Variáveis
        Dim xWhere As String
        Dim xAchei As Boolean

        'Inicialização das Variáveis
        xAchei = False
        LocalizarAnterior = False

        xWhere = " WHERE Empresa = " & mEmpresa
        ' Using <= keeps the current date in the result, so the current record itself can be found
        ' and the rows after it used.
        xWhere = xWhere & " AND Data <= " & PreparaData(mData)
        gSQL = PreparaSQL(xWhere, "ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, [Codigo da Composicao] DESC")
        ' Every row at or before the current date is scanned. If the current key is the last of
        ' them, the result is False and the object keeps its values.
        If Localizar(0, False) Then
            While drTabela.Read()
                If Not xAchei Then 'Ainda não encontrou o registro corrente
                    ' All four key fields must match the object's current values. Those values
                    ' come from an earlier locate, so this method steps relative to the record
                    ' last loaded.
                    If (drTabela("Data") = mData) And (drTabela("Periodo") = mPeriodo) And (drTabela("Numero da Ilha") = mNumeroIlha) And (drTabela("Codigo da Composicao") = mCodigoComposicao) Then
                        xAchei = True
                    End If
                Else 'Achou o registro Corrente agora então este é o registro anterior
                    LocalizarAnterior = True
                    Exit While
                End If
            End While
        End If
        If LocalizarAnterior Then 'Se está posicionado em um registro anterior Atribui o Registro Lido para o Objeto
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    'Rotina para Localizar a Chave Anterior
    'Retorno TRUE  --> Existe um registro anterior
    '        FALSE --> Este é o primeiro registro
    Public Function LocalizarAnteriorPerData() As Boolean

        'Declaração de Variáveis
        Dim xWhere As String
        Dim xAchei As Boolean

        'Inicialização das Variáveis
        xAchei = False
        LocalizarAnteriorPerData = False

        xWhere = " WHERE Empresa = " & mEmpresa
        xWhere = xWhere & " AND Data <= " & PreparaData(mData)
        gSQL = PreparaSQL(xWhere, "ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, [Codigo da Composicao] DESC")
        If Localizar(0, False) Then
            While drTabela.Read()
                If Not xAchei Then 'Ainda não encontrou o registro corrente
                    If (drTabela("Data") = mData) And (drTabela("Periodo") = mPeriodo) And (drTabela("Numero da Ilha") = mNumeroIlha) And (drTabela("Codigo da Composicao") = mCodigoComposicao) Then
                        xAchei = True
                    End If
                Else 'Achou o registro Corrente agora então este é o registro anterior
                    ' Rows that share the current date, shift and island are skipped whatever
                    ' their composition code. The stop is at the first row of the previous group
                    ' in descending order, which is the one with the highest composition code.
                    If (drTabela("Data") <> mData) Or (drTabela("Periodo") <> mPeriodo) Or (drTabela("Numero da Ilha") <> mNumeroIlha) Then
                        LocalizarAnteriorPerData = True
                        Exit While
                    End If
                End If
            End While
        End If
        If LocalizarAnteriorPerData Then 'Se está posicionado em um registro anterior Atribui o Registro Lido para o Objeto
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()
    End Function
    'Rotina para Localizar a Primeira Chave
    'Retorno TRUE  --> Existe um Primeiro Registro
    '        FALSE --> Não Existe registro de Movimento
    Public Function LocalizarPrimeiro() As Boolean

        'Declaração de Variáveis
        Dim xWhere As String

        'Inicialização das Variáveis
        LocalizarPrimeiro = False

        xWhere = " WHERE Empresa = " & mEmpresa
        ' Ascending order over the whole key gives the earliest date, shift, island and
        ' composition.
        gSQL = PreparaSQL(xWhere, "ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, [Codigo da Composicao] ASC")
        If Localizar(1, True) Then
            LocalizarPrimeiro = True
            AtribuiValor() 'Atribui o Registro Lido para o Objeto
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function
    'Rotina para Localizar a Próxima Chave
    'Retorno TRUE  --> Existe uma próxima chave
    '        FALSE --> Já está posicionado na última chave
    Function LocalizarProximo() As Boolean

        'Declaração de Variáveis
        Dim xWhere As String
        Dim xAchei As Boolean

        'Inicialização das Variáveis
        xAchei = False
        LocalizarProximo = False

        xWhere = " WHERE Empresa = " & mEmpresa
        xWhere = xWhere & " AND Data >= " & PreparaData(mData)
        gSQL = PreparaSQL(xWhere, "ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, [Codigo da Composicao] ASC")
        If Localizar(0, False) Then
            While drTabela.Read()
                If Not xAchei Then 'Ainda não encontrou o registro corrente
                    If (drTabela("Data") = mData) And (drTabela("Periodo") = mPeriodo) And (drTabela("Numero da Ilha") = mNumeroIlha) And (drTabela("Codigo da Composicao") = mCodigoComposicao) Then
                        xAchei = True
                    End If
                Else 'Achou o registro Corrente agora então este é o registro seguinte
                    LocalizarProximo = True
                    Exit While
                End If
            End While
        End If
        If LocalizarProximo Then 'Se está posicionado em um próximo regsitro Atribui o Registro Lido para o Objeto
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function
    'Rotina para Localizar a Próxima Chave
    'Retorno TRUE  --> Existe uma próxima chave
    '        FALSE --> Já está posicionado na última chave
    Function LocalizarProximoPerData() As Boolean

        'Declaração de Variáveis
        Dim xWhere As String
        Dim xAchei As Boolean

        'Inicialização das Variáveis
        xAchei = False
        LocalizarProximoPerData = False

        xWhere = " WHERE Empresa = " & mEmpresa
        xWhere = xWhere & " AND Data >= " & PreparaData(mData)
        gSQL = PreparaSQL(xWhere, "ORDER BY Data ASC, Periodo ASC, [Numero da Ilha] ASC, [Codigo da Composicao] ASC")
        If Localizar(0, False) Then
            While drTabela.Read()
                If Not xAchei Then 'Ainda não encontrou o registro corrente
                    If (drTabela("Data") = mData) And (drTabela("Periodo") = mPeriodo) And (drTabela("Numero da Ilha") = mNumeroIlha) And (drTabela("Codigo da Composicao") = mCodigoComposicao) Then
                        xAchei = True
                    End If
                Else 'Achou o registro Corrente agora então este é o registro seguinte
                    ' Rows that share the current date, shift and island are skipped. The stop is
                    ' at the first row of the next group, which is the one with the lowest
                    ' composition code.
                    If (drTabela("Data") <> mData) Or (drTabela("Periodo") <> mPeriodo) Or (drTabela("Numero da Ilha") <> mNumeroIlha) Then
                        LocalizarProximoPerData = True
                        Exit While
                    End If
                End If
            End While
        End If
        If LocalizarProximoPerData Then 'Se está posicionado em um próximo regsitro Atribui o Registro Lido para o Objeto
            AtribuiValor()
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function
    'Rotina para Localizar a Última Chave
    'Retorno TRUE  --> Existe o Último Registro
    '        FALSE --> Não Existe registro de Movimento
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean

        'Declaração de Variáveis
        Dim xWhere As String

        'Inicialização das Variáveis
        LocalizarUltimo = False

        xWhere = " WHERE Empresa = " & pEmpresa
        ' This method uses the company passed in, while the other navigation methods use the
        ' Empresa property.
        gSQL = PreparaSQL(xWhere, "ORDER BY Data DESC, Periodo DESC, [Numero da Ilha] DESC, [Codigo da Composicao] DESC")
        If Localizar(1, True) Then
            LocalizarUltimo = True
            AtribuiValor() 'Atribui o Registro Lido para o Objeto
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

    End Function

    'Rotina para Incluir Registro
    'Retorno TRUE  --> Inclusão Ok
    '        FALSE --> Erro durante inclusão de um registro
    Public Function Incluir() As Boolean

        'Inicilização da Variável de Retorno
        Incluir = False
        Try
            ' The value calls below must follow this column order.
            gSQL = "INSERT INTO SuprimentoCaixa ( Empresa, Data, Periodo, [Numero da Ilha], [Codigo da Composicao], "
            gSQL = gSQL & "Valor ) VALUES ( "
            sqlNumero(1, mEmpresa, ", ")
            sqlData(1, mData, ", ")
            sqlNumero(1, mPeriodo, ", ")
            sqlNumero(1, mNumeroIlha, ", ")
            sqlNumero(1, mCodigoComposicao, ", ")
            sqlValor(1, mValor, " )")
            cmd = New OleDbCommand(gSQL, gConn)
            ' True only when a row was written. On error a message is shown and False is returned.
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function
    'Rotina para Alterar um Registro
    'Retorno TRUE  --> Update Ok
    '        FALSE --> Erro durante alteração de um registro
    Public Function Alterar(ByVal pEmpresa As Short, _
                            ByVal pData As Date, ByVal pPeriodo As Short, _
                            ByVal pNumeroIlha As Short, ByVal pCodigoComposicao As Short) As Boolean

        'Inicilização da Variável de Retorno
        Alterar = False
        Try
            ' The SET list includes the key columns, so an update can move a record to a new key.
            ' The WHERE clause uses the old key passed in the parameters.
            gSQL = "UPDATE SuprimentoCaixa SET "
            ' In update mode the column text comes before the value. In insert mode the value
            ' comes first and the separator follows.
            sqlNumero(2, "Empresa = ", mEmpresa)
            sqlData(2, ", Data = ", mData)
            sqlNumero(2, ", Periodo = ", mPeriodo)
            sqlNumero(2, ", [Numero da Ilha] = ", mNumeroIlha)
            sqlNumero(2, ", [Codigo da Composicao] = ", mCodigoComposicao)
            sqlValor(2, ", Valor = ", mValor)
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Codigo da Composicao] = " & pCodigoComposicao
            cmd = New OleDbCommand(gSQL, gConn)
            ' False when no row matched the old key, not only on error.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function
    'Rotina para Excluir um Registro
    'Retorno TRUE  --> Delete Ok
    '        FALSE --> Erro durante exclusão de um registro
    Public Function Excluir(ByVal pEmpresa As Short, _
                            ByVal pData As Date, ByVal pPeriodo As Short, _
                            ByVal pNumeroIlha As Short, ByVal pCodigoComposicao As Short) As Boolean

        'Inicilização da Variável de Retorno
        Excluir = False
        Try
            gSQL = "DELETE FROM SuprimentoCaixa"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            gSQL = gSQL & " AND [Codigo da Composicao] = " & pCodigoComposicao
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
    ''' Removes every denomination for one company, date, shift and island. True if at least one row
    ''' was deleted.
    ''' </summary>
    Public Function ExcluirDataPer(ByVal pEmpresa As Short, _
                            ByVal pData As Date, ByVal pPeriodo As Short, _
                            ByVal pNumeroIlha As Short) As Boolean

        'Inicilização da Variável de Retorno
        ExcluirDataPer = False
        Try
            gSQL = "DELETE FROM SuprimentoCaixa"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Periodo = " & pPeriodo
            gSQL = gSQL & " AND [Numero da Ilha] = " & pNumeroIlha
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ExcluirDataPer = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    'Rotina para Montar um DataSet
    'Parâmetro --> SQL com a Seleção de Dados
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        'Declaração de Variáveis
        Dim xDS As New DataSet

        Try
            ' The adapter is kept in daTabela. On failure the message is shown and the function
            ' returns Nothing.
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(xDS, "SuprimentoCaixa")
            Return xDS
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

    'Função para preparar uma instrução SQL
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        ' Trim drops the trailing space left when no ordering is given.
        PreparaSQL = Trim("SELECT Empresa, Data, Periodo, [Numero da Ilha], [Codigo da Composicao], Valor FROM SuprimentoCaixa " & pCondicao & " " & pTipoOrdem)
    End Function
    'Função que cria e atualiza o OleDbDataReader para retornar uma seleção de Dados
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        'Declaração de Variáveis
        Dim xRetorno As Boolean
        Dim xTamSQL As Short

        'Inicialização de Variáveis
        xRetorno = False
        ' Len must fit in a Short. A query longer than 32767 characters raises an overflow here,
        ' before the Try.
        xTamSQL = Len(gSQL)
        If xQtdRegistro > 0 Then
            ' Inserts the row limit right after the first six characters, so gSQL must begin with
            ' SELECT. For example, with 1 the text "SELECT Empresa, ..." becomes "SELECT Top 1
            ' Empresa, ...". A value of zero or less leaves the query unlimited.
            gSQL = Mid(gSQL, 1, 6) + " Top " + CStr(xQtdRegistro) + Mid(gSQL, 7, xTamSQL - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If xLeRegistro Then
                If drTabela.Read Then 'faz a leitura do primeiro registro
                    xRetorno = True
                End If
            Else
                ' With no immediate read, success only means the reader opened. It may hold no
                ' rows, and the caller loops on Read.
                xRetorno = True
            End If
            ' Stays False when the query fails, after the message is shown. The reader is left
            ' open for the caller, who must close it and dispose cmd.
            AtualizaRecordset = xRetorno
        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    'Rotina para carregar o Registro Corrente para o Objeto
    Private Sub AtribuiValor()

        ' A null in any column cannot be converted to these property types, so the assignment
        ' fails on that row.
        Empresa = drTabela("Empresa")
        Data = drTabela("Data")
        Periodo = drTabela("Periodo")
        NumeroIlha = drTabela("Numero da Ilha")
        CodigoComposicao = drTabela("Codigo da Composicao")
        Valor = drTabela("Valor")

    End Sub
    'Rotina para Localizar um Registro para Consulta
    'Retorno TRUE  --> Consulta Ok
    '        FALSE --> Erro durante Consulta
    Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        'Inicilização da Variável de Retorno
        Localizar = False

        If AtualizaRecordset(xQtdRegistro, xLeRegistro) = True Then
            Localizar = True
        End If

    End Function

End Class
