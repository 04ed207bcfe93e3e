Option Compare Binary
Option Explicit On 

Imports System.Data
Imports System.Data.OleDb

Public MustInherit Class cBaseCadastro

#Region "Atributos"

    'Propriedades da Tabela
    Private mCodigo As Short                                            'Conteudo do Campo "Codigo"
    Private mNome As String                                             'Conteudo do campo "Nome"

#End Region

#Region "Propriedades"

    Public Property Codigo() As Short                                   'Propriedade Codigo
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property

    Public Property Nome() As String                                    'Propriedade Nome
        Get
            Nome = mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property

#End Region

#Region "Metodos Abstrato"

    Protected NomeTabela As String   'Nome da tabela da classe filha

#End Region

    'Manipula a tabela fisica de dados
    Private daTabela As OleDbDataAdapter            'Data Adapter usado no carregamento do DataSet com dados do SQL (classe ADO.NET)
    Private drTabela As OleDbDataReader             'Recordset para montagem dos dados

    Private cmd As OleDb.OleDbCommand

    'Metodos Publicos da Classe
    'Altera um registro
    'Entrada: codigo a ser alterado
    'Saida: True se alterado  com sucesso, false caso contrario
    Public Function Alterar(ByVal pCodigo As Short) As Boolean
        'Inicializa o retorno
        Alterar = False
        Try
            gSQL = "UPDATE " & NomeTabela & " SET "
            sqlNumero(2, "Codigo = ", mCodigo)
            sqlTexto(2, ", Nome = ", mNome)

            gSQL = gSQL & " WHERE Codigo = " & pCodigo

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar", Err.Description, gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    'Exclui um registro
    'Entrada: codigo a ser excluido
    'Saida: True se excluido com sucesso, false caso contrario
    Public Function Excluir(ByVal pCodigo As Short) As Boolean

        'Inicializa o retorno
        Excluir = False

        Try
            gSQL = "DELETE FROM " & NomeTabela
            gSQL = gSQL & " WHERE Codigo = " & pCodigo
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Não foi possível excluir", Err.Description, gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ' Inclui um registro no banco de dados
    ' Entrada: atributos sa classe com os devidos valores
    ' Saida: True se incluido com sucesso, false caso contrario
    Public Function Incluir() As Boolean

        'Inicializa o retorno
        Incluir = False

        Try
            gSQL = "INSERT INTO " & NomeTabela & " ( Codigo, Nome ) VALUES ( "
            sqlNumero(1, mCodigo, ", ")
            sqlTexto(1, mNome, " )")

            'instancia os meus objetos
            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir", Err.Description, gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    'Localiza o registro anterior em relacao ao que esta carregado, se houver
    'Entrada: nenhuma
    'Saida: True se localizado e carrega os atributos com o registro encontrado
    Public Function LocalizarAnterior() As Boolean
        'Inicializa o retorno
        LocalizarAnterior = False

        'Prepara a instrucao SQL
        gSQL = PreparaSQL(" WHERE Codigo < " & mCodigo, "ORDER BY Codigo DESC")
        LocalizarAnterior = Localizar(1, True, True, True)
    End Function

    'Localiza um registro
    'Entrada: codigo
    'Saida: True se localizado, false caso contrario, carrega os atributos com o registro encontrado
    Public Function LocalizarCodigo(ByVal pCodigo As Short) As Boolean

        'Inicializa o retorno
        LocalizarCodigo = False

        'Prepara a instrucao se SQL
        gSQL = PreparaSQL(" WHERE Codigo = " & pCodigo, "")
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    'Localiza um registro
    'Entrada: nome
    'Saida: True se localizado, false caso contrario, carrega os atributos com o registro encontrado
    Public Function LocalizarNome(ByVal pNome As String) As Boolean

        'Inicializa o retorno
        LocalizarNome = False

        'Prepara a instrucao se SQL
        gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(pNome), "")
        LocalizarNome = Localizar(1, True, True, True)
    End Function

    ' Localiza o primeiro registro da tabela
    ' carrega os atributos com o registro encontrado
    ' Entrada: nenhuma
    ' Saida: True se localizar registro, false caso contrario
    Public Function LocalizarPrimeiro() As Boolean

        ' Inicializa o retorno
        LocalizarPrimeiro = False

        ' Prepara a instrucao se SQL
        gSQL = PreparaSQL("", "ORDER BY Codigo ASC")

        ' Tenta localizar o registro
        LocalizarPrimeiro = Localizar(1, True, True, True)
    End Function

    'Localiza o proximo registro em relacao ao que esta carregado, se houver
    'Entrada: nenhuma
    'Saida: True se localizado, false caso contrario, carrega os atributos com o registro encontrado
    Public Function LocalizarProximo() As Boolean
        'Inicializa o retorno
        LocalizarProximo = False

        'Prepara a instrucao de SQL
        gSQL = PreparaSQL(" WHERE Codigo > " & mCodigo, "ORDER BY Codigo ASC")
        LocalizarProximo = Localizar(1, True, True, True)
    End Function

    ' Localiza o ultimo registro da tabela
    ' carrega os atributos com o registro encontrado
    ' Entrada: nenhuma
    ' Saida: True se localizar registro, false caso contrario
    Public Function LocalizarUltimo() As Boolean

        ' Inicializa o retorno
        LocalizarUltimo = False

        ' Prepara a instrucao se SQL
        gSQL = PreparaSQL("", "ORDER BY Codigo DESC")

        ' Tenta localizar o registro
        LocalizarUltimo = Localizar(1, True, True, True)
    End Function

    'Construtor da Classe BaseCadastro
    Public Sub New()
        InicializaVariaveis()
    End Sub

    'Coloca o registro no DataSet
    'Entrada: SQL
    'Saida: DataSet preenchido com o resultado do banco de dados atraves do SQL
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        'Prepara os objetos
        Dim xDS As New DataSet

        Try
            'Carrega o DataSet com o resultado do SQL
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(xDS, NomeTabela)

            MontaDS = xDS '    Retorno da funcao

        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro inesperado", Err.Description, pSQL)
        Finally
        End Try
    End Function

#Region "Rotinas Privadas"

    Private Sub AtribuiValor()

        Codigo = drTabela.Item("Codigo")
        Nome = drTabela.Item("Nome")

    End Sub


#End Region

#Region "Metodos Virtuais"

    'Inicializa variaveis da classe
    Overridable Sub InicializaVariaveis()
        NomeTabela = "Grupo"
    End Sub

#End Region

    'Localizacao de Registro
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim vCont As Short

        'Inicializa o retorno
        Localizar = False

        vCont = CShort(Len(gSQL))

        'Monta SQL para numero de registros indicado (Sql server)
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, vCont - 6)
        End If

        Try
            'Confirma a existencia do registro
            cmd = New OleDbCommand(gSQL, gConn)

            'Executa a consulta
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True

                    'Refaz o AtribuiValor caso esteja configurado
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro inesperado", Err.Description, gSQL)
        Finally
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close() 'Fecha o objeto que manipula a tabela
                cmd.Dispose()       'Libera a area de memoria da variavel
            End If
        End Try
    End Function

    'Prepara o SQL
    'Entrada: condicao e o tipo de resultado da ordenacao
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
        'Permite parametros opcionais
        PreparaSQL = Trim("SELECT Codigo, Nome FROM " & NomeTabela & " " & xCondicao & " " & xTipoOrdem)

    End Function

End Class
