Option Explicit On 
Option Strict On

Imports CadastroDLL.FuncoesDiversas
Imports System.Data.Oledb

''' <summary>
''' Records which table rows were synchronised to the cloud database. It uses gConnNuvem, and errors
''' go to CriaLogRN instead of message boxes, so callers only see False or an empty result.
''' </summary>
Public Class cIntegracaoNuvem
    ''' <summary>
    ''' Backing fields for the properties. The five fields from Empresa to TipoOperacao together
    ''' form the key that the WHERE clauses of Alterar, Excluir and LocalizarCodigo match on.
    ''' </summary>
    Private mEmpresa As Short
    Private mData As Date
    Private mNomeTabela As String
    Private mChaveAcesso As String
    Private mTipoOperacao As String
    ''' <summary>
    ''' Date.MinValue here stands for a null [Integrado Em]. Alterar writes DBNull for it, and
    ''' AtribuiValor reads a null back as this same value.
    ''' </summary>
    Private mIntegradoEm As Date
    '
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Shared by Localizar and AtribuiValor: Localizar opens the reader and AtribuiValor reads the
    ''' current row from it. Every method reuses cmd, so only one call can run at a time on an
    ''' instance.
    ''' </summary>
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand
    '
    Public Property Empresa() As Integer
        Get
            Empresa = mEmpresa
        End Get
        Set(Value As Integer)
            ' Stored as Short. CShort throws OverflowException for values outside -32768 to 32767.
            mEmpresa = CShort(Value)
        End Set
    End Property
    '
    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(Value As Date)
            mData = Value
        End Set
    End Property
    '
    Public Property NomeTabela() As String
        Get
            NomeTabela = mNomeTabela
        End Get
        Set(Value As String)
            mNomeTabela = Value
        End Set
    End Property
    '
    Public Property ChaveAcesso() As String
        Get
            ChaveAcesso = mChaveAcesso
        End Get
        Set(Value As String)
            mChaveAcesso = Value
        End Set
    End Property
    '
    Public Property TipoOperacao() As String
        Get
            TipoOperacao = mTipoOperacao
        End Get
        Set(Value As String)
            mTipoOperacao = Value
        End Set
    End Property
    '
    Public Property IntegradoEm() As Date
        Get
            IntegradoEm = mIntegradoEm
        End Get
        Set(Value As Date)
            mIntegradoEm = Value
        End Set
    End Property
    '
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNomeTabela As String, ByVal pChaveAcesso As String, ByVal pTipoOperacao As String) As Boolean
        Alterar = False
        Try
            ' SET takes the new values from the properties, while WHERE takes the old key from the
            ' parameters. A row's key columns can therefore be changed in one call.
            gSQL = "UPDATE IntegracaoNuvem SET Empresa = ?, Data = ?, [Nome da Tabela] = ?, [Chave de Acesso] = ?, [Tipo de Operacao] = ?, [Integrado Em] = ?"
            gSQL = gSQL & " WHERE Empresa = ? AND Data = ? AND [Nome da Tabela] = ? AND [Chave de Acesso] = ? AND [Tipo de Operacao] = ?"
            cmd = New OleDbCommand(gSQL, gConnNuvem)
            ' OLE DB binds parameters to each ? by position, not by name. These six must be added
            ' in SET order and before the five key parameters.
            cmd.Parameters.AddWithValue("@Empresa", mEmpresa)
            cmd.Parameters.AddWithValue("@Data", mData)
            cmd.Parameters.AddWithValue("@NomeTabela", mNomeTabela)
            cmd.Parameters.AddWithValue("@ChaveAcesso", mChaveAcesso)
            cmd.Parameters.AddWithValue("@TipoOperacao", mTipoOperacao)
            cmd.Parameters.AddWithValue("@IntegradoEm", If(mIntegradoEm = Date.MinValue, CObj(DBNull.Value), CObj(mIntegradoEm)))
            cmd.Parameters.AddRange(ParametrosChave(pEmpresa, pData, pNomeTabela, pChaveAcesso, pTipoOperacao))
            ' True when at least one row matched the old key. When no row matches, the call is
            ' logged and returns False.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Alterar - Erro ao alterar registro.", "", gSQL)
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function
    '
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNomeTabela As String, ByVal pChaveAcesso As String, ByVal pTipoOperacao As String) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM IntegracaoNuvem"
            ' Removes every row that matches all five key values.
            gSQL = gSQL & " WHERE Empresa = ? AND Data = ? AND [Nome da Tabela] = ? AND [Chave de Acesso] = ? AND [Tipo de Operacao] = ?"
            cmd = New OleDbCommand(gSQL, gConnNuvem)
            cmd.Parameters.AddRange(ParametrosChave(pEmpresa, pData, pNomeTabela, pChaveAcesso, pTipoOperacao))
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Excluir - Erro ao excluir registro.", "", gSQL)
            End If
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function
    '
    ' The five key columns of a row, in the order of the WHERE of Alterar and Excluir.
    Private Function ParametrosChave(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNomeTabela As String, ByVal pChaveAcesso As String, ByVal pTipoOperacao As String) As OleDbParameter()
        ' The names are only labels. The order must match the five ? in the WHERE, and each
        ' value's type comes from its argument.
        Return New OleDbParameter() {New OleDbParameter("@pEmpresa", pEmpresa), New OleDbParameter("@pData", pData), _
            New OleDbParameter("@pNomeTabela", pNomeTabela), New OleDbParameter("@pChaveAcesso", pChaveAcesso), _
            New OleDbParameter("@pTipoOperacao", pTipoOperacao)}
    End Function
    '
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO IntegracaoNuvem ( Empresa, Data, [Nome da Tabela], "
            gSQL = gSQL & "[Chave de Acesso], [Tipo de Operacao], [Integrado Em] ) VALUES ( "
            ' Each call adds one value to the statement, in the column order of the list above,
            ' followed by its separator. The last call passes " )" to close the VALUES list.
            Call sqlNumero(1, mEmpresa.ToString, ", ")
            Call sqlDataHora(1, mData.ToString, ", ")
            Call sqlTexto(1, mNomeTabela, ", ")
            Call sqlTexto(1, mChaveAcesso, ", ")
            Call sqlTexto(1, mTipoOperacao, ", ")
            Call sqlDataHora(1, mIntegradoEm.ToString, " )")
            cmd = New OleDbCommand(gSQL, gConnNuvem)
            ' Zero rows affected is logged but raises nothing, and the result stays False.
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                Call CriaLogRN(Me.GetType.Name & ":Incluir - Erro ao incluir registro.", "Err.Description", gSQL)
            End If
            '
        Catch
            Call CriaLogRN(Me.GetType.Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try
    End Function
    '
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pData As Date, ByVal pNomeTabela As String, ByVal pChaveAcesso As String, ByVal pTipoOperacao As String) As Boolean
        ' Only the WHERE is built here. PreparaSQL adds the SELECT in front, and Localizar then
        ' adds Top 1.
        Dim xSQL As String = ""
        '
        LocalizarCodigo = False
        ' All five columns must match. Data is compared with its time, as Incluir stores it.
        xSQL = xSQL & " WHERE Empresa = " & pEmpresa
        xSQL = xSQL & " AND Data = " & PreparaDataHora(pData)
        xSQL = xSQL & " AND [Nome da Tabela] = " & PreparaTexto(pNomeTabela)
        xSQL = xSQL & " AND [Chave de Acesso] = " & PreparaTexto(pChaveAcesso)
        xSQL = xSQL & " AND [Tipo de Operacao] = " & PreparaTexto(pTipoOperacao)
        ' No ORDER BY is given. The condition starts with a space, so the text reads "... FROM
        ' IntegracaoNuvem  WHERE Empresa = ...".
        gSQL = PreparaSQL(xSQL, "")
        ' Reads one row, loads it into the fields, then closes the reader.
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function
    '
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            ' pSQL runs unchanged. The filled table is named IntegracaoNuvem whatever the query
            ' reads, and the adapter stays in daTabela.
            daTabela = New OleDbDataAdapter(pSQL, gConnNuvem)
            daTabela.Fill(ds, "IntegracaoNuvem")
            MontaDS = ds
        Catch
            Call CriaLogRN(Me.GetType.Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
            ' After an error this returns an empty DataSet, never Nothing, so callers can read
            ' Tables without a null check.
            ds = New DataSet
            MontaDS = ds
        Finally
        End Try
    End Function
    '
    Private Sub AtribuiValor()
        ' xLocal records which column was being read (1 to 6, in order) so the log shows the
        ' failing step. Fields read before the failure keep their new values.
        Dim xLocal As Short
        '
        Try
            xLocal = 1
            ' Goes through the Empresa setter, so a value outside the Short range throws here
            ' while xLocal is 1.
            Empresa = CInt(drTabela.Item("Empresa"))
            xLocal = 2
            Data = CDate(drTabela.Item("Data"))
            xLocal = 3
            ' CStr throws InvalidCastException on a null in these text columns, so the log shows
            ' that column's step number.
            NomeTabela = CStr(drTabela.Item("Nome da Tabela"))
            xLocal = 4
            ChaveAcesso = CStr(drTabela.Item("Chave de Acesso"))
            xLocal = 5
            TipoOperacao = CStr(drTabela.Item("Tipo de Operacao"))
            xLocal = 6
            If IsDBNull(drTabela.Item("Integrado Em")) Then
                ' A time-only CDate carries the date 1 January of year 1. A null therefore reads
                ' the same as an unset Date.
                IntegradoEm = CDate("00:00:00")
            Else
                IntegradoEm = CDate(drTabela.Item("Integrado Em"))
            End If
        Catch ex As Exception
            ' Logs the failing step, then rethrows with the original stack. Localizar catches the
            ' error, logs it again and returns False, even though a row was found.
            Call CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & xLocal)
            Throw
        End Try
    End Sub
    '
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim xLen As Short
        '
        Localizar = False
        ' CShort throws OverflowException if gSQL is longer than 32767 characters. This happens
        ' before the Try, so the exception reaches the caller.
        xLen = CShort(Len(gSQL))
        If pQtdRegistro > 0 Then
            ' Same "SELECT" prefix rule as in cIntegracaoCaixa. PreparaSQL supplies the SELECT.
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, xLen - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConnNuvem)
            drTabela = cmd.ExecuteReader()
            ' With pLeRegistro False the query only has to run, and the result is True without any
            ' row being read.
            If pLeRegistro Then
                If drTabela.Read Then
                    ' Only the first row is read. With Top 1 from LocalizarCodigo there is at most
                    ' one.
                    Localizar = True
                    If pAtribuiValor Then
                        Call AtribuiValor()
                    End If
                End If
            Else
                Localizar = True
            End If
            '
        Catch
            Localizar = False
            Call CriaLogRN(Me.GetType.Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' With pFecha False the reader and command stay open, so later reads can go through
            ' drTabela. LocalizarCodigo always passes True.
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
    End Function
    '
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim xSQL As String
        '
        xSQL = Trim("SELECT Empresa, Data, [Nome da Tabela], [Chave de Acesso], [Tipo de Operacao], [Integrado Em] FROM IntegracaoNuvem " & pCondicao & " " & pTipoOrdem)
        PreparaSQL = xSQL
    End Function
End Class
