Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cLocalizacaoProduto

	''' <summary>
	''' Current key. LocalizarAnterior and LocalizarProximo step from it, and Alterar writes it as
	''' the row's new key.
	''' </summary>
	Private mCodigo As Short
	Private mNome As String

	Private daTabela As OleDbDataAdapter
	Private drTabela As OleDbDataReader
	Private cmd As OleDbCommand
	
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
	
	''' <summary>
	''' Both columns are updated, so a row can be renumbered. pCodigo selects the existing row and
	''' mCodigo becomes its key: pCodigo 4 with mCodigo 7 moves record 4 to code 7.
	''' </summary>
	Public Function Alterar(ByVal pCodigo As Short) As Boolean
        Alterar = False
		Try
            gSQL = "UPDATE LocalizacaoProduto SET "
			sqlNumero(2, "Codigo = ", CStr(mCodigo))
            sqlTexto(2, ", Nome = ", mNome)
            gSQL = gSQL & " WHERE Codigo = " & pCodigo
			
            cmd = New OleDbCommand(gSQL, gConn)
			
			If cmd.ExecuteNonQuery > 0 Then
				Alterar = True
            End If
        Catch
            ' Unlike MontaDS and Localizar, this shows a fixed message instead of Err.Description,
            ' then returns False.
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
	End Function
	
	Public Function Excluir(ByVal pCodigo As Short) As Boolean
		Excluir = False
		Try
			gSQL = "DELETE FROM LocalizacaoProduto"
			gSQL = gSQL & " WHERE Codigo = " & pCodigo
			
            cmd = New OleDbCommand(gSQL, gConn)
			
			' Returns False when no row has this code, and no message is shown in that case.
			If cmd.ExecuteNonQuery > 0 Then
				Excluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
	End Function
	
	Public Function Incluir() As Boolean
		Incluir = False
		Try 
            gSQL = "INSERT INTO LocalizacaoProduto (" & " Codigo," & " Nome" & " )" & " VALUES ( "
			' The INSERT head is left in the shared gSQL, and these two helper calls run before it
			' is executed. They take mCodigo and mNome, so set both properties first.
			sqlNumero(1, CStr(mCodigo), ", ")
            sqlTexto(1, mNome, " )")
			
            cmd = New OleDbCommand(gSQL, gConn)
			
			If cmd.ExecuteNonQuery > 0 Then
				Incluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
	End Function
	
	Public Function LocalizarAnterior() As Boolean
		LocalizarAnterior = False
		
        ' Conditions here begin with a space. PreparaSQL's Trim removes only outer spaces, so a
        ' double space stays inside the query, which SQL ignores.
        Dim Condicao As String = " WHERE Codigo < " & mCodigo
        gSQL = PreparaSQL(Condicao, "ORDER BY Codigo DESC")
        ' Every caller passes these same arguments: limit to one row, read it, copy it into the
        ' properties, then close.
        If Localizar(1, True, True, True) Then
			LocalizarAnterior = True
		End If
	End Function
	
	Public Function LocalizarCodigo(ByVal pCodigo As Short) As Boolean
		LocalizarCodigo = False
		
        Dim Condicao As String = " WHERE Codigo = " & pCodigo
        gSQL = PreparaSQL(Condicao, "")
        If Localizar(1, True, True, True) Then
			LocalizarCodigo = True
		End If
	End Function
	
	Public Function LocalizarNome(ByVal pNome As String) As Boolean
		LocalizarNome = False
		
        gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(pNome), "")
        If Localizar(1, True, True, True) Then
			LocalizarNome = True
		End If
	End Function
	
	Public Function LocalizarPrimeiro() As Boolean
		LocalizarPrimeiro = False
		
        ' With no condition every code is a candidate, and ascending order with TOP 1 picks the
        ' smallest.
        gSQL = PreparaSQL("", "ORDER BY Codigo ASC")
        If Localizar(1, True, True, True) Then
			LocalizarPrimeiro = True
		End If
	End Function
	
	Public Function LocalizarProximo() As Boolean
		LocalizarProximo = False

        Dim Condicao As String = " WHERE Codigo > " & mCodigo
        gSQL = PreparaSQL(Condicao, "ORDER BY Codigo ASC")
        If Localizar(1, True, True, True) Then
			LocalizarProximo = True
		End If
	End Function
	
	Public Function LocalizarUltimo() As Boolean
		LocalizarUltimo = False
		
        ' Descending order with TOP 1 returns the highest code in the table, with no upper cap.
        gSQL = PreparaSQL("", "ORDER BY Codigo DESC")
        If Localizar(1, True, True, True) Then
			LocalizarUltimo = True
		End If
	End Function
	
	''' <summary>
	''' Fills the caller's query into a new DataSet under the table name LocalizacaoProduto. If the
	''' fill fails it shows the error and returns Nothing.
	''' </summary>
	Public Function MontaDS(ByVal pSQL As String) As DataSet
		Dim ds As New DataSet
		Try 
			daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "LocalizacaoProduto")
			MontaDS = ds
		Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
		Finally 
		End Try
	End Function
	
	Private Sub AtribuiValor()
		
        Codigo = drTabela("Codigo")
        Nome = drTabela("Nome")
	End Sub
	
	''' <summary>
	''' Each flag takes the lookup one step further. pQtdRegistro above 0 inserts Top n after the
	''' leading SELECT, so gSQL must start with it: "SELECT Codigo ..." becomes "SELECT Top 1 Codigo
	''' ...". pLeRegistro reads the first row, pAtribuiValor copies it, and pFecha releases the
	''' reader and command.
	''' </summary>
	Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Localizar = False

        Dim IPOS As Short
        IPOS = Len(gSQL)

        If pQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, IPOS - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader()

            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then AtribuiValor()
                End If
            Else
                ' Without a read, success means only that the query executed, whether or not it
                ' returned rows.
                Localizar = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' When pFecha is False the reader stays open in drTabela, so the caller must close it
            ' and dispose cmd.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try
	End Function
	
	''' <summary>
	''' Trim removes the trailing space when pTipoOrdem is empty. Callers put their own leading
	''' space in the condition.
	''' </summary>
	Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
		PreparaSQL = Trim("SELECT Codigo, Nome FROM LocalizacaoProduto " & pCondicao & " " & pTipoOrdem)
	End Function
End Class
