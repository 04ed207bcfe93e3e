Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms

''' <summary>
''' Instances hold one LancamentoPadrao row in their fields. The Localizar methods fill those fields
''' from the table, and Incluir and Alterar write them back. Empresa and Codigo together identify a
''' row.
''' </summary>
Public Class cLancamentoPadrao


    '*******************************************************
    '*        Propriedades (Colunas da Tabela)
    '*******************************************************

    'Campo Empresa
    Private mEmpresa As Short
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    'Campo Codigo
    Private mCodigo As Short
    Public Property Codigo() As Short
        Get
            Codigo = mCodigo
        End Get
        Set(ByVal Value As Short)
            mCodigo = Value
        End Set
    End Property

    'Campo Nome
    Private mNome As String
    Public Property Nome() As String
        Get
            Nome = mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property

    'Campo Conta de Debito
    Private mContaDebito As String
    Public Property ContaDebito() As String
        Get
            ContaDebito = mContaDebito
        End Get
        Set(ByVal Value As String)
            mContaDebito = Value
        End Set
    End Property

    'Campo Conta de Credito
    Private mContaCredito As String
    Public Property ContaCredito() As String
        Get
            ContaCredito = mContaCredito
        End Get
        Set(ByVal Value As String)
            mContaCredito = Value
        End Set
    End Property

    'Campo Codigo do Programa
    Private mCodigoPrograma As Short
    Public Property CodigoPrograma() As Short
        Get
            CodigoPrograma = mCodigoPrograma
        End Get
        Set(ByVal Value As Short)
            mCodigoPrograma = Value
        End Set
    End Property

    'Campo Informa Numero do Documento
    Private mInformaNumeroDocumento As Boolean
    Public Property InformaNumeroDocumento() As Boolean
        Get
            InformaNumeroDocumento = mInformaNumeroDocumento
        End Get
        Set(ByVal Value As Boolean)
            mInformaNumeroDocumento = Value
        End Set
    End Property

    'Campo Informa Complemento
    Private mInformaComplemento As Boolean
    Public Property InformaComplemento() As Boolean
        Get
            InformaComplemento = mInformaComplemento
        End Get
        Set(ByVal Value As Boolean)
            mInformaComplemento = Value
        End Set
    End Property

    'Campo Nome do Plano Debito
    Private mNomePlanoDebito As Boolean
    Public Property NomePlanoDebito() As Boolean
        Get
            NomePlanoDebito = mNomePlanoDebito
        End Get
        Set(ByVal Value As Boolean)
            mNomePlanoDebito = Value
        End Set
    End Property

    'Campo Nome do Plano Credito
    Private mNomePlanoCredito As Boolean
    Public Property NomePlanoCredito() As Boolean
        Get
            NomePlanoCredito = mNomePlanoCredito
        End Get
        Set(ByVal Value As Boolean)
            mNomePlanoCredito = Value
        End Set
    End Property


    '*******************************************************
    '*        Declaracao do Objeto
    '*******************************************************

    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Reader shared by Localizar, AtribuiValor, ProximoCodigo and IncluiDeOutraEmpresa.
    ''' AtribuiValor reads whatever row it is positioned on, so Read must have returned True first.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Command shared by the write and search methods. Each call replaces it, and the method that
    ''' created it disposes it afterwards.
    ''' </summary>
    Private cmd As OleDbCommand


    '*******************************************************
    '*        Métodos de Alteração
    '*******************************************************

    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
        Alterar = False

        Try

            ' The SET list takes its values from the current fields, including Empresa and Codigo,
            ' while the WHERE clause uses pEmpresa and pCodigo. Setting the properties before the
            ' call can therefore move a row to new key values.
            gSQL = "UPDATE LancamentoPadrao SET "
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", Codigo = ", CStr(mCodigo))
            sqlTexto(2, ", Nome = ", mNome)
            sqlTexto(2, ", [Conta de Debito] = ", mContaDebito)
            sqlTexto(2, ", [Conta de Credito] = ", mContaCredito)
            sqlNumero(2, ", [Codigo do Programa] = ", CStr(mCodigoPrograma))
            sqlBoolean(2, ", [Informa Numero do Documento] = ", CStr(mInformaNumeroDocumento))
            sqlBoolean(2, ", [Informa Complemento] = ", CStr(mInformaComplemento))
            sqlBoolean(2, ", [Nome do Plano Debito] = ", CStr(mNomePlanoDebito))
            sqlBoolean(2, ", [Nome do Plano Credito] = ", CStr(mNomePlanoCredito))

            ' The WHERE clause is appended to whatever gSQL holds after the helper calls above, so
            ' those calls must run first.
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Codigo = " & CStr(pCodigo)
            cmd = New OleDbCommand(gSQL, gConn)
            ' True only when the statement touched at least one row. An unmatched key leaves the
            ' result False with no message.
            If cmd.ExecuteNonQuery > 0 Then
                Return True
            End If

        Catch
            ' Any database error ends here with a message box and a False result.
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function


    '*******************************************************
    '*        Métodos de Exclusão
    '*******************************************************

    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean

        Excluir = False
        Try

            ' Deletes by the key pair passed in, not by the current fields, which keep their
            ' values.
            gSQL = "DELETE FROM LancamentoPadrao"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Codigo = " & CStr(pCodigo)
            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery > 0 Then
                Excluir = True
            End If

        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function


    '*******************************************************
    '*        Métodos de Inclusão
    '*******************************************************

    Public Function IncluiDeOutraEmpresa(ByVal pEmpresaOrigem As Short, ByVal pEmpresaDestino As Short) As Boolean
        Dim cmdTabela As OleDbCommand
        Dim sql As String
        ' This local shadows the class field mCodigo. It is the loop cursor, holding the code of
        ' the last row copied, and the value 9999 ends the loop.
        Dim mCodigo As Short

        cmdTabela = New OleDbCommand("", gConn)
        IncluiDeOutraEmpresa = False
        mCodigo = 0

        Try
            Do While mCodigo <> 9999
                ' Each pass fetches only the next row whose code is above the last one copied, so
                ' rows are copied in ascending code order. Example: origin codes 1, 4 and 7 give
                ' queries with Codigo > 0, > 1, > 4 and > 7; the last finds nothing and ends the
                ' loop with True.
                sql = "SELECT TOP 1 * FROM LancamentoPadrao WHERE Empresa = " & CStr(pEmpresaOrigem) & " AND Codigo > " & CStr(mCodigo) & " ORDER BY Codigo"
                cmdTabela.CommandText = sql
                drTabela = cmdTabela.ExecuteReader()

                If drTabela.Read Then
                    ' AtribuiValor overwrites this object's fields, so after the loop the object
                    ' holds the last row copied, with Empresa set to the destination.
                    AtribuiValor()
                    mCodigo = Codigo
                    Empresa = pEmpresaDestino
                    ' The reader is closed before Incluir runs its own command on the same
                    ' connection.
                    drTabela.Close()
                    If Not Incluir() Then
                        MessageBox.Show("Não foi possível incluir o Lancamento padrão=" & CStr(Codigo), "Registro Existente", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' A failed insert stops the loop and leaves the result False; rows already
                        ' copied stay in the destination company.
                        mCodigo = 9999
                    End If
                Else
                    drTabela.Close()
                    mCodigo = 9999
                    ' Only this path, reached when no higher code remains, sets the result to
                    ' True.
                    IncluiDeOutraEmpresa = True
                End If
            Loop

        Catch
            ' After an error the reader is closed if still open, and the result stays False.
            If Not drTabela Is Nothing AndAlso Not drTabela.IsClosed Then drTabela.Close()
            MessageBox.Show(Err.Description, "Erro: IncluiDeOutraEmpresa", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        cmdTabela.Dispose()

    End Function

    Public Function Incluir() As Boolean

        Incluir = False

        Try

            ' The column order here must match the order of the helper calls below, which take
            ' their values from the current fields.
            gSQL = "INSERT INTO LancamentoPadrao ( Empresa, Codigo, Nome, [Conta de Debito],"
            gSQL = gSQL & " [Conta de Credito], [Codigo do Programa], [Informa Numero do Documento],"
            gSQL = gSQL & " [Informa Complemento], [Nome do Plano Debito], [Nome do Plano Credito] ) VALUES ( "
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mCodigo), ", ")
            sqlTexto(1, mNome, ", ")
            sqlTexto(1, mContaDebito, ", ")
            sqlTexto(1, mContaCredito, ", ")
            sqlNumero(1, CStr(mCodigoPrograma), ", ")
            sqlBoolean(1, CStr(mInformaNumeroDocumento), ", ")
            sqlBoolean(1, CStr(mInformaComplemento), ", ")
            sqlBoolean(1, CStr(mNomePlanoDebito), ", ")
            ' The last value is followed by " )" instead of ", " to close the VALUES list.
            sqlBoolean(1, CStr(mNomePlanoCredito), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            ' True when a row was added. Errors from the database go to the Catch and return
            ' False.
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If

        Catch
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try

    End Function

    '*******************************************************
    '*         Métodos de buscas
    '*******************************************************

    Public Function LocalizarAnterior() As Boolean

        Dim mCondicao As String

        LocalizarAnterior = False
        ' Uses the current mEmpresa and mCodigo, so a row must already be loaded. Descending order
        ' plus the TOP 1 that Localizar adds yields the nearest lower code. Example: with codes 2,
        ' 5 and 9 and current code 9, the result is 5. At code 2 nothing is found, the result is
        ' False and the fields keep their values.
        mCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        mCondicao = mCondicao & " AND Codigo < " & CStr(mCodigo)

        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo DESC")
        If Localizar(1, True, True, True) Then
            LocalizarAnterior = True
        End If

    End Function

    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean

        Dim mCondicao As String

        LocalizarCodigo = False
        mCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        mCondicao = mCondicao & " AND Codigo = " & CStr(pCodigo)
        gSQL = PreparaSQL(mCondicao, "")
        If Localizar(1, True, True, True) Then
            LocalizarCodigo = True
        End If

    End Function

    Public Function LocalizarCodigoPrograma(ByVal pEmpresa As Short, ByVal pCodigoPrograma As Short) As Boolean

        Dim mCondicao As String

        LocalizarCodigoPrograma = False
        mCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        mCondicao = mCondicao & " AND [Codigo do Programa] = " & CStr(pCodigoPrograma)
        ' There is no ORDER BY, so if several rows share the program code, the row loaded is
        ' whichever the database returns first.
        gSQL = PreparaSQL(mCondicao, "")
        If Localizar(1, True, True, True) Then
            LocalizarCodigoPrograma = True
        End If

    End Function

    Public Function LocalizarNome(ByVal pEmpresa As Short, ByVal pNome As String) As Boolean

        Dim mCondicao As String

        LocalizarNome = False
        mCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        ' The name is made into an SQL literal by PreparaTexto, unlike the numeric keys, which are
        ' concatenated with CStr.
        mCondicao = mCondicao & " AND Nome = " & PreparaTexto(pNome)
        gSQL = PreparaSQL(mCondicao, "")
        If Localizar(1, True, True, True) Then
            LocalizarNome = True
        End If

    End Function

    Public Function LocalizarPrimeiro() As Boolean

        Dim mCondicao As String

        LocalizarPrimeiro = False
        ' Uses the current mEmpresa field, so Empresa must be set before calling.
        mCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo ASC")
        If Localizar(1, True, True, True) Then
            LocalizarPrimeiro = True
        End If

    End Function

    Public Function LocalizarProximo() As Boolean

        Dim mCondicao As String

        LocalizarProximo = False
        mCondicao = " WHERE Empresa = " & CStr(mEmpresa)
        ' Mirrors LocalizarAnterior: ascending order with Codigo above the current one gives the
        ' nearest higher code, and False after the last row.
        mCondicao = mCondicao & " AND Codigo > " & CStr(mCodigo)
        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo ASC")
        If Localizar(1, True, True, True) Then
            LocalizarProximo = True
        End If

    End Function

    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean

        Dim mCondicao As String

        LocalizarUltimo = False
        mCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        ' Unlike LocalizarPrimeiro, the company comes from the parameter rather than the current
        ' field.
        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo DESC")
        If Localizar(1, True, True, True) Then
            LocalizarUltimo = True
        End If

    End Function

    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim mDS As New DataSet

        Try
            ' Runs whatever SELECT the caller passes and fills a table named LancamentoPadrao in a
            ' new DataSet. The adapter is kept in daTabela.
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(mDS, "LancamentoPadrao")
            MontaDS = mDS
        Catch
            ' On error the message is shown and the function returns Nothing, because MontaDS is
            ' never assigned.
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Function ProximoCodigo(ByVal pEmpresa As Short) As Integer

        Dim mCondicao As String
        Dim mProximoCodigo As Integer

        mProximoCodigo = 1
        mCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        gSQL = PreparaSQL(mCondicao, "ORDER BY Codigo DESC")
        ' Reads the top row of the descending list without copying it into the fields and without
        ' closing the reader, so Codigo can be read here. The reader and command are closed just
        ' below. Example: a highest code of 12 returns 13; a company with no rows returns 1.
        If Localizar(1, True, False, False) Then
            mProximoCodigo = drTabela("Codigo") + 1
        End If
        If Not drTabela Is Nothing Then drTabela.Close()
        cmd.Dispose()

        ProximoCodigo = mProximoCodigo

    End Function

    Private Sub AtribuiValor()

        ' Column names must match those in PreparaSQL's list. Values are converted implicitly to
        ' the property types, which Option Strict Off allows.
        Empresa = drTabela("Empresa")
        Codigo = drTabela("Codigo")
        Nome = drTabela("Nome")
        ContaDebito = drTabela("Conta de Debito")
        ContaCredito = drTabela("Conta de Credito")
        CodigoPrograma = drTabela("Codigo do Programa")
        InformaNumeroDocumento = drTabela("Informa Numero do Documento")
        InformaComplemento = drTabela("Informa Complemento")
        NomePlanoDebito = drTabela("Nome do Plano Debito")
        NomePlanoCredito = drTabela("Nome do Plano Credito")

    End Sub

    ''' <summary>
    ''' pQtdRegistro adds a TOP clause, pLeRegistro reads the first row, pAtribuiValor copies it
    ''' into the fields, and pFecha closes the reader and command. ProximoCodigo passes False for
    ''' the last two so it can read a column itself.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, ByVal pLeRegistro As Boolean, ByVal pAtribuiValor As Boolean, ByVal pFecha As Boolean) As Boolean

        Localizar = False
        Dim mTam As Short

        mTam = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Splices the TOP clause in after the first six characters, which assumes gSQL starts
            ' with SELECT. Example: "SELECT Empresa, ..." becomes "SELECT Top 1 Empresa, ...".
            gSQL = Mid(gSQL, 1, 6) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, 7, (mTam - 6))
        End If

        Try

            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then
                        AtribuiValor()
                    End If
                End If
            Else
                ' Without a read, True only means the query executed.
                Localizar = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim mSQL As String

        ' Trim drops the trailing space left when pTipoOrdem is empty.
        mSQL = Trim("SELECT Empresa, Codigo, Nome, [Conta de Debito], [Conta de Credito], [Codigo do Programa], [Informa Numero do Documento], [Informa Complemento], [Nome do Plano Debito], [Nome do Plano Credito] FROM LancamentoPadrao " & pCondicao & " " & pTipoOrdem)
        PreparaSQL = mSQL

    End Function

End Class
