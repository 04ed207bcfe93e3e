Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cLocalCobranca
	
	Private mCodigo As Short
	Private mNome As String

	Private daTabela As OleDbDataAdapter
	''' <summary>
	''' Holds the reader opened by AtualizaRecordset; Localizar closes it after AtribuiValor has
	''' copied the row's columns.
	''' </summary>
	Private drTabela As OleDbDataReader

	''' <summary>
	''' Every command method shares this one field and disposes it in Finally or in Localizar, so
	''' calls on one instance must not overlap.
	''' </summary>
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
	''' Returns True and loads Codigo and Nome when a row with this key exists. On False the
	''' properties keep their earlier values because AtribuiValor is never reached.
	''' </summary>
	Public Function LocalizarCodigo(ByVal nCodigo As Short) As Boolean
		LocalizarCodigo = False
		
        Dim Condicao As String = "WHERE Codigo = " & nCodigo
        gSQL = PreparaSQL(Condicao, "")
		If Localizar Then
			LocalizarCodigo = True
		End If
	End Function
	
	Public Function LocalizarAnterior() As Boolean
		LocalizarAnterior = False
		
        ' mCodigo must hold a loaded key. With mCodigo = 5 this selects codes below 5 in
        ' descending order, and the TOP 1 added later keeps only the nearest one, such as 4.
        Dim Condicao As String = "WHERE Codigo < " & mCodigo
        gSQL = PreparaSQL(Condicao, "ORDER BY Codigo DESC")
        If Localizar Then
			LocalizarAnterior = True
		End If
	End Function
	
	Public Function LocalizarNome(ByVal nNome As String) As Boolean
		LocalizarNome = False
		
        ' The name passes through PreparaTexto before it enters the condition. The comparison is
        ' equality, so only an exact name is found.
        Dim Condicao As String = "WHERE Nome = " & PreparaTexto(nNome)
        gSQL = PreparaSQL(Condicao, "")
        If Localizar Then
			LocalizarNome = True
		End If
	End Function
	
	Public Function LocalizarPrimeiro() As Boolean
		LocalizarPrimeiro = False
		
        ' Codes of 0 or below are never found by this query.
        Dim Condicao As String = "WHERE Codigo > " & 0
        gSQL = PreparaSQL(Condicao, "ORDER BY Codigo ASC")
        If Localizar Then
			LocalizarPrimeiro = True
		End If
	End Function
	
	Public Function LocalizarProximo() As Boolean
		LocalizarProximo = False
		
        Dim Condicao As String = "WHERE Codigo > " & mCodigo
        gSQL = PreparaSQL(Condicao, "ORDER BY Codigo ASC")
        If Localizar Then
			LocalizarProximo = True
		End If
	End Function
	
	Public Function LocalizarUltimo() As Boolean
		LocalizarUltimo = False
		
        ' Codes of 9999 and above are excluded, so the row found is the highest code below 9999.
        Dim Condicao As String = "WHERE Codigo < " & 9999
        gSQL = PreparaSQL(Condicao, "ORDER BY Codigo DESC")
        If Localizar Then
			LocalizarUltimo = True
		End If
	End Function
	
	Public Function Incluir() As Boolean
		Incluir = False
		Try 
			' The statement is built in the shared gSQL, and the two helper calls run before it is
			' executed. Nothing else may reassign gSQL between this line and the command below.
			gSQL = "INSERT INTO Local_Cobrancas (" & " Codigo," & " Nome" & " )" & " VALUES ( "
			sqlNumero(1, CStr(mCodigo), ", ")
			sqlTexto(1, mNome, " )")
			
            cmd = New OleDbCommand(gSQL, gConn)
			' Returns True only when the insert reports an affected row. Errors appear in a
			' message box, and the function returns False instead of throwing.
			If cmd.ExecuteNonQuery > 0 Then
				Incluir = True
			End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
	End Function
	
	Public Function Alterar(ByVal nCodigo As Short) As Boolean
		Alterar = False
		Try 
			gSQL = "UPDATE Local_Cobrancas SET "
			' Only Nome is updated. The row is picked by the nCodigo argument, not by mCodigo.
			sqlTexto(2, "Nome = ", mNome)
			gSQL = gSQL & " WHERE Codigo = " & nCodigo
			
            cmd = New OleDbCommand(gSQL, gConn)
			' A key that matches no row gives False with no message.
			If cmd.ExecuteNonQuery > 0 Then
				Alterar = True
			End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
	End Function
	
	Public Function Excluir(ByVal nCodigo As Short) As Boolean
		Excluir = False
		Try 
			gSQL = "DELETE FROM Local_Cobrancas"
			gSQL = gSQL & " WHERE Codigo = " & nCodigo
			
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
	End Function
	
	''' <summary>
	''' Runs any caller-supplied query into a new DataSet under the table name Local_Cobrancas. If
	''' the fill fails it shows the error and returns Nothing.
	''' </summary>
	Public Function MontaDS(ByVal pSQL As String) As DataSet
		Dim ds As New DataSet
		Try 
			daTabela = New OleDbDataAdapter(pSQL, gConn)
			daTabela.Fill(ds, "Local_Cobrancas")
			MontaDS = ds
		Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return Nothing
		Finally 
		End Try
	End Function
	
	Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String
		' Trim drops the trailing space left when no ordering is given. For example, ("WHERE
		' Codigo = 3", "") yields "SELECT Codigo, Nome FROM Local_Cobrancas WHERE Codigo = 3".
		PreparaSQL = Trim("SELECT Codigo, Nome FROM Local_Cobrancas " & xCondicao & " " & xTipoOrdem)
	End Function
	
	''' <summary>
	''' gSQL must begin with SELECT. The first six characters are kept and TOP n is spliced in after
	''' them, so with 1 "SELECT Codigo, Nome ..." becomes "SELECT TOP 1 Codigo, Nome ...". A count
	''' of 0 leaves the query unlimited.
	''' </summary>
	Private Function AtualizaRecordset(ByVal xQtdRegistro As Short) As Boolean
        AtualizaRecordset = False

        Dim ipos As Short = Len(gSQL)

        If xQtdRegistro > 0 Then
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(xQtdRegistro) & Mid(gSQL, 7, ipos - 6)
        End If
        Try
            cmd = New OleDbCommand(gSQL, gConn)

            drTabela = cmd.ExecuteReader()

            ' This positions the reader on the first row. The reader stays open for AtribuiValor
            ' and is closed by Localizar.
            If drTabela.Read Then
                AtualizaRecordset = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
	End Function
	
	Private Sub AtribuiValor()
		
        Codigo = drTabela("Codigo")
        Nome = drTabela("Nome")
	End Sub
	
	''' <summary>
	''' Runs the prepared gSQL for one row and copies it into the properties. It then closes the
	''' reader and disposes the command, whether or not a row was found.
	''' </summary>
	Private Function Localizar() As Boolean
		Localizar = False
		If AtualizaRecordset(1) Then
            Localizar = True
			AtribuiValor()
		End If
		
		If drTabela IsNot Nothing Then drTabela.Close()
		cmd.Dispose()
	End Function
End Class
