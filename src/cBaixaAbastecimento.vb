Option Strict Off
Option Explicit On

Imports CadastroDLL.FuncoesDiversas
Imports System.Data.OleDb

''' <summary>
''' Holds one BaixaAbastecimento row in private fields and moves it to and from the database through
''' the shared gConn connection and gSQL text. Rows are identified by the four values Empresa, Bico,
''' Data and Hora, which every WHERE clause in this class combines.
''' </summary>
Public Class cBaixaAbastecimento
    'Objeto para acesso ao Banco de Dados

    Private mEmpresa As Short 'local copy
    Private mBico As Short 'local copy
    ''' <summary>
    ''' Data and Hora are separate Date values, written through sqlData and sqlHora respectively.
    ''' Together with Empresa and Bico they form the key that every lookup, update and delete here
    ''' matches on.
    ''' </summary>
    Private mData As Date 'local copy
    Private mHora As Date 'local copy
    Private mTempoAbastecimento As String 'local copy
    Private mCodigoProduto As Short 'local copy
    Private mValorUnitario As Decimal 'local copy
    Private mQuantidade As Decimal 'local copy
    Private mValorTotal As Decimal 'local copy
    Private mNumeroAbastecimento As String 'local copy
    ''' <summary>
    ''' Encerrante is kept and written as text through sqlTexto, while EncerranteInicial is a
    ''' Decimal written through sqlValor.
    ''' </summary>
    Private mEncerrante As String 'local copy
    Private mStringAutomacao As String 'local copy
    Private mCodigoECF As Short 'local copy
    Private mNumeroCupom As Integer 'local copy
    ''' <summary>
    ''' AtribuiValor sets DataBaixa and HoraBaixa to a midnight default when their columns are null,
    ''' rather than keeping values from an earlier row.
    ''' </summary>
    Private mDataBaixa As Date 'local copy
    Private mHoraBaixa As Date 'local copy
    Private mDocumentoGerado As String 'local copy
    Private mComplementoDocumentoGerado As String 'local copy
    Private mValorDesconto As Decimal 'local copy
    Private mAcerto As Boolean 'local copy
    Private mEncerranteInicial As Decimal 'local copy
    Private mTipoCombustivel As String 'local copy
    Private mCodigoFuncionario As Short 'local copy
    Private mPeriodo As Short 'local copy
    ''' <summary>
    ''' Used only by MontaDS.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Localizar opens this reader and AtribuiValor reads the current row from it. It stays open
    ''' between calls when Localizar is told not to close it.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Each database method assigns a new command to this shared field, so a command left open by
    ''' Localizar is replaced by the next call.
    ''' </summary>
    Private cmd As OleDbCommand

    Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property
    Property Bico() As Short
        Get
            Bico = mBico
        End Get
        Set(ByVal Value As Short)
            mBico = Value
        End Set
    End Property
    Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property
    Property Hora() As Date
        Get
            Hora = mHora
        End Get
        Set(ByVal Value As Date)
            mHora = Value
        End Set
    End Property
    Property TempoAbastecimento() As String
        Get
            TempoAbastecimento = mTempoAbastecimento
        End Get
        Set(ByVal Value As String)
            mTempoAbastecimento = Value
        End Set
    End Property
    Property CodigoProduto() As Short
        Get
            CodigoProduto = mCodigoProduto
        End Get
        Set(ByVal Value As Short)
            mCodigoProduto = Value
        End Set
    End Property
    Property ValorUnitario() As Decimal
        Get
            ValorUnitario = mValorUnitario
        End Get
        Set(ByVal Value As Decimal)
            mValorUnitario = Value
        End Set
    End Property
    Property Quantidade() As Decimal
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal Value As Decimal)
            mQuantidade = Value
        End Set
    End Property
    Property ValorTotal() As Decimal
        Get
            ValorTotal = mValorTotal
        End Get
        Set(ByVal Value As Decimal)
            mValorTotal = Value
        End Set
    End Property
    Property NumeroAbastecimento() As String
        Get
            NumeroAbastecimento = mNumeroAbastecimento
        End Get
        Set(ByVal Value As String)
            mNumeroAbastecimento = Value
        End Set
    End Property
    Property Encerrante() As String
        Get
            Encerrante = mEncerrante
        End Get
        Set(ByVal Value As String)
            mEncerrante = Value
        End Set
    End Property
    Property StringAutomacao() As String
        Get
            StringAutomacao = mStringAutomacao
        End Get
        Set(ByVal Value As String)
            mStringAutomacao = Value
        End Set
    End Property
    Property CodigoECF() As Short
        Get
            CodigoECF = mCodigoECF
        End Get
        Set(ByVal Value As Short)
            mCodigoECF = Value
        End Set
    End Property
    Property NumeroCupom() As Integer
        Get
            NumeroCupom = mNumeroCupom
        End Get
        Set(ByVal Value As Integer)
            mNumeroCupom = Value
        End Set
    End Property
    Property DataBaixa() As Date
        Get
            DataBaixa = mDataBaixa
        End Get
        Set(ByVal Value As Date)
            mDataBaixa = Value
        End Set
    End Property
    Property HoraBaixa() As Date
        Get
            HoraBaixa = mHoraBaixa
        End Get
        Set(ByVal Value As Date)
            mHoraBaixa = Value
        End Set
    End Property
    Property DocumentoGerado() As String
        Get
            DocumentoGerado = mDocumentoGerado
        End Get
        Set(ByVal Value As String)
            mDocumentoGerado = Value
        End Set
    End Property
    Property ComplementoDocumentoGerado() As String
        Get
            ComplementoDocumentoGerado = mComplementoDocumentoGerado
        End Get
        Set(ByVal Value As String)
            mComplementoDocumentoGerado = Value
        End Set
    End Property
    Property ValorDesconto() As Decimal
        Get
            ValorDesconto = mValorDesconto
        End Get
        Set(ByVal Value As Decimal)
            mValorDesconto = Value
        End Set
    End Property
    Property Acerto() As Boolean
        Get
            Acerto = mAcerto
        End Get
        Set(ByVal Value As Boolean)
            mAcerto = Value
        End Set
    End Property
    Property EncerranteInicial() As Decimal
        Get
            EncerranteInicial = mEncerranteInicial
        End Get
        Set(ByVal Value As Decimal)
            mEncerranteInicial = Value
        End Set
    End Property
    Property TipoCombustivel() As String
        Get
            TipoCombustivel = mTipoCombustivel
        End Get
        Set(ByVal Value As String)
            mTipoCombustivel = Value
        End Set
    End Property
    Property CodigoFuncionario() As Short
        Get
            CodigoFuncionario = mCodigoFuncionario
        End Get
        Set(ByVal Value As Short)
            mCodigoFuncionario = Value
        End Set
    End Property
    Property Periodo() As Short
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
        End Set
    End Property

    Public Function Alterar(ByVal pEmpresa As Short, ByVal pBico As Short, ByVal pData As Date, ByVal pHora As Date) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE BaixaAbastecimento SET "
            ' In mode 2 each sql helper takes the column prefix first and the value second, and
            ' adds to gSQL. The first prefix has no comma and every later one starts with one,
            ' which keeps the SET list well formed.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", Bico = ", CStr(mBico))
            sqlData(2, ", Data = ", mData)
            sqlHora(2, ", Hora = ", mHora)
            sqlTexto(2, ", [Tempo de Abastecimento] = ", mTempoAbastecimento)
            sqlNumero(2, ", [Codigo do Produto] = ", CStr(mCodigoProduto))
            sqlValor(2, ", [Valor Unitario] = ", CStr(mValorUnitario))
            sqlValor(2, ", Quantidade = ", CStr(mQuantidade))
            sqlValor(2, ", [Valor Total] = ", CStr(mValorTotal))
            sqlTexto(2, ", [Numero do Abastecimento] = ", mNumeroAbastecimento)
            sqlTexto(2, ", Encerrante = ", mEncerrante)
            sqlTexto(2, ", [String da Automacao] = ", mStringAutomacao)
            sqlNumero(2, ", [Codigo da ECF] = ", CStr(mCodigoECF))
            sqlNumero(2, ", [Numero do Cupom] = ", CStr(mNumeroCupom))
            sqlData(2, ", [Data da Baixa] = ", mDataBaixa)
            sqlHora(2, ", [Hora da Baixa] = ", mHoraBaixa)
            sqlTexto(2, ", [Documento Gerado] = ", mDocumentoGerado)
            sqlTexto(2, ", [Complemento Documento Gerado] = ", mComplementoDocumentoGerado)
            sqlValor(2, ", [Valor do Desconto] = ", CStr(mValorDesconto))
            sqlBoolean(2, ", Acerto = ", mAcerto.ToString())
            sqlValor(2, ", [Encerrante Inicial] = ", mEncerranteInicial.ToString())
            sqlTexto(2, ", [Tipo de Combustivel] = ", mTipoCombustivel)
            sqlNumero(2, ", [Codigo do Funcionario] = ", mCodigoFuncionario.ToString())
            sqlNumero(2, ", Periodo = ", mPeriodo.ToString())
            ' The WHERE uses the parameters, not the fields. The old key finds the row, while the
            ' SET list may move it to the new key held in mEmpresa, mBico, mData and mHora.
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Bico = " & CStr(pBico)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Hora = " & PreparaHora(pHora)
            cmd = New OleDbCommand(gSQL, gConn)
            ' ExecuteNonQuery returns the number of affected rows. Zero means no row matched the
            ' key: that is logged and the result stays False.
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", "Err.Description", gSQL)
            End If
        Catch ex As Exception
            ' Any exception is logged with the SQL text and swallowed, so callers only ever see
            ' False.
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' The command created above is disposed here whether the update succeeded or not.
            cmd.Dispose()
        End Try
    End Function

    ' Método para Excluir o Registro 

    Public Function Excluir(ByVal pEmpresa As Short, ByVal pBico As Short, ByVal pData As Date, ByVal pHora As Date) As Boolean
        Excluir = False
        Try
            ' Deletes by the same four-part key as Alterar. A key that matches nothing returns
            ' False and is logged rather than raising an error.
            gSQL = "DELETE FROM BaixaAbastecimento"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Bico = " & CStr(pBico)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND Hora = " & PreparaHora(pHora)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", "Err.Description", gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ' Método Incluir 

    Public Function Incluir() As Boolean
        Incluir = False
        Try
            ' These column names must stay in the same order as the value calls below, because
            ' VALUES is matched to columns by position.
            gSQL = "INSERT INTO BaixaAbastecimento ( Empresa, Bico, Data, Hora, [Tempo de Abastecimento], "
            gSQL += "[Codigo do Produto], [Valor Unitario], Quantidade, [Valor Total], [Numero do Abastecimento], "
            gSQL += "Encerrante, [String da Automacao], [Codigo da ECF], [Numero do Cupom], [Data da Baixa], "
            gSQL += "[Hora da Baixa], [Documento Gerado], [Complemento Documento Gerado], [Valor do Desconto], Acerto, "
            gSQL += "[Encerrante Inicial], [Tipo de Combustivel], [Codigo do Funcionario], Periodo ) VALUES ( "
            ' In mode 1 the value comes first and the separator after it, the reverse of the mode
            ' 2 calls in Alterar. Every value except the last is followed by a comma.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mBico), ", ")
            sqlData(1, mData, ", ")
            sqlHora(1, mHora, ", ")
            sqlTexto(1, mTempoAbastecimento, ", ")
            sqlNumero(1, CStr(mCodigoProduto), ", ")
            sqlValor(1, CStr(mValorUnitario), ", ")
            sqlValor(1, CStr(mQuantidade), ", ")
            sqlValor(1, CStr(mValorTotal), ", ")
            sqlTexto(1, mNumeroAbastecimento, ", ")
            sqlTexto(1, mEncerrante, ", ")
            sqlTexto(1, mStringAutomacao, ", ")
            sqlNumero(1, CStr(mCodigoECF), ", ")
            sqlNumero(1, CStr(mNumeroCupom), ", ")
            sqlData(1, mDataBaixa, ", ")
            sqlHora(1, mHoraBaixa, ", ")
            sqlTexto(1, mDocumentoGerado, ", ")
            sqlTexto(1, mComplementoDocumentoGerado, ", ")
            sqlValor(1, CStr(mValorDesconto), ", ")
            sqlBoolean(1, mAcerto.ToString(), ", ")
            sqlValor(1, mEncerranteInicial.ToString(), ", ")
            sqlTexto(1, mTipoCombustivel, ", ")
            sqlNumero(1, mCodigoFuncionario.ToString(), ", ")
            ' The last value carries the closing parenthesis instead of a comma, which completes
            ' the statement.
            sqlNumero(1, mPeriodo.ToString(), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "Err.Description", gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ' Método para Localizar o Registro 

    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pBico As Short, ByVal pData As Date, ByVal pHora As Date) As Boolean
        Dim Condicao As String

        LocalizarCodigo = False
        ' The condition starts with a space and WHERE because PreparaSQL pastes it directly after
        ' the table name.
        Condicao = " WHERE Empresa = " & CStr(pEmpresa)
        Condicao = Condicao & " AND Bico = " & CStr(pBico)
        Condicao = Condicao & " AND Data = " & PreparaData(pData)
        Condicao = Condicao & " AND Hora = " & PreparaHora(pHora)
        gSQL = PreparaSQL(Condicao, "")
        ' These arguments ask Localizar for at most one row, to read it, copy it into the
        ' properties and close the reader. True means a matching row was found and loaded into
        ' this object.
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    ' Método MontaDS 

    Public Function MontaDS(ByVal pSQL As String) As DataSet
        ' Runs the caller's query, not gSQL, and fills a table named BaixaAbastecimento in a new
        ' DataSet. On failure the function result is never assigned, so the caller receives
        ' Nothing and must check for it.
        Dim DS As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(DS, "BaixaAbastecimento")
            MontaDS = DS
        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
        Finally
        End Try
    End Function

    ' Método AtribuiValor 

    Private Sub AtribuiValor()
        ' xLocal records which step was reached, so the log line names the column whose read or
        ' conversion failed. For example, xLocal=9 points at Valor Total.
        Dim xLocal As Short
        Try
            xLocal = 1
            ' Values come from the reader's current row by column name and are converted
            ' implicitly under Option Strict Off. Only the two Baixa columns are checked for
            ' DBNull, so a null in any other column throws at its step.
            Empresa = drTabela("Empresa")
            xLocal = 2
            Bico = drTabela("Bico")
            xLocal = 3
            Data = drTabela("Data")
            xLocal = 4
            Hora = drTabela("Hora")
            xLocal = 5
            TempoAbastecimento = drTabela("Tempo de Abastecimento")
            xLocal = 6
            CodigoProduto = drTabela("Codigo do Produto")
            xLocal = 7
            ValorUnitario = drTabela("Valor Unitario")
            xLocal = 8
            Quantidade = drTabela("Quantidade")
            xLocal = 9
            ValorTotal = drTabela("Valor Total")
            xLocal = 10
            NumeroAbastecimento = drTabela("Numero do Abastecimento")
            xLocal = 11
            Encerrante = drTabela("Encerrante")
            xLocal = 12
            StringAutomacao = drTabela("String da Automacao")
            xLocal = 13
            CodigoECF = drTabela("Codigo da ECF")
            xLocal = 14
            NumeroCupom = drTabela("Numero do Cupom")
            xLocal = 15
            ' A null date becomes the string 00:00:00, which converts to a Date holding midnight
            ' on the default date.
            If IsDBNull(drTabela("Data da Baixa")) Then
                DataBaixa = "00:00:00"
            Else
                DataBaixa = drTabela("Data da Baixa")
            End If
            xLocal = 16
            If IsDBNull(drTabela("Hora da Baixa")) Then
                HoraBaixa = "00:00:00"
            Else
                HoraBaixa = drTabela("Hora da Baixa")
            End If
            xLocal = 17
            DocumentoGerado = drTabela("Documento Gerado")
            xLocal = 18
            ComplementoDocumentoGerado = drTabela("Complemento Documento Gerado")
            xLocal = 19
            ValorDesconto = drTabela("Valor do Desconto")
            xLocal = 20
            Acerto = drTabela("Acerto")
            xLocal = 21
            EncerranteInicial = drTabela("Encerrante Inicial")
            xLocal = 22
            TipoCombustivel = drTabela("Tipo de Combustivel")
            xLocal = 23
            CodigoFuncionario = drTabela("Codigo do Funcionario")
            xLocal = 24
            Periodo = drTabela("Periodo")
        Catch ex As Exception
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & CStr(xLocal))
            ' Rethrowing lets Localizar's catch log the error again and set its result back to
            ' False, even though a row had been read.
            Throw
        End Try
    End Sub

    ' Método Localizar 

    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim Tamanho As Short
        Localizar = False
        ' The query must begin with the six letters SELECT, because Top n is spliced in right
        ' after them. For pQtdRegistro = 1, SELECT Empresa, ... becomes SELECT Top 1 Empresa, ....
        ' Zero or less leaves the row count unlimited.
        Tamanho = Len(gSQL)
        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, Tamanho - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()
            ' With pLeRegistro False, the reader is opened but not advanced and the result is
            ' True. The caller then reads drTabela itself, which only stays open when pFecha is
            ' also False.
            If pLeRegistro Then
                If drTabela.Read() Then
                    Localizar = True
                    If pAtribuiValor Then AtribuiValor()
                End If
            Else
                Localizar = True
            End If
        Catch ex As Exception
            ' Resets the result because the error may come from AtribuiValor after Read had
            ' already set it to True.
            Localizar = False
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' With pFecha False, both the reader and the command stay open in the fields until a
            ' later call replaces them.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function

    ' Método PreparaSQL 

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        ' Trim removes the trailing spaces left when pCondicao or pTipoOrdem is empty. The result
        ' always starts with SELECT, which Localizar relies on when it inserts Top.
        PreparaSQL = Trim("SELECT Empresa, Bico, Data, Hora, [Tempo de Abastecimento], [Codigo do Produto], " _
        & "[Valor Unitario], Quantidade, [Valor Total], [Numero do Abastecimento], Encerrante, [String da Automacao], " _
        & "[Codigo da ECF], [Numero do Cupom], [Data da Baixa], [Hora da Baixa], [Documento Gerado], [Complemento Documento Gerado], " _
        & "[Valor do Desconto], Acerto, [Encerrante Inicial], [Tipo de Combustivel], [Codigo do Funcionario], Periodo" _
        & " FROM BaixaAbastecimento" & " " & pCondicao & " " & pTipoOrdem)
    End Function
End Class
