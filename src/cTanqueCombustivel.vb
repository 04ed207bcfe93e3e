Imports System.Windows.Forms

Public Class cTanqueCombustivel

    ''' <summary>
    ''' Empresa and NumeroTanque together form the key used by Alterar, Excluir and the lookups.
    ''' </summary>
    Private mEmpresa As Short
    Private mNumeroTanque As Short
    Private mTipoCombustivel As String
    Private mCapacidadeArmazenamento As Integer

    Private daTabela As OleDb.OleDbDataAdapter 
    Private drTabela As OleDb.OleDbDataReader 
    ''' <summary>
    ''' Shared by every method that runs a statement. Each creates a new command here and disposes
    ''' it before returning.
    ''' </summary>
    Private cmd As OleDb.OleDbCommand    

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property NumeroTanque() As Short
        Get
            NumeroTanque = mNumeroTanque
        End Get
        Set(ByVal Value As Short)
            mNumeroTanque = Value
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

    Public Property CapacidadeArmazenamento() As Integer
        Get
            CapacidadeArmazenamento = mCapacidadeArmazenamento
        End Get
        Set(ByVal Value As Integer)
            mCapacidadeArmazenamento = Value
        End Set
    End Property

    ''' <summary>
    ''' WHERE uses the two arguments while SET writes the current properties, so both key parts can
    ''' change in one update. Example: arguments 1 and 2 with NumeroTanque 4 renumber tank 2 of
    ''' company 1 to tank 4. Returns True only if a row was affected.
    ''' </summary>
    Public Function Alterar( nEmpresa as Short, nNumeroTanque as Short ) As Boolean
        ' Descricao: Alterar um registro da tabelas 
        Try

            gSQL = "UPDATE Tanque_Combustivel SET "
            sqlNumero ( 2, "Empresa = ", mEmpresa )
            sqlNumero ( 2, ", [Numero do Tanque] = ", mNumeroTanque )
            sqlTexto  ( 2, ", [Tipo de Combustivel] = ", mTipoCombustivel )
            sqlNumero ( 2, ", [Capacidade de Armazenamento] = ", mCapacidadeArmazenamento )

            gSQL = gSQL & " WHERE Empresa = " & nEmpresa 
            gSQL = gSQL & " AND [Numero do Tanque] = " & nNumeroTanque

            cmd=New OleDb.OleDbCommand( gSQL, gConn )
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes by the arguments, not by the loaded properties, which stay unchanged. No matching
    ''' row gives False.
    ''' </summary>
    Public Function Excluir( nEmpresa as Short, nNumeroTanque as Short ) As Boolean
        ' Descricao: Excluir um registro da tabelas
        Try

            gSQL = "DELETE FROM Tanque_Combustivel"

            gSQL = gSQL & " WHERE Empresa = " & nEmpresa 
            gSQL = gSQL & " AND [Numero do Tanque] = " & nNumeroTanque

            cmd=New OleDb.OleDbCommand( gSQL, gConn )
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
    ''' The helper calls must keep the order of the column list, and the last one passes " )" to
    ''' close VALUES. Errors are shown and reported as False.
    ''' </summary>
    Public Function Incluir() As Boolean
        ' Descricao: Incluir um registro na tabelas 
        Try
            gSQL = "INSERT INTO Tanque_Combustivel ( Empresa, [Numero do Tanque], [Tipo de Combustivel], [Capacidade de Armazenamento] ) VALUES ( "
            sqlNumero( 1, mEmpresa, ", " )
            sqlNumero( 1, mNumeroTanque, ", " )
            sqlTexto ( 1, mTipoCombustivel, ", " )
            sqlNumero( 1, mCapacidadeArmazenamento, " )" )

            cmd=New OleDb.OleDbCommand( gSQL, gConn )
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
    ''' Stays within the company currently loaded in Empresa and loads the nearest lower tank
    ''' number. With tanks 1, 2 and 5 and tank 2 loaded, tank 1 is loaded. With tank 1 loaded, the
    ''' result is False and the fields are kept.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        ' Descrição: Localizar Código Anterior
        LocalizarAnterior = False

        Dim lSQLParam As String  = " WHERE Empresa = " & mEmpresa
        lSQLParam = lSQLParam & " AND [Numero do Tanque] < " & mNumeroTanque
        gSQL = PreparaSQL( lSQLParam, "ORDER BY [Numero do Tanque] DESC" )
        LocalizarAnterior = Localizar()

    End Function

    ''' <summary>
    ''' Requires an exact match on both key parts. On failure the previous values remain, since
    ''' AtribuiValor runs only after a row is read.
    ''' </summary>
    Public Function LocalizarCodigo( nEmpresa As Short, nNumeroTanque as Short ) As Boolean
        ' Descrição: Localizar Código
        LocalizarCodigo = False

        Dim lSQLParam As String  = " WHERE Empresa = " & nEmpresa
        lSQLParam = lSQLParam & " AND [Numero do Tanque] = " & nNumeroTanque
        gSQL = PreparaSQL( lSQLParam, "" )
        LocalizarCodigo = Localizar()
 
    End Function

    ''' <summary>
    ''' Takes the company from Empresa, not from an argument, so Empresa must be set before the
    ''' call. Tank numbers of zero or below are skipped.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        ' Descrição: Localizar Primeiro Registro
        LocalizarPrimeiro = False

        Dim lSQLParam As String  = " WHERE Empresa = " & mEmpresa
        lSQLParam += " AND [Numero do Tanque] > 0"
        gSQL = PreparaSQL( lSQLParam, "ORDER BY [Numero do Tanque] ASC" )
        LocalizarPrimeiro = Localizar()

    End Function

    ''' <summary>
    ''' With no direction given, ORDER BY sorts ascending, so the lowest-numbered tank of that
    ''' company holding the fuel type is loaded. The fuel text passes through PreparaTexto before it
    ''' is joined into the condition.
    ''' </summary>
    Public Function LocalizarPrimeiroTanqueComb( pEmpresa as Short, pTipoCombustivel as String ) As Boolean
        ' Descricao: Localizar Primeiro da Tabela Tanque de Combustivel
        LocalizarPrimeiroTanqueComb = False

        Dim lSQLParam as String = " WHERE Empresa = " & pEmpresa
        lSQLParam = lSQLParam & " AND [Tipo de Combustivel] = " & PreparaTexto( pTipoCombustivel )
        gSQL=PreparaSQL(lSQLParam, "ORDER BY [Numero do Tanque]" )

        LocalizarPrimeiroTanqueComb = Localizar()

    End Function

    ''' <summary>
    ''' Loads the next higher tank number within the loaded company. Past the last tank it returns
    ''' False and leaves the fields as they were.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        ' Descrição: Localizar Próximo Registro
        LocalizarProximo = False

        Dim lSQLParam As String = " WHERE Empresa = " & mEmpresa
        lSQLParam = lSQLParam & " AND [Numero do Tanque] > " & mNumeroTanque
        gSQL = PreparaSQL( lSQLParam, "ORDER BY [Numero do Tanque] ASC" )
        LocalizarProximo = Localizar()

    End Function

    ''' <summary>
    ''' Unlike the other navigation methods, the company comes from the argument. Tank numbers of
    ''' 9999 and above are excluded, and the highest remaining one is loaded.
    ''' </summary>
    Public Function LocalizarUltimo( nEmpresa as Short) As Boolean
        ' Descrição: Localizar Último Registro
        LocalizarUltimo = False

        Dim lSQLParam As String = " WHERE Empresa = " & nEmpresa
        lSQLParam = lSQLParam & " AND [Numero do Tanque] < " & 9999
        gSQL = PreparaSQL( lSQLParam, "ORDER BY [Numero do Tanque] DESC" )
        LocalizarUltimo = Localizar()

    End Function

    ''' <summary>
    ''' Fills a table named Tanque_Combustivel in a new DataSet from pSQL. On failure the error is
    ''' shown and Nothing is returned.
    ''' </summary>
    Public Function MontaDS(pSQL As String) As DataSet
        ' -----------------------------------------------------------------------------------
        ' Funcao..: MontaDS
        ' Objetivo: Montar o DataSet da Tabela
        ' -----------------------------------------------------------------------------------
        Dim ds As New DataSet()

        Try
            daTabela=New OleDb.OleDbDataAdapter( pSQL, gConn )
            daTabela.Fill(ds,"Tanque_Combustivel")

            MontaDS = ds

        Catch
            MessageBox.Show ( Err.Description, "Erro: MontaDS", _
                              MessageBoxButtons.OK, MessageBoxIcon.Error )
        Finally
        End Try

    End Function
 
    ''' <summary>
    ''' Copies the current reader row into the properties. A DBNull column fails the implicit
    ''' conversion, and the exception reaches the caller of Localizar.
    ''' </summary>
    Private Sub AtribuiValor()

        Empresa = drTabela("Empresa")
        NumeroTanque = drTabela("Numero do Tanque")
        TipoCombustivel = drTabela("Tipo de Combustivel")
        CapacidadeArmazenamento = drTabela("Capacidade de Armazenamento")

    End Sub

    Private Function AtualizaRecordset(xQtdRegistro as Short) As Boolean

        Dim xTamSQL as Short
        AtualizaRecordset = False
        
        xTamSQL = Len(gSQL)
        If xQtdRegistro > 0 Then
            ' Inserts " TOP n" after the first six characters, "SELECT", which PreparaSQL always
            ' produces. For n = 1 the query becomes "SELECT TOP 1 Empresa, ...".
            gSQL = Mid( gSQL, 1, 6 ) & " TOP " & xQtdRegistro & Mid( gSQL, 7, xTamSQL - 6 )
        End If

        Try 
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If drTabela.Read() Then
                AtualizaRecordset = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Always limits the query to one row. The Finally closes the reader and disposes the command
    ''' on every path, so AtribuiValor must read the row before it runs.
    ''' </summary>
    Private Function Localizar() As Boolean

        Localizar = False

        Try
            If AtualizaRecordset(1) = True Then
                Localizar = True
                AtribuiValor()
            End If
        Finally
            If Not drTabela Is Nothing Then drTabela.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try

    End Function

    Private Function PreparaSQL(xCondicao as String, xTipoOrdem as String) As String
        
        ' Trim removes the trailing space when no ordering is given, as in LocalizarCodigo.
        PreparaSQL = Trim( "SELECT Empresa, [Numero do Tanque], [Tipo de Combustivel], [Capacidade de Armazenamento] " & _
                           "FROM Tanque_Combustivel " & _
                           xCondicao & " " & _
                           xTipoOrdem )

    End Function

End Class
