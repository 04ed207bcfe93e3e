Imports System.Windows.Forms

Public Class cTabelaProventoDesconto

    'local variable(s) to hold property value(s)
    Private mCodigo As Short
    Private mNome As String
    Private mPercentual As Decimal
    Private mValor As Decimal
    Private mFracao As String
    Private mProventoouDesconto As String
    Private mBaseparaCalculo As String
    Private mAutomatico As Boolean

    ''' <summary>
    ''' Holds the adapter created by the most recent MontaDS call. Each call replaces it with a new
    ''' adapter bound to the query it was given.
    ''' </summary>
    Private daTabela As OleDb.OleDbDataAdapter 
    ''' <summary>
    ''' Opened by AtualizaRecordset and left on the first row so AtribuiValor can copy it. Localizar
    ''' closes it afterwards.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader 
    ''' <summary>
    ''' Shared by every method that runs a statement. Each one creates a new command here and
    ''' disposes it before returning.
    ''' </summary>
    Private cmd As OleDb.OleDbCommand    

    Public Property Codigo() As Short
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property

    Public Property Nome() As String
        Get
            Nome = mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property

    Public Property Percentual() As Decimal
        Get
            Percentual = mPercentual
        End Get
        Set(ByVal Value As Decimal)
            mPercentual = Value
        End Set
    End Property

    Public Property Valor() As Decimal
        Get
            Valor = mValor
        End Get
        Set(ByVal Value As Decimal)
            mValor = Value
        End Set
    End Property

    Public Property Fracao() As String
        Get
            Fracao = mFracao
        End Get
        Set(ByVal Value As String)
            mFracao = Value
        End Set
    End Property

    Public Property ProventoouDesconto() As String
        Get
            ProventoouDesconto = mProventoouDesconto
        End Get
        Set(ByVal Value As String)
            mProventoouDesconto = Value
        End Set
    End Property

    Public Property BaseparaCalculo() As String
        Get
            BaseparaCalculo = mBaseparaCalculo
        End Get
        Set(ByVal Value As String)
            mBaseparaCalculo = Value
        End Set
    End Property

    Public Property Automatico() As Boolean
        Get
            Automatico = mAutomatico
        End Get
        Set(ByVal Value As Boolean)
            mAutomatico = Value
        End Set
    End Property

    ''' <summary>
    ''' Looks up the row whose Codigo equals nCodigo. On success every property is overwritten with
    ''' that row. On failure the current values are kept, because AtribuiValor runs only after a row
    ''' was read.
    ''' </summary>
    Public Function LocalizarCodigo( nCodigo As Short ) As Boolean
        ' -----------------------------------------------------------------------------------
        ' Funcao..: LocalizarCodigo
        ' Objetivo: Localizar o Codigo
        ' -----------------------------------------------------------------------------------
        LocalizarCodigo = False
     
        ' Example: nCodigo 12 gives " WHERE Codigo = 12", and PreparaSQL turns it into the full
        ' SELECT with no ORDER BY.
        Dim lSQLParam As String = " WHERE Codigo = " & nCodigo
        gSQL=PreparaSQL( lSQLParam, "" )
        LocalizarCodigo = Localizar(1)

    End Function

    ''' <summary>
    ''' Navigation is relative to the Codigo currently loaded, so a record must have been located,
    ''' or Codigo set, first. Sorting descending and keeping only the first row gives the nearest
    ''' lower code. Example: with codes 3, 5 and 8 and 5 loaded, the result is 3. With 3 loaded
    ''' nothing is found and False is returned.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        ' -----------------------------------------------------------------------------------
        ' Funcao..: LocalizarAnterior
        ' Objetivo: Localizar o Codigo Anterior
        ' -----------------------------------------------------------------------------------
        LocalizarAnterior = False
     
        Dim lSQLParam As String = " WHERE Codigo < " & mCodigo 
        gSQL=PreparaSQL( lSQLParam, "ORDER BY Codigo DESC" )
        LocalizarAnterior = Localizar(1)

    End Function
 
    ''' <summary>
    ''' The name passes through PreparaTexto before it is joined into the condition. Only an exact
    ''' equality match is found, and when several rows share the name, the first row the reader
    ''' returns is loaded.
    ''' </summary>
    Public Function LocalizarNome( nNome As String ) As Boolean
        ' -----------------------------------------------------------------------------------
        ' Funcao..: LocalizarNome
        ' Objetivo: Localizar o Nome
        ' -----------------------------------------------------------------------------------
        LocalizarNome = False

        gSQL = PreparaSQL( " WHERE Nome = " & PreparaTexto( nNome ), "" )
        LocalizarNome = Localizar(1)

    End Function

    ''' <summary>
    ''' Codes of zero or below are never reached by this search. Ascending order plus TOP 1 selects
    ''' the smallest positive code.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean

        ' -----------------------------------------------------------------------------------
        ' Funcao..: LocalizarPrimeiro
        ' Objetivo: Localizar o Primeiro Registro da tabela
        ' -----------------------------------------------------------------------------------
        LocalizarPrimeiro = False
     
        Dim lSQLParam As String  = " WHERE Codigo > 0"
        gSQL=PreparaSQL( lSQLParam, "ORDER BY Codigo ASC" )
        LocalizarPrimeiro = Localizar(1)

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior: it loads the smallest code greater than the loaded one. With 8
    ''' loaded among 3, 5 and 8, the result is False and the fields stay on 8.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        ' -----------------------------------------------------------------------------------
        ' Funcao..: LocalizarProximo
        ' Objetivo: Localizar o Proximo Codigo
        ' -----------------------------------------------------------------------------------
        LocalizarProximo = False

        Dim lSQLParam As String  = " WHERE Codigo > " & mCodigo
        gSQL=PreparaSQL( lSQLParam, "ORDER BY Codigo ASC" )
        LocalizarProximo = Localizar(1)

    End Function

    ''' <summary>
    ''' The bound excludes codes of 9999 and above, so the highest code below it is loaded.
    ''' </summary>
    Public Function LocalizarUltimo() As Boolean
        ' -----------------------------------------------------------------------------------
        ' Funcao..: LocalizarUltimo
        ' Objetivo: Localizar o Ultimo Codigo
        ' -----------------------------------------------------------------------------------
        LocalizarUltimo  = False

        Dim lSQLParam As String  = " WHERE Codigo < " & 9999
        gSQL=PreparaSQL( lSQLParam, "ORDER BY Codigo DESC" )
        LocalizarUltimo = Localizar(1)
        
    End Function

    ''' <summary>
    ''' Builds the INSERT from the current property values. Each sql helper gets mode 1, the value
    ''' and the text that follows it, and the calls must stay in the same order as the column list.
    ''' Returns True only when the provider reports at least one affected row. On any error the
    ''' message is shown and False is returned.
    ''' </summary>
    Public Function Incluir() As Boolean
        ' Descricao: Incluir um registro na tabelas 
        Try

            gSQL = "INSERT INTO Tabela_Provento_Desconto ( Codigo, Nome, Percentual, Valor, Fracao, "
            gSQL = gSQL & "[Provento ou Desconto], [Base para Calculo], Automatico ) VALUES ( "
            sqlNumero ( 1, mCodigo, ", " )
            sqlTexto  ( 1, mNome, ", " )
            sqlValor  ( 1, mPercentual, ", " )
            sqlValor  ( 1, mValor, ", " )
            sqlTexto  ( 1, mFracao, ", " )
            sqlTexto  ( 1, mProventoouDesconto, ", " )
            sqlTexto  ( 1, mBaseparaCalculo, ", " )
            ' The last helper receives " )" instead of a comma, so the VALUES list is closed.
            sqlBoolean( 1, mAutomatico, " )" )
 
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
    ''' nCodigo picks the existing row while mCodigo is written into it, so the key itself can
    ''' change: with nCodigo 3 and Codigo 7, row 3 becomes row 7. In mode 2 the helpers get the
    ''' "column =" prefix first, and every prefix after the first starts with a comma to separate
    ''' the assignments.
    ''' </summary>
    Public Function Alterar( nCodigo As Short ) As Boolean
        ' Descricao: Alterar um registro da tabelas 
        Try

            gSQL = "UPDATE Tabela_Provento_Desconto SET "
            sqlNumero ( 2, "Codigo = ", mCodigo )
            sqlTexto  ( 2, ", Nome = ", mNome )
            sqlValor  ( 2, ", Percentual = ", mPercentual )
            sqlValor  ( 2, ", Valor = ", mValor )
            sqlTexto  ( 2, ", Fracao = ", mFracao )
            sqlTexto  ( 2, ", [Provento ou Desconto] = ", mProventoouDesconto )
            sqlTexto  ( 2, ", [Base para Calculo] = ", mBaseparaCalculo )
            sqlBoolean( 2, ", Automatico = ", mAutomatico )

            gSQL = gSQL & " WHERE Codigo = " & nCodigo 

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
    ''' Deletes by the nCodigo argument only, and the loaded properties are not cleared. A code with
    ''' no row gives False without an error.
    ''' </summary>
    Public Function Excluir( nCodigo As Short ) As Boolean
        ' Descricao: Excluir um registro da tabelas
        Try

            gSQL = "DELETE FROM Tabela_Provento_Desconto"

            gSQL = gSQL & " WHERE Codigo = " & nCodigo 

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
    ''' Runs pSQL as given and fills a table named Tabela_Provento_Desconto in a new DataSet. If the
    ''' query fails, the error is shown and the function returns Nothing.
    ''' </summary>
    Public Function MontaDS(pSQL As String) As DataSet
        ' -----------------------------------------------------------------------------------
        ' Funcao..: MontaDS
        ' Objetivo: Montar o DataSet da Tabela
        ' -----------------------------------------------------------------------------------
        Dim ds As New DataSet()

        Try
            daTabela=New OleDb.OleDbDataAdapter( pSQL, gConn )
            daTabela.Fill(ds,"Tabela_Provento_Desconto")

            MontaDS = ds

        Catch
            MessageBox.Show ( Err.Description, "Erro: MontaDS", _
                              MessageBoxButtons.OK, MessageBoxIcon.Error )
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Trim drops the trailing space left when xTipoOrdem is empty. The statement always starts
    ''' with "SELECT", which AtualizaRecordset relies on when it inserts TOP.
    ''' </summary>
    Private Function PreparaSQL(xCondicao as String, xTipoOrdem as String) As String

        PreparaSQL = Trim("SELECT Codigo, Nome, Percentual, Valor, Fracao, [Provento ou Desconto], [Base para Calculo], Automatico FROM Tabela_Provento_Desconto " & xCondicao & " " & xTipoOrdem)
    
    End Function

    Private Function AtualizaRecordset(xQtdRegistro as Short) As Boolean

        Dim xTamSQL as Short
        AtualizaRecordset = False
        
        xTamSQL = Len(gSQL)
        If xQtdRegistro > 0 Then
            ' Example: with xQtdRegistro 1, "SELECT Codigo, Nome ..." becomes "SELECT" & " TOP 1"
            ' & " Codigo, Nome ...", since Mid from position 7 keeps the space after SELECT. A
            ' value of zero or less sends gSQL unchanged. gSQL itself is rewritten, so it still
            ' holds the limited query afterwards.
            gSQL = Mid( gSQL, 1, 6 ) & " TOP " & xQtdRegistro & Mid( gSQL, 7, xTamSQL - 6 )
        End If

        Try 
            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' The reader is not closed here. After a successful Read it stays on the first row for
            ' AtribuiValor. Errors are shown and reported as False.
            drTabela = cmd.ExecuteReader()

            If drTabela.Read() Then
                AtualizaRecordset = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' The reader's Object values are converted implicitly through the property setters. A DBNull
    ''' in any column fails that conversion, and the exception passes through Localizar, which has
    ''' no Catch, to the caller.
    ''' </summary>
    Private Sub AtribuiValor()

        Codigo = drTabela("Codigo")
        Nome = drTabela("Nome")
        Percentual = drTabela("Percentual")
        Valor = drTabela("Valor")
        Fracao = drTabela("Fracao")
        ProventoouDesconto = drTabela("Provento ou Desconto")
        BaseparaCalculo = drTabela("Base para Calculo")
        Automatico = drTabela("Automatico")

    End Sub

    ''' <summary>
    ''' Each call in this class passes 1, so only the first row of the ordered query is ever read.
    ''' The Finally closes the reader and disposes the command even if AtribuiValor throws, so
    ''' AtribuiValor must copy the row before that point.
    ''' </summary>
    Private Function Localizar(xQtdRegistro as Short) As Boolean

        Localizar = False

        Try
            If AtualizaRecordset(xQtdRegistro) = True Then
                Localizar = True
                AtribuiValor()
            End If
        Finally
            If drTabela IsNot Nothing Then drTabela.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try

    End Function

End Class
