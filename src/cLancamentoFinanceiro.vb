Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cLancamentoFinanceiro

    '
    ' Dimensionamento das Variaveis de Classe
    '
    Private mCodigo As Short
    Private mNome As String
    Private mContaDebito As String
    Private mContaCredito As String
    Private mCodigoPrograma As Short
    Private mInformaNumeroDocumento As Boolean
    Private mInformaComplemento As Boolean
    Private mNomePlanoDebito As Boolean
    Private mNomePlanoCredito As Boolean
    Private mHistoricoPadrao As Short


    '
    ' Dimensionamento das Variáveis de Acesso a Dados
    '
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand


    '
    ' Redefinições das Propriedades da Classe
    '

    '
    ' Campo: Codigo
    '
    Public Property Codigo As Short
        Get
            Codigo = mCodigo
        End Get

        Set(Value As Short)
            mCodigo = Value
        End Set
    End Property

    '
    ' Campo: Nome
    '
    Public Property Nome As String
        Get
            Nome = mNome
        End Get

        Set(Value As String)
            mNome = Value
        End Set
    End Property

    '
    ' Campo: ContaDebito
    '
    Public Property ContaDebito As String
        Get
            ContaDebito = mContaDebito
        End Get

        Set(Value As String)
            mContaDebito = Value
        End Set
    End Property

    '
    ' Campo: ContaCredito
    '
    Public Property ContaCredito As String
        Get
            ContaCredito = mContaCredito
        End Get

        Set(Value As String)
            mContaCredito = Value
        End Set
    End Property

    '
    ' Campo: CodigoPrograma
    '
    Public Property CodigoPrograma As Short
        Get
            CodigoPrograma = mCodigoPrograma
        End Get

        Set(Value As Short)
            mCodigoPrograma = Value
        End Set
    End Property

    '
    ' Campo: InformaNumeroDocumento
    '
    Public Property InformaNumeroDocumento As Boolean
        Get
            InformaNumeroDocumento = mInformaNumeroDocumento
        End Get

        Set(Value As Boolean)
            mInformaNumeroDocumento = Value
        End Set
    End Property

    '
    ' Campo: InformaComplemento
    '
    Public Property InformaComplemento As Boolean
        Get
            InformaComplemento = mInformaComplemento
        End Get

        Set(Value As Boolean)
            mInformaComplemento = Value
        End Set
    End Property

    '
    ' Campo: NomePlanoDebito
    '
    Public Property NomePlanoDebito As Boolean
        Get
            NomePlanoDebito = mNomePlanoDebito
        End Get

        Set(Value As Boolean)
            mNomePlanoDebito = Value
        End Set
    End Property

    '
    ' Campo: NomePlanoCredito
    '
    Public Property NomePlanoCredito As Boolean
        Get
            NomePlanoCredito = mNomePlanoCredito
        End Get

        Set(Value As Boolean)
            mNomePlanoCredito = Value
        End Set
    End Property

    '
    ' Campo: HistoricoPadrao
    '
    Public Property HistoricoPadrao As Short
        Get
            HistoricoPadrao = mHistoricoPadrao
        End Get

        Set(Value As Short)
            mHistoricoPadrao = Value
        End Set
    End Property

    '
    ' Atualiza a Tabela com os Dados Informados na Classe
    '
    Public Function Alterar(pCodigo As Short) As Boolean
        Dim bRetorno As Boolean = False

        Try
            ' Prepara o SQL de Atualizacao
            gSQL = "UPDATE LancamentoFinanceiro SET "
            sqlNumero(2, "Codigo = ", mCodigo)
            sqlTexto(2, ", Nome = ", mNome)
            sqlTexto(2, ", [Conta de Debito] = ", mContaDebito)
            sqlTexto(2, ", [Conta de Credito] = ", mContaCredito)
            sqlNumero(2, ", [Codigo do Programa] = ", mCodigoPrograma)
            sqlBoolean(2, ", [Informa Numero do Documento] = ", mInformaNumeroDocumento)
            sqlBoolean(2, ", [Informa Complemento] = ", mInformaComplemento)
            sqlBoolean(2, ", [Nome do Plano Debito] = ", mNomePlanoDebito)
            sqlBoolean(2, ", [Nome do Plano Credito] = ", mNomePlanoCredito)
            sqlNumero(2, ", [Historico Padrao] = ", mHistoricoPadrao)
            gSQL = gSQL & " WHERE Codigo = " & CStr(pCodigo)

            ' Executa a Atualizacao
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                bRetorno = True
            End If

        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Stop)

        Finally
            cmd.Dispose()

        End Try

        Return bRetorno
    End Function

    '
    ' Apaga o Registro do Banco de Dados
    '
    Public Function Excluir(pCodigo As Short) As Boolean
        Dim bRetorno As Boolean = False

        Try
            ' Prepara o SQL de Exclusao
            gSQL = "DELETE FROM LancamentoFinanceiro"
            gSQL = gSQL & " WHERE Codigo = " & CStr(pCodigo)

            ' Executa a Exclusao
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                bRetorno = True
            End If

        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Stop)

        Finally
            cmd.Dispose()

        End Try

        Return bRetorno
    End Function

    '
    ' Inclui um registro com os dados informados na Classe
    '
    Public Function Incluir() As Boolean
        Dim bRetorno As Boolean = False

        Try
            ' Prepara o SQL de Inclusao
            gSQL = "INSERT INTO LancamentoFinanceiro ( Codigo, Nome, [Conta de Debito],"
            gSQL = gSQL & " [Conta de Credito], [Codigo do Programa], [Informa Numero do Documento],"
            gSQL = gSQL & " [Informa Complemento], [Nome do Plano Debito], [Nome do Plano Credito],"
            gSQL = gSQL & " [Historico Padrao] ) VALUES ( "
            sqlNumero(1, mCodigo, ", ")
            sqlTexto(1, mNome, ", ")
            sqlTexto(1, mContaDebito, ", ")
            sqlTexto(1, mContaCredito, ", ")
            sqlNumero(1, mCodigoPrograma, ", ")
            sqlBoolean(1, mInformaNumeroDocumento, ", ")
            sqlBoolean(1, mInformaComplemento, ", ")
            sqlBoolean(1, mNomePlanoDebito, ", ")
            sqlBoolean(1, mNomePlanoCredito, ", ")
            sqlNumero(1, mHistoricoPadrao, " )")

            ' Executa a Inclusao
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                bRetorno = True
            End If

        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Stop)

        Finally
            cmd.Dispose()

        End Try

        Return bRetorno
    End Function

    '
    'Carrega os Dados do Registro Anterior
    '
    Public Function LocalizarAnterior() As Boolean
        Dim bRetorno As Boolean = False

        ' Prepara o SQL de Consulta
        Dim cCondicao As String = " WHERE Codigo < " & mCodigo
        gSQL = PreparaSQL(cCondicao, "ORDER BY Codigo DESC")

        ' Executa a Consulta
        If Localizar(1) Then
            bRetorno = True
        End If

        Return bRetorno
    End Function

    '
    ' Carrega os Dados do Registro com o Codigo Informado
    '
    Public Function LocalizarCodigo(pCodigo As Short) As Boolean
        Dim bRetorno As Boolean = False

        ' Prepara o SQL de Consulta
        Dim cCondicao As String = " WHERE Codigo = " & pCodigo
        gSQL = PreparaSQL(cCondicao, "")

        ' Executa a Consulta
        If Localizar(1) Then
            bRetorno = True
        End If

        Return bRetorno
    End Function

    '
    ' Carrega os Dados do Registro com o CodigoPrograma Informado
    '
    Public Function LocalizarCodigoPrograma(pCodigoPrograma As Short) As Boolean
        Dim bRetorno As Boolean = False

        ' Prepara o SQL de Consulta
        Dim cCondicao As String = " WHERE [Codigo do Programa] = " & pCodigoPrograma
        gSQL = PreparaSQL(cCondicao, "")

        ' Executa a Consulta
        If Localizar(1) Then
            bRetorno = True
        End If

        Return bRetorno
    End Function

    '
    ' Carrega os Dados do Registro com o Nome Informado
    '
    Public Function LocalizarNome(pNome As String) As Boolean
        Dim bRetorno As Boolean = False

        ' Prepara o SQL de Consulta
        Dim cCondicao As String = " WHERE Nome = " & PreparaTexto(pNome)
        gSQL = PreparaSQL(cCondicao, "")

        ' Executa a Consulta
        If Localizar(1) Then
            bRetorno = True
        End If

        Return bRetorno
    End Function

    '
    ' Carrega os Dados do Registro com o Menor Codigo
    '
    Public Function LocalizarPrimeiro() As Boolean
        Dim bRetorno As Boolean = False

        ' Prepara o SQL de Consulta
        gSQL = PreparaSQL("", "ORDER BY Codigo ASC")

        ' Executa a Consulta
        If Localizar(1) Then
            bRetorno = True
        End If

        Return bRetorno
    End Function

    '
    ' Carrega os Dados do Próximo Registro
    '
    Public Function LocalizarProximo() As Boolean
        Dim bRetorno As Boolean = False

        ' Prepara o SQL de Consulta
        Dim cCondicao As String = " WHERE Codigo > " & mCodigo
        gSQL = PreparaSQL(cCondicao, "ORDER BY Codigo ASC")

        ' Executa a Consulta
        If Localizar(1) Then
            bRetorno = True
        End If

        Return bRetorno
    End Function

    '
    ' Carrega os Dados do Registro com o Maior Codigo
    '
    Public Function LocalizarUltimo() As Boolean
        Dim bRetorno As Boolean = False

        ' Prepara o SQL de Consulta
        gSQL = PreparaSQL("", "ORDER BY Codigo DESC")

        ' Executa a Consulta
        If Localizar(1) Then
            bRetorno = True
        End If

        Return bRetorno
    End Function

    '
    ' Retorna um Dataset
    '
    Public Function MontaDS(pSQL As String) As DataSet
        Dim dsTemp As New DataSet

        Try

            ' Monta o Dataset
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(dsTemp, "LancamentoFinanceiro")

            Return dsTemp

        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Stop)

        Finally

        End Try
    End Function

    '
    ' Retorna o Proximo Codigo
    '
    Public Function ProximoCodigo() As Integer
        Dim xProximoCodigo As Integer = 1

        ' Prepara o SQL de Consulta
        gSQL = "SELECT Codigo FROM LancamentoFinanceiro ORDER BY Codigo DESC"

        ' Executa a Consulta
        If Localizar(1, True, False, False) Then
            xProximoCodigo = drTabela("Codigo") + 1
        End If

        If drTabela IsNot Nothing Then drTabela.Close()
        cmd.Dispose()

        Return xProximoCodigo
    End Function


    '
    ' Rotinas Privadas da Classe
    '


    '
    ' Atribui Valor aos Dados Internos da Classe
    '
    Private Sub AtribuiValor()
        Codigo = drTabela.Item("Codigo")
        Nome = drTabela.Item("Nome")
        ContaDebito = drTabela.Item("Conta de Debito")
        ContaCredito = drTabela.Item("Conta de Credito")
        CodigoPrograma = drTabela.Item("Codigo do Programa")
        InformaNumeroDocumento = drTabela.Item("Informa Numero do Documento")
        InformaComplemento = drTabela.Item("Informa Complemento")
        NomePlanoDebito = drTabela.Item("Nome do Plano Debito")
        NomePlanoCredito = drTabela.Item("Nome do Plano Credito")
        HistoricoPadrao = drTabela.Item("Historico Padrao")

    End Sub

    '
    ' Executa o SQL e Retorna o Conteudo para Atributos da Classe
    '
    Private Function Localizar(pQtdRegistro As Short, Optional pLeRegistro As Boolean = True, Optional pAtribuiValor As Boolean = True, Optional pFecha As Boolean = True) As Boolean
        Dim j As Short
        Dim mRetorno As Boolean = False

        ' Ajusta o Comando SQL
        j = Len(gSQL)
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, j - 6)
        End If

        Try

            ' Executa a Consulta
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            ' Atribui os Valores aos Atributos da Classe
            If pLeRegistro Then
                If drTabela.Read Then
                    mRetorno = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                mRetorno = True
            End If

            Return mRetorno

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Stop)

        Finally
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If

        End Try
    End Function

    '
    ' Prepara os SQLs de Acesso a Tabela
    '
    Private Function PreparaSQL(pCondicao As String, pTipoOrdem As String) As String
        Dim strTemp As String

        strTemp = Trim("SELECT Codigo, Nome, [Conta de Debito], [Conta de Credito], [Codigo do Programa], [Informa Numero do Documento], [Informa Complemento], [Nome do Plano Debito], [Nome do Plano Credito], [Historico Padrao]" &
            " FROM LancamentoFinanceiro " &
            pCondicao & " " &
            pTipoOrdem)

        Return strTemp
    End Function

End Class
