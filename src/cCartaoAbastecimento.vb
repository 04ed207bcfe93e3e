' Holds one row of the CartaoAbastecimento table in five fields and moves it to and from the
' database as SQL text built in the shared gSQL and run on gConn. The finders hand a WHERE and
' ORDER BY to PreparaSQL. Localizar then adds TOP 1, reads the first row and lets AtribuiValor
' copy it into the fields. LocalizarAnterior, LocalizarProximo and LocalizarPrimeiro read Empresa
' and NumeroCartao from those fields, so a caller sets them or does a find first. The writers
' return True only when at least one row was affected.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Public Class cCartaoAbastecimento

    Private mEmpresa As Short
    Private mNumeroCartao As String
    Private mCodigoFuncionario As Short
    Private mPeriodo As Short
    Private mPosicaoRegistro As String

    ''' <summary>
    ''' These are shared by every method, so one instance runs one query at a time. drTabela is how
    ''' Localizar hands the current row to AtribuiValor.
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

    Public Property NumeroCartao() As String
        Get
            NumeroCartao = mNumeroCartao
        End Get
        Set(ByVal Value As String)
            mNumeroCartao = Value
        End Set
    End Property

    Public Property CodigoFuncionario() As Short
        Get
            CodigoFuncionario = mCodigoFuncionario
        End Get
        Set(ByVal Value As Short)
            mCodigoFuncionario = Value
        End Set
    End Property

    Public Property Periodo() As Short
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
        End Set
    End Property

    Public Property PosicaoRegistro() As String
        Get
            PosicaoRegistro = mPosicaoRegistro
        End Get
        Set(ByVal Value As String)
            mPosicaoRegistro = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes all five fields, the key columns included, over the row matched by the parameters. It
    ''' can therefore move a row to a new company or card number, since the WHERE does not use
    ''' mEmpresa or mNumeroCartao.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, _
                            ByVal pNumeroCartao As String) As Boolean

        Alterar = False

        Try
            ' The helper calls extend gSQL. In mode 2 the second argument is the text placed
            ' before the value, and each column after the first carries a leading comma.
            gSQL = "UPDATE CartaoAbastecimento SET "
            sqlNumero(2, "Empresa = ", mEmpresa.ToString)
            sqlTexto(2, ", [Numero do Cartao] = ", mNumeroCartao.ToString)
            sqlNumero(2, ", [Codigo do Funcionario] = ", mCodigoFuncionario.ToString)
            sqlNumero(2, ", Periodo = ", mPeriodo.ToString)
            sqlTexto(2, ", [Posicao do Registro] = ", mPosicaoRegistro.ToString)

            gSQL &= " WHERE Empresa = " & pEmpresa
            gSQL &= " AND [Numero do Cartao] = " & PreparaTexto(pNumeroCartao)

            cmd = New OleDbCommand(gSQL, gConn)
            ' Zero affected rows means no row matched the keys. That case is logged and the result
            ' stays False, as it does after a caught exception.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - condição inconsistente", "", gSQL)
            End If
            Exit Function

        Catch
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro Inesperado", Err.Description, gSQL)
            Exit Function

        Finally
            cmd.Dispose()
        End Try

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Function Excluir(ByVal pEmpresa As Short, _
                            ByVal pNumeroCartao As String) As Boolean
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        Excluir = False

        Try
            gSQL = "DELETE FROM CartaoAbastecimento"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND [Numero do Cartao] = " & PreparaTexto(pNumeroCartao)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - condição inconsistente", "", gSQL)
            End If
            Exit Function

        Catch
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro Inesperado.", Err.Description, gSQL)
            Exit Function

        Finally
            cmd.Dispose()
        End Try

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Deletes nothing. It overwrites [Posicao do Registro] on every row of the company with what
    ''' PreparaTexto gives for an empty string. A company with no cards affects zero rows and
    ''' returns False.
    ''' </summary>
    Public Function ExcluirTodosIdentFid(ByVal pEmpresa As Short) As Boolean
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        ExcluirTodosIdentFid = False

        Try
            gSQL = "UPDATE CartaoAbastecimento SET "
            sqlNumero(2, "[Posicao do Registro] = ", PreparaTexto(""))
            gSQL &= " WHERE Empresa = " & pEmpresa

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                ExcluirTodosIdentFid = True
            Else
                CriaLogRN(Me.GetType.Name & ":ExcluirTodosIdentFid - condição inconsistente", "", gSQL)
            End If
            Exit Function

        Catch
            CriaLogRN(Me.GetType.Name & ":ExcluirTodosIdentFid - Erro Inesperado", Err.Description, gSQL)
            Exit Function

        Finally
            cmd.Dispose()
        End Try

    End Function

    Public Function Incluir() As Boolean

        Incluir = False

        Try
            gSQL = "INSERT INTO CartaoAbastecimento ( Empresa, [Numero do Cartao], [Codigo do Funcionario], "
            gSQL &= "Periodo, [Posicao do Registro] ) VALUES ( "
            ' In mode 1 the second argument is the value and the third the text after it, the
            ' reverse of Alterar. That order lays out the commas and the closing parenthesis of
            ' VALUES.
            sqlNumero(1, Empresa.ToString, ", ")
            sqlTexto(1, NumeroCartao, ", ")
            sqlNumero(1, CodigoFuncionario.ToString, ", ")
            sqlNumero(1, Periodo.ToString, ", ")
            sqlTexto(1, PosicaoRegistro, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "", gSQL)
            End If
            Exit Function

        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro Inesperado", Err.Description, gSQL)
            Exit Function

        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes the largest card number strictly below mNumeroCartao in mEmpresa, by descending order
    ''' and TOP 1. The comparison is on text, so "10" comes before "9". With no earlier card the
    ''' fields keep their old values.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        Dim xWhere As String

        LocalizarAnterior = False

        xWhere = " WHERE Empresa = " & mEmpresa
        xWhere = xWhere & " AND [Numero do Cartao] < " & PreparaTexto(mNumeroCartao)
        gSQL = PreparaSQL(xWhere, "ORDER BY [Numero do Cartao] DESC")

        LocalizarAnterior = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' There is no ORDER BY, so when an employee has several cards the row returned is whichever
    ''' the database yields first.
    ''' </summary>
    Public Function LocalizarCodigoFuncionario(ByVal pEmpresa As Short, _
                                               ByVal pCodigoFuncionario As Short) As Boolean

        Dim xWhere As String

        LocalizarCodigoFuncionario = False

        xWhere = " WHERE Empresa = " & pEmpresa
        xWhere = xWhere & " AND [Codigo do Funcionario] = " & pCodigoFuncionario
        gSQL = PreparaSQL(xWhere, "")

        LocalizarCodigoFuncionario = Localizar(1, True, True, True)

    End Function

    Public Function LocalizarNumeroCartao(ByVal pEmpresa As Short, _
                                          ByVal pNumeroCartao As String) As Boolean

        Dim xWhere As String

        LocalizarNumeroCartao = False

        xWhere = " WHERE Empresa = " & pEmpresa
        xWhere = xWhere & " AND [Numero do Cartao] = " & PreparaTexto(pNumeroCartao)
        gSQL = PreparaSQL(xWhere, "")

        LocalizarNumeroCartao = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Reads the company from the mEmpresa field rather than a parameter, unlike LocalizarUltimo.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        Dim xWhere As String

        LocalizarPrimeiro = False

        xWhere = " WHERE Empresa = " & mEmpresa
        gSQL = PreparaSQL(xWhere, "ORDER BY [Numero do Cartao] ASC")

        LocalizarPrimeiro = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Mirrors LocalizarAnterior. Repeated calls walk the company's cards in ascending text order
    ''' until one returns False.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        Dim xWhere As String

        LocalizarProximo = False

        xWhere = " WHERE Empresa = " & mEmpresa
        xWhere = xWhere & " AND [Numero do Cartao] > " & PreparaTexto(mNumeroCartao)
        gSQL = PreparaSQL(xWhere, "ORDER BY [Numero do Cartao] ASC")

        LocalizarProximo = Localizar(1, True, True, True)

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        Dim xWhere As String

        LocalizarUltimo = False

        xWhere = " WHERE Empresa = " & pEmpresa
        gSQL = PreparaSQL(xWhere, "ORDER BY [Numero do Cartao] DESC")

        LocalizarUltimo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' The caller's SQL is run as given. On an error the function logs and returns Nothing, because
    ''' the result is assigned only after Fill.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet

        Dim ds As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "CartaoAbastecimento")
            MontaDS = ds
            Exit Function

        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
            Exit Function

        Finally
        End Try

    End Function

    ''' <summary>
    ''' xLocal records which of the five fields was being read when a conversion failed, and goes
    ''' into the log. Fields read before that point are already overwritten, and the error is
    ''' rethrown, so Localizar reports the row as not found. With Option Strict Off, a NULL column
    ''' fails the conversion to Short or String.
    ''' </summary>
    Private Sub AtribuiValor()

        Dim xLocal As Short
        Dim xErr As Exception

        Try
            xLocal = 1
            Empresa = drTabela.Item("Empresa")
            xLocal = 2
            NumeroCartao = drTabela.Item("Numero do Cartao")
            xLocal = 3
            CodigoFuncionario = drTabela.Item("Codigo do Funcionario")
            xLocal = 4
            Periodo = drTabela.Item("Periodo")
            xLocal = 5
            PosicaoRegistro = drTabela.Item("Posicao do Registro")

        Catch xErr
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Every caller passes 1, True, True, True. With pLeRegistro False it returns True without
    ''' reading, and with pFecha False the reader stays open in drTabela.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, _
                               ByVal pLeRegistro As Boolean, _
                               ByVal pAtribuiValor As Boolean, _
                               ByVal pFecha As Boolean) As Boolean

        Dim xTamanho As Short

        Localizar = False
        xTamanho = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Splits after the six characters of "SELECT" that PreparaSQL guarantees, so "SELECT
            ' Empresa, ..." becomes "SELECT Top 1 Empresa, ...".
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, xTamanho - 6)
        End If
        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True

                    If pAtribuiValor Then
                        Call AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
            Exit Function

        Catch
            ' A conversion error rethrown by AtribuiValor also lands here, so it is logged twice.
            ' The result is forced to False although it was already True.
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
            Localizar = False
            Exit Function

        Finally
            ' drTabela is Nothing when the first ExecuteReader fails, hence the check before
            ' Close.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Trim drops the trailing space left when pTipoOrdem is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, _
                                ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, [Numero do Cartao], [Codigo do Funcionario], Periodo, " & _
                          "[Posicao do Registro] " & _
                          "FROM CartaoAbastecimento " & _
                          pCondicao & " " & pTipoOrdem)
    End Function

End Class
