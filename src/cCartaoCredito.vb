' Holds one row of the Cartao_Credito table (code, name, cost rate and days of term) and moves it
' to and from the database as SQL text built in the shared gSQL and run on gConn. The finders give
' a WHERE and ORDER BY to PreparaSQL, and Localizar adds TOP 1, reads the first row and has
' AtribuiValor copy it into the fields. Navigation is by Codigo across the whole table, with no
' company filter. LocalizarAnterior and LocalizarProximo start from mCodigo, so a find or an
' assignment must come first.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Public Class cCartaoCredito

    Private mCodigo As Short
    Private mNome As String
    Private mTaxaCusto As Decimal
    Private mDiasPrazo As Short

    ''' <summary>
    ''' These are shared by every method, so one instance runs one query at a time.
    ''' </summary>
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

    Public Property TaxaCusto() As Decimal
        Get
            TaxaCusto = mTaxaCusto
        End Get
        Set(ByVal Value As Decimal)
            mTaxaCusto = Value
        End Set
    End Property

    Public Property DiasPrazo() As Short
        Get
            DiasPrazo = mDiasPrazo
        End Get
        Set(ByVal Value As Short)
            mDiasPrazo = Value
        End Set
    End Property

    ''' <summary>
    ''' Rewrites every column, Codigo included, on the row whose code is pCodigo. Passing the old
    ''' code while mCodigo holds a new one renumbers the card.
    ''' </summary>
    Public Function Alterar(ByVal pCodigo As Short) As Boolean

        Alterar = False

        Try
            gSQL = "UPDATE Cartao_Credito SET "
            sqlNumero(2, "Codigo = ", mCodigo)
            sqlTexto(2, ", Nome = ", mNome)
            sqlValor(2, ", [Taxa de Custo] = ", mTaxaCusto)
            sqlNumero(2, ", [Dias de Prazo] = ", mDiasPrazo)
            gSQL &= " WHERE Codigo = " & pCodigo

            cmd = New OleDbCommand(gSQL, gConn)
            ' No matching code gives zero affected rows. That case is logged and the result stays
            ' False.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType.Name & ":Alterar - Não foi possível alterar.", Err.Description, gSQL)
            End If
            Exit Function

        Catch
            CriaLogRN(Me.GetType.Name & ":Alterar - Erro inesperado", Err.Description, gSQL)
            Exit Function

        Finally
            cmd.Dispose()
        End Try

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Deletes by code alone. A code that matches nothing is logged and returns False.
    ''' </summary>
    Public Function Excluir(ByVal pCodigo As Short) As Boolean
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        Excluir = False

        Try
            gSQL = "DELETE FROM Cartao_Credito"
            gSQL = gSQL & " WHERE Codigo = " & pCodigo

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Excluir - Não foi possível excluir.", Err.Description, gSQL)
            End If
            Exit Function

        Catch
            CriaLogRN(Me.GetType.Name & ":Excluir - Erro inesperado", Err.Description, gSQL)
            Exit Function

        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Inserts from the current fields. In mode 1 each helper takes the value and then the text
    ''' after it, and the last one closes the VALUES list.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try
            gSQL = "INSERT INTO Cartao_Credito ( Codigo, Nome, [Taxa de Custo], [Dias de Prazo] ) VALUES ( "
            sqlNumero(1, mCodigo, ", ")
            sqlTexto(1, mNome, ", ")
            sqlValor(1, mTaxaCusto, ", ")
            sqlNumero(1, mDiasPrazo, " )")

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir.", Err.Description, gSQL)
            End If
            Exit Function

        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
            Exit Function

        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes the highest Codigo below mCodigo. For example, with codes 3, 5 and 8 and mCodigo 8 it
    ''' finds 5. At the lowest code the fields are unchanged and the result is False.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean

        LocalizarAnterior = False

        gSQL = PreparaSQL(" WHERE Codigo < " & mCodigo, "ORDER BY Codigo DESC")

        LocalizarAnterior = Localizar(1, True, True, True)

    End Function

    Public Function LocalizarCodigo(ByVal pCodigo As Short) As Boolean

        LocalizarCodigo = False

        gSQL = PreparaSQL(" WHERE Codigo = " & pCodigo, "")

        LocalizarCodigo = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' This is an exact match with no ORDER BY, so with duplicate names the row returned is
    ''' whichever the database yields first.
    ''' </summary>
    Public Function LocalizarNome(ByVal pNome As String) As Boolean

        LocalizarNome = False

        gSQL = PreparaSQL(" WHERE Nome = " & PreparaTexto(pNome), "")

        LocalizarNome = Localizar(1, True, True, True)

    End Function

    Public Function LocalizarPrimeiro() As Boolean

        LocalizarPrimeiro = False

        ' An empty condition leaves no WHERE clause, so the lowest code of the whole table is
        ' taken.
        gSQL = PreparaSQL("", "ORDER BY Codigo ASC")

        LocalizarPrimeiro = Localizar(1, True, True, True)

    End Function

    ''' <summary>
    ''' Takes the lowest Codigo above mCodigo. Calling it repeatedly after LocalizarPrimeiro walks
    ''' the table until it returns False.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean

        LocalizarProximo = False

        gSQL = PreparaSQL(" WHERE Codigo > " & mCodigo, "ORDER BY Codigo ASC")

        LocalizarProximo = Localizar(1, True, True, True)

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Function LocalizarUltimo() As Boolean
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        LocalizarUltimo = False

        gSQL = PreparaSQL("", "ORDER BY Codigo DESC")

        LocalizarUltimo = Localizar(1, True, True, True)

    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Fills a DataSet table named Cartao_Credito from the caller's SQL. When Fill fails the
    ''' function logs and returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        Dim ds As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Cartao_Credito")
            MontaDS = ds
            Exit Function

        Catch
            CriaLogRN(Me.GetType.Name & ":MontaDS - Erro inesperado", Err.Description, pSQL)
            Exit Function

        Finally
        End Try

    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, _
                                ByVal pTipoOrdem As String) As String

        ' Trim removes the trailing space left when pTipoOrdem is empty. The text begins with
        ' SELECT, which Localizar relies on when inserting TOP.
        PreparaSQL = Trim("SELECT Codigo, " & _
                                 " Nome, " & _
                                 " [Taxa de Custo], " & _
                                 " [Dias de Prazo] " & _
                          "FROM Cartao_Credito " & pCondicao & " " & pTipoOrdem)
    End Function

    ''' <summary>
    ''' A failed conversion here, such as a NULL column, goes to the Catch in Localizar after
    ''' Localizar is already True. The call then reports no find, though some fields may be copied.
    ''' </summary>
    Private Sub AtribuiValor()

        Codigo = drTabela.Item("Codigo")
        Nome = drTabela.Item("Nome")
        TaxaCusto = drTabela.Item("Taxa de Custo")
        DiasPrazo = drTabela.Item("Dias de Prazo")

    End Sub

    ''' <summary>
    ''' Every caller passes 1, True, True, True. With pFecha False the reader would stay open in
    ''' drTabela.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, _
                               ByVal pLeRegistro As Boolean, _
                               ByVal pAtribuiValor As Boolean, _
                               ByVal pFecha As Boolean) As Boolean

        Dim xTamanho As Short

        Localizar = False
        xTamanho = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Splitting after the sixth character turns "SELECT Codigo, ..." into "SELECT TOP 1
            ' Codigo, ...".
            gSQL = Mid(gSQL, 1, 6) & " TOP " & pQtdRegistro & Mid(gSQL, 7, xTamanho - 6)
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
            ' The reset is needed because Localizar is already True when AtribuiValor throws after
            ' a successful Read.
            Localizar = False
            CriaLogRN(Me.GetType.Name & ":Localizar - Erro inesperado", Err.Description, gSQL)
            Exit Function

        Finally
            If pFecha Then
                If drTabela IsNot Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

End Class
