Option Strict Off
Option Explicit On

Imports System.Data.OleDb

''' <summary>
''' Maps one MovimentoNFe row, keyed by Empresa, Serie and Numero, onto properties, and writes it
''' back with SQL text built in the shared gSQL and run on the shared gConn connection. Callers
''' either set the properties and call Incluir, or call LocalizarCodigo to load a row, change the
''' properties and call Alterar with the old key. LocalizarCodigo goes through PreparaSQL to build
''' the SELECT, then Localizar, which limits it with Top, runs it and hands the current row to
''' AtribuiValor. Failures are logged through CriaLogRN and come back as a False result rather than
''' an exception.
''' </summary>
Public Class cMovimentoNFe

    Private mEmpresa As Integer
    Private mSerie As String
    Private mNumero As Integer
    Private mNumeroNFe As String
    Private mNumeroLote As Integer
    Private mNumeroRecepcao As Long
    Private mNumeroProtocolo As Long
    Private mEtapaConcluida As Int16
    Private mData As Date

    ''' <summary>
    ''' Adapter, reader and command are held per instance, and each call replaces them. Localizar
    ''' closes the reader and disposes the command only when pFecha is True.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Public Property Empresa() As Integer
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Integer)
            mEmpresa = Value
        End Set
    End Property
    Public Property Serie() As String
        Get
            Serie = mSerie
        End Get
        Set(ByVal Value As String)
            mSerie = Value
        End Set
    End Property
    Public Property Numero() As Integer
        Get
            Numero = mNumero
        End Get
        Set(ByVal Value As Integer)
            mNumero = Value
        End Set
    End Property
    Public Property NumeroNFe() As String
        Get
            NumeroNFe = mNumeroNFe
        End Get
        Set(ByVal Value As String)
            mNumeroNFe = Value
        End Set
    End Property
    Public Property NumeroLote() As Integer
        Get
            NumeroLote = mNumeroLote
        End Get
        Set(ByVal Value As Integer)
            mNumeroLote = Value
        End Set
    End Property
    Public Property NumeroRecepcao() As Long
        Get
            NumeroRecepcao = mNumeroRecepcao
        End Get
        Set(ByVal Value As Long)
            mNumeroRecepcao = Value
        End Set
    End Property
    Public Property NumeroProtocolo() As Long
        Get
            NumeroProtocolo = mNumeroProtocolo
        End Get
        Set(ByVal Value As Long)
            mNumeroProtocolo = Value
        End Set
    End Property
    Public Property EtapaConcluida() As Int16
        Get
            EtapaConcluida = mEtapaConcluida
        End Get
        Set(ByVal Value As Int16)
            mEtapaConcluida = Value
        End Set
    End Property
    Public Property Data() As Date
        Get
            Data = mData
        End Get
        Set(ByVal Value As Date)
            mData = Value
        End Set
    End Property

    ''' <summary>
    ''' Updates the row found by the key passed in, using every current property value, key columns
    ''' included, so the row can be given a new Empresa, Serie or Numero. Returns True only when at
    ''' least one row was affected.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Integer, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
        Alterar = False
        Try
            gSQL = "UPDATE MovimentoNFe SET "

            ' In mode 2 each helper takes the column prefix and then the value. The helpers are
            ' called for their effect on gSQL, which is why their results are not assigned and the
            ' WHERE clause is appended after them.
            sqlNumero(2, "Empresa = ", mEmpresa.ToString)
            sqlTexto(2, ", Serie = ", mSerie)
            sqlNumero(2, ", Numero = ", mNumero.ToString)
            sqlTexto(2, ", [Numero da NFe] = ", mNumeroNFe)
            sqlNumero(2, ", [Numero do Lote] = ", mNumeroLote.ToString)
            sqlNumero(2, ", [Numero da Recepcao] = ", mNumeroRecepcao.ToString)
            sqlNumero(2, ", [Numero do Protocolo] = ", mNumeroProtocolo.ToString)
            sqlNumero(2, ", [Etapa Concluida] = ", mEtapaConcluida.ToString)
            sqlData(2, ", Data = ", mData.ToString)

            ' The WHERE clause uses the parameters rather than the fields, because the fields may
            ' already hold the new key.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Serie = " & PreparaTexto(pSerie)
            gSQL = gSQL & " AND Numero = " & pNumero

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' Zero affected rows means no row had that key. This is logged as a failed change and
            ' returned as False, not raised.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            Else
                CriaLogRN(Me.GetType().Name & ":Alterar - Erro ao alterar registro.", "Err.Description", gSQL)
            End If

        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":Alterar - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the single row with this key and returns True only if a row was removed. No match is
    ''' logged and gives False.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Integer, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM MovimentoNFe"

            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & " AND Serie = " & PreparaTexto(pSerie)
            gSQL = gSQL & " AND Numero = " & pNumero

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            Else
                CriaLogRN(Me.GetType().Name & ":Excluir - Erro ao excluir registro.", "Err.Description", gSQL)
            End If

        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":Excluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row and returns True when the insert affected a
    ''' row.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO MovimentoNFe ( Empresa, Serie, Numero, [Numero da NFe], [Numero do Lote], "
            gSQL = gSQL & "[Numero da Recepcao], [Numero do Protocolo], [Etapa Concluida], Data ) VALUES ( "

            ' In mode 1 each helper takes the value and then the text that follows it: ", "
            ' between values and " )" to close the list. The nine calls must therefore stay in the
            ' same order as the column list above.
            sqlNumero(1, Me.Empresa.ToString, ", ")
            sqlTexto(1, Me.Serie, ", ")
            sqlNumero(1, Me.Numero.ToString, ", ")
            sqlTexto(1, Me.NumeroNFe, ", ")
            sqlTexto(1, Me.NumeroLote, ", ")
            sqlTexto(1, Me.NumeroRecepcao, ", ")
            sqlTexto(1, Me.NumeroProtocolo, ", ")
            sqlNumero(1, Me.EtapaConcluida.ToString, ", ")
            sqlData(1, Me.Data.ToString, " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType().Name & ":Incluir - Erro ao incluir registro.", "Err.Description", gSQL)
            End If
        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":Incluir - Erro não identificado.", Err.Description, gSQL)
        Finally
            cmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Loads the row with this key into the properties. It returns False when no row matches or
    ''' when reading or copying the row fails.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Integer, ByVal pSerie As String, ByVal pNumero As Integer) As Boolean
        Dim sCondicao As String

        LocalizarCodigo = False
        sCondicao = " WHERE Empresa = " & pEmpresa
        sCondicao = sCondicao & " AND Serie = " & PreparaTexto(pSerie)
        sCondicao = sCondicao & " AND Numero = " & pNumero
        gSQL = PreparaSQL(sCondicao, "")
        ' Arguments ask for one row (Top 1), read it, copy it into the properties and close the
        ' reader before returning.
        LocalizarCodigo = Localizar(1, True, True, True)
    End Function

    ''' <summary>
    ''' Fills a table named MovimentoNFe from any SELECT the caller supplies. On failure it returns
    ''' a new DataSet with no tables, so a lookup of that table name returns Nothing.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet
        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "MovimentoNFe")
            Return ds
        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":MontaDS - Erro não identificado.", Err.Description, pSQL)
            ds = New DataSet
            Return ds
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Copies the reader's current row into the properties. Local records which column was being
    ''' read; for example, a null in [Numero do Lote] fails the Integer conversion and logs
    ''' xLocal=5. Rethrowing sends the error on to Localizar's Catch, which logs it again and
    ''' returns False.
    ''' </summary>
    Private Sub AtribuiValor()
        Dim Local As Int16
        Try
            Local = 1
            Me.Empresa = drTabela("Empresa")
            Local = 2
            Me.Serie = drTabela("Serie")
            Local = 3
            Me.Numero = drTabela("Numero")
            Local = 4
            Me.NumeroNFe = drTabela("Numero da NFe")
            Local = 5
            Me.NumeroLote = drTabela("Numero do Lote")
            Local = 6
            Me.NumeroRecepcao = drTabela("Numero da Recepcao")
            Local = 7
            Me.NumeroProtocolo = drTabela("Numero do Protocolo")
            Local = 8
            Me.EtapaConcluida = drTabela("Etapa Concluida")
            Local = 9
            ' Data is the only column checked for DBNull. A null date becomes the time-only value
            ' 00:00:00, which converts to the default Date.
            If IsDBNull(drTabela("Data")) Then
                Me.Data = CType("00:00:00", Date)
            Else
                Me.Data = CType(drTabela("Data"), Date)
            End If

        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & Local)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Runs the SELECT held in gSQL. pQtdRegistro above zero adds Top, pLeRegistro reads the first
    ''' row, pAtribuiValor copies it into the properties, and pFecha closes the reader and command
    ''' afterwards.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Int16, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean
        Dim Tamanho As Int16
        Localizar = False

        ' Tamanho is Int16, so a statement longer than 32767 characters overflows here, before the
        ' Try.
        Tamanho = Len(gSQL)

        ' Relies on gSQL starting with the six characters SELECT. With pQtdRegistro 1, "SELECT
        ' Empresa, ..." becomes "SELECT" & " Top 1" & " Empresa, ...", which gives "SELECT Top 1
        ' Empresa, ...".
        If pQtdRegistro > 0 Then
            '  _______________definir a quantidade de linhas que serao lidas
            gSQL = Mid(gSQL, 1, 6) & " Top " & pQtdRegistro & Mid(gSQL, 7, Tamanho - 6)
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read Then
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                    ' Set only after AtribuiValor returns, so a failed copy leaves the result
                    ' False.
                    Localizar = True
                End If

            Else
                ' Without a read, True only means the query executed.
                Localizar = True
            End If

        Catch ex As Exception
            CriaLogRN(Me.GetType().Name & ":Localizar - Erro não identificado.", Err.Description, gSQL)
        Finally
            ' With pFecha False the reader stays open in drTabela for the caller to read on.
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' The column list must match the names AtribuiValor reads. pCondicao is expected to start with
    ''' a space and WHERE, and Trim drops the trailing space left when pTipoOrdem is empty.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String

        PreparaSQL = Trim("SELECT Empresa, Serie, Numero, [Numero da NFe], [Numero do Lote], [Numero da Recepcao], " _
                            & "[Numero do Protocolo], [Etapa Concluida], Data" _
                          & " FROM MovimentoNFe " & pCondicao & " " & pTipoOrdem)

    End Function

End Class
