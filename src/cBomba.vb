Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb


''' <summary>
''' Holds one row of the Bomba table. The private fields mirror its columns. The Localizar*
''' functions load a row into those fields, and Alterar, Incluir and Excluir write the fields back
''' or remove a row, all through the shared connection gConn and the shared text gSQL. Every lookup
''' takes the same path: a WHERE condition is built, PreparaSQL turns it into a SELECT, Localizar
''' adds TOP 1 and opens the reader, AtribuiValor copies the columns, and then the caller closes the
''' reader and disposes the command.
''' </summary>
Public Class cBomba
    ''' <summary>
    ''' Empresa and Codigo together pick out a row. Alterar, Excluir and LocalizarCodigo filter on
    ''' both, and the navigation functions compare Codigo only within the current Empresa.
    ''' </summary>
    Private mEmpresa As Short '--------------------------------------------------> Empresa
    Private mCodigo As Short '--------------------------------------------------> Código
    Private mTipoCombustivel As String '----------------------------------------> Tipo de Combustível
    Private mPrecoCusto As Decimal '--------------------------------------------> Preço de Custo
    Private mPrecoVenda As Decimal '--------------------------------------------> Preço de Venda
    Private mNumeroTanque As String '-------------------------------------------> Número do Tanque
    Private mNumeroIlha As Short '----------------------------------------------> Número da Ilha
    Private mTipoPreco As String '----------------------------------------------> Tipo de Preço
    Private mCodigoProduto As Integer '-----------------------------------------> Código do Produto
    Private mNumeroSerie As String '--------------------------------------------> Número de Série
    Private mCodigoFisicoBomba As Short '---------------------------------------> Código Físico da Bomba
    Private mCodigoFisicoBico As Short '---------------------------------------> Código Físico do Bico
    Private mLadoFisicoBico As Short '------------------------------------------> Lado Físico do Bico
    Private mPontoAtendimentoBomba As Short '----------------------------------> Ponto de Atendimento da Bomba
    Private mLadoFisicoPA As Short '-------------------------------------------> Lado Físico do PA
    ''' <summary>
    ''' Set by MontaDS and kept after it returns; no other member in this class reads it.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    ''' <summary>
    ''' Holds the reader opened by AtualizaRecordset. It stays open, positioned on the found row,
    ''' until the calling Localizar* function has read from it and closes it.
    ''' </summary>
    Private drTabela As OleDbDataReader
    ''' <summary>
    ''' Shared by every method that runs SQL; each public method creates its own command here and
    ''' disposes it before returning.
    ''' </summary>
    Private cmd As OleDbCommand

    ''' <summary>
    ''' Each property below only stores and returns its backing field with no checks, so whatever is
    ''' set here is exactly what Alterar and Incluir put into the SQL.
    ''' </summary>
    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa

        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value

        End Set
    End Property

    Public Property Codigo() As Short
        Get
            Codigo = mCodigo

        End Get
        Set(ByVal Value As Short)
            mCodigo = Value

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

    Public Property PrecoCusto() As Decimal
        Get
            PrecoCusto = mPrecoCusto

        End Get
        Set(ByVal Value As Decimal)
            mPrecoCusto = Value

        End Set
    End Property

    Public Property PrecoVenda() As Decimal
        Get
            PrecoVenda = mPrecoVenda

        End Get
        Set(ByVal Value As Decimal)
            mPrecoVenda = Value

        End Set
    End Property

    Public Property NumeroTanque() As String
        Get
            NumeroTanque = mNumeroTanque

        End Get
        Set(ByVal Value As String)
            mNumeroTanque = Value

        End Set
    End Property

    Public Property NumeroIlha() As Short
        Get
            NumeroIlha = mNumeroIlha

        End Get
        Set(ByVal Value As Short)
            mNumeroIlha = Value

        End Set
    End Property

    Public Property TipoPreco() As String
        Get
            TipoPreco = mTipoPreco

        End Get
        Set(ByVal Value As String)
            mTipoPreco = Value

        End Set
    End Property

    Public Property CodigoProduto() As Integer
        Get
            CodigoProduto = mCodigoProduto

        End Get
        Set(ByVal Value As Integer)
            mCodigoProduto = Value

        End Set
    End Property

    Public Property NumeroSerie() As String
        Get
            NumeroSerie = mNumeroSerie

        End Get
        Set(ByVal Value As String)
            mNumeroSerie = Value

        End Set
    End Property

    Public Property CodigoFisicoBomba() As Short
        Get
            CodigoFisicoBomba = mCodigoFisicoBomba

        End Get
        Set(ByVal Value As Short)
            mCodigoFisicoBomba = Value

        End Set
    End Property

    Public Property CodigoFisicoBico() As Short
        Get
            CodigoFisicoBico = mCodigoFisicoBico

        End Get
        Set(ByVal Value As Short)
            mCodigoFisicoBico = Value

        End Set
    End Property

    Public Property LadoFisicoBico() As Short
        Get
            LadoFisicoBico = mLadoFisicoBico

        End Get
        Set(ByVal Value As Short)
            mLadoFisicoBico = Value

        End Set
    End Property

    Public Property PontoAtendimentoBomba() As Short
        Get
            PontoAtendimentoBomba = mPontoAtendimentoBomba

        End Get
        Set(ByVal Value As Short)
            mPontoAtendimentoBomba = Value

        End Set
    End Property

    Public Property LadoFisicoPA() As Short
        Get
            LadoFisicoPA = mLadoFisicoPA

        End Get
        Set(ByVal Value As Short)
            mLadoFisicoPA = Value

        End Set
    End Property

    ''' <summary>
    ''' Rewrites every non-key column of the row chosen by pEmpresa and pCodigo with the current
    ''' field values; mEmpresa and mCodigo are not written, so a row's key cannot be changed here.
    ''' Returns True only when at least one row was updated: an unmatched key gives False with no
    ''' message, while a database error shows a message box and also gives False.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
        '==============================================================================
        '   ROTINA..: Alterar
        '   FUNÇÃO..: Alterar a tabela Bomba. TODOS os campos (não chave) são alterados.
        '             A cláusula WHERE indica qual registro será alterado.
        '==============================================================================
        Alterar = False 'Valor padrão para a função

        Try

            ' gSQL is shared text, reset here; the sql* calls below are what fill in the SET list,
            ' so nothing else may build SQL between this line and the command that runs it.
            gSQL = "UPDATE Bomba SET "

            '------------------------------------------------------------------------------
            sqlTexto(2, "[Tipo de Combustivel] = ", Me.mTipoCombustivel)
            ' The entry just above is the only one without a leading comma, so it must stay first
            ' and any column added here needs its own ", " prefix. Mode 2 calls pass the column
            ' text first and the value second, the reverse of the mode 1 calls in Incluir.
            sqlValor4(2, ", [Preco de Custo] = ", CStr(Me.mPrecoCusto))
            sqlValor4(2, ", [Preco de Venda] = ", CStr(Me.mPrecoVenda))
            sqlTexto(2, ", [Numero do Tanque] = ", Me.mNumeroTanque)
            sqlNumero(2, ", [Numero da Ilha] = ", CStr(Me.mNumeroIlha))
            sqlTexto(2, ", [Tipo de Preco] = ", Me.mTipoPreco)
            sqlNumero(2, ", [Codigo do Produto] = ", CStr(Me.mCodigoProduto))
            sqlTexto(2, ", [Numero de Serie] = ", Me.mNumeroSerie)
            sqlNumero(2, ", [Codigo Fisico da Bomba] = ", CStr(Me.mCodigoFisicoBomba))
            sqlNumero(2, ", [Codigo Fisico do Bico] = ", CStr(Me.mCodigoFisicoBico))
            sqlNumero(2, ", [Lado Fisico do Bico] = ", CStr(Me.mLadoFisicoBico))
            sqlNumero(2, ", [Ponto de Atendimento da Bomba] = ", CStr(Me.mPontoAtendimentoBomba))
            sqlNumero(2, ", [Lado Fisico do PA] = ", CStr(Me.mLadoFisicoPA))
            '------------------------------------------------------------------------------

            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            ' The key comes from the parameters, not from the fields, so the field values can be
            ' written over a different row than the one they were loaded from.
            gSQL = gSQL & " AND Codigo = " & CStr(pCodigo)

            ' Runs on the shared connection gConn; nothing in this class opens or closes it.
            cmd = New OleDbCommand(gSQL, gConn)

            ' ExecuteNonQuery returns the affected row count: for example 1 when the key matches
            ' and 0 when no row has that Empresa and Codigo.
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True

            End If

        Catch oExcept As Exception
            ' The error is reported to the user here rather than rethrown, so callers only ever
            ' see False.
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Sets only [Preco de Venda], taken from mPrecoVenda, on every row of the company that uses
    ''' the given product code, so one call can reprice several pumps. For example, three rows
    ''' sharing product code 7 give a count of 3 and the result True; no match gives False.
    ''' </summary>
    Public Function AlterarCodigoProduto(ByVal pEmpresa As Short, ByVal pCodigoProduto As Integer) As Boolean
        '==============================================================================
        '   ROTINA..: AlterarCodigoProduto
        '   FUNÇÃO..: Alterar a tabela Bomba baseando-se no Codigo do Produto.
        '==============================================================================
        AlterarCodigoProduto = False 'Valor padrão para a função

        Try

            gSQL = "UPDATE Bomba SET "

            '------------------------------------------------------------------------------
            sqlValor4(2, "[Preco de Venda] = ", CStr(Me.mPrecoVenda))
            '------------------------------------------------------------------------------

            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            ' Filters on the product code rather than on Codigo, which is why more than one row
            ' may match.
            gSQL = gSQL & " AND [Codigo do Produto] = " & CStr(pCodigoProduto)

            cmd = New OleDbCommand(gSQL, gConn)

            ' Any count above zero counts as success, whether one row or many were changed.
            If cmd.ExecuteNonQuery() > 0 Then
                AlterarCodigoProduto = True

            End If

        Catch oExcept As Exception
            MessageBox.Show(Err.Description, "Erro: AlterarCodigoProduto", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Deletes the row with the given Empresa and Codigo and leaves the fields untouched. Returns
    ''' True when a row was deleted, and False when none matched or when the delete failed after a
    ''' message box.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
        '==============================================================================
        '   ROTINA..: Excluir
        '   FUNÇÃO..: Excluir um registro da tabela Bomba
        '==============================================================================
        Excluir = False 'Valor padrão para a função

        Try

            gSQL = "DELETE FROM Bomba"

            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND Codigo = " & CStr(pCodigo)

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                Excluir = True

            End If

        Catch oExcept As Exception
            MessageBox.Show(Err.Description, "Erro: Excluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Inserts a new row from the current field values, keys included, so mEmpresa and mCodigo must
    ''' be set before calling. Fields never assigned go in as their defaults: 0 for numbers and
    ''' Nothing for strings. Returns True when the insert affected a row; a failure is shown in a
    ''' message box and gives False.
    ''' </summary>
    Public Function Incluir() As Boolean
        '==============================================================================
        '   ROTINA..: Incluir
        '   FUNÇÃO..: Inserir um registro na tabela Bomba. Esta rotina
        '             insere valores em TODOS os campos (não chave),
        '             independentemente de conter valor ou não.
        '==============================================================================
        Incluir = False 'Valor padrão para a função
        Try

            ' This column list must stay in the same order as the value calls below; a column
            ' added here needs a matching call at the same position.
            gSQL = "INSERT INTO Bomba ( Empresa, Codigo, [Tipo de Combustivel], "
            gSQL = gSQL & " [Preco de Custo], [Preco de Venda], [Numero do Tanque], "
            gSQL = gSQL & " [Numero da Ilha], [Tipo de Preco], [Codigo do Produto], "
            gSQL = gSQL & " [Numero de Serie], [Codigo Fisico da Bomba], "
            gSQL = gSQL & " [Codigo Fisico do Bico], [Lado Fisico do Bico], "
            gSQL = gSQL & " [Ponto de Atendimento da Bomba], [Lado Fisico do PA] "
            gSQL = gSQL & " ) VALUES ( "

            '------------------------------------------------------------------------------
            sqlNumero(1, CStr(Me.mEmpresa), ", ")
            ' Mode 1 calls pass the value first and the text that follows it second; every
            ' separator is ", " except the last one.
            sqlNumero(1, CStr(Me.mCodigo), ", ")
            sqlTexto(1, Me.mTipoCombustivel, ", ")
            sqlValor4(1, CStr(Me.mPrecoCusto), ", ")
            sqlValor4(1, CStr(Me.mPrecoVenda), ", ")
            sqlTexto(1, Me.mNumeroTanque, ", ")
            sqlNumero(1, CStr(Me.mNumeroIlha), ", ")
            sqlTexto(1, Me.mTipoPreco, ", ")
            sqlNumero(1, CStr(Me.mCodigoProduto), ", ")
            sqlTexto(1, Me.mNumeroSerie, ", ")
            sqlNumero(1, CStr(Me.mCodigoFisicoBomba), ", ")
            sqlNumero(1, CStr(Me.mCodigoFisicoBico), ", ")
            sqlNumero(1, CStr(Me.mLadoFisicoBico), ", ")
            sqlNumero(1, CStr(Me.mPontoAtendimentoBomba), ", ")
            ' The last value closes the VALUES list with " )" instead of a comma; moving this call
            ' to another position would leave a trailing comma in the SQL.
            sqlNumero(1, CStr(Me.mLadoFisicoPA), " )")
            '------------------------------------------------------------------------------

            cmd = New OleDbCommand(gSQL, gConn)

            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True

            End If

        Catch oExcept As Exception
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Loads the row with the given Empresa and Codigo into the fields and returns True. When no
    ''' row matches, it returns False and the fields keep their previous values.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigo As Short) As Boolean
        '==============================================================================
        '   ROTINA..: LocalizarCodigo
        '   FUNÇÃO..: Localizar um registro na tabela Bomba.
        '==============================================================================
        LocalizarCodigo = False 'Valor padrão para a função
        Dim sCondicao As String

        sCondicao = "WHERE Empresa = " & CStr(pEmpresa)
        sCondicao = sCondicao & " AND Codigo = " & CStr(pCodigo)

        ' The condition must carry its own WHERE keyword, because PreparaSQL appends it straight
        ' after FROM Bomba.
        gSQL = PreparaSQL(sCondicao)

        ' Localizar(1) adds TOP 1, so at most one row is read, and it leaves drTabela open on that
        ' row.
        If Localizar(1) Then
            LocalizarCodigo = True '--> Registro encontrado
            ' Must run before the reader is closed below, since it reads each column from
            ' drTabela.
            AtribuiValor()

        End If

        ' drTabela is Nothing only before any lookup has opened a reader. Closing it here lets the
        ' next command run on gConn, because an open reader blocks other commands on the same
        ' connection.
        If drTabela IsNot Nothing Then drTabela.Close()

        ' cmd was created in AtualizaRecordset; it is disposed here, after the reader is closed,
        ' because the lookup path leaves both open for the caller.
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Returns the [Tipo de Combustivel] of one row of the company that uses the product code, or
    ''' "" when no row does; the fields are not touched. With no ORDER BY, the database decides
    ''' which row is read when several share the product.
    ''' </summary>
    Public Function LocalizarCodigoProduto(ByVal pEmpresa As Short, ByVal pCodigo As Integer) As String
        '==============================================================================
        '   ROTINA..: LocalizarCodigoProduto
        '   FUNÇÃO..: Localizar um registro na tabela Bomba.
        '==============================================================================
        LocalizarCodigoProduto = ""
        Dim sCondicao As String

        sCondicao = "WHERE Empresa = " & CStr(pEmpresa)
        sCondicao = sCondicao & " AND [Codigo do Produto] = " & CStr(pCodigo)

        gSQL = PreparaSQL(sCondicao)

        If Localizar(1) Then
            ' Read before the reader is closed below; the column value becomes the String result
            ' through the implicit conversion allowed by Option Strict Off.
            LocalizarCodigoProduto = drTabela.Item("Tipo de Combustivel") '--> Registro encontrado

        End If

        If drTabela IsNot Nothing Then drTabela.Close()

        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Moves to the row with the largest Codigo below the current mCodigo within mEmpresa, so the
    ''' fields must already hold a loaded row. For example, with codes 3, 5 and 9 and mCodigo 5, the
    ''' filter keeps 3, and the descending order with TOP 1 loads it. From 3 nothing matches, so the
    ''' result is False and the fields stay on 3.
    ''' </summary>
    Public Function LocalizarAnterior() As Boolean
        '==============================================================================
        '   ROTINA..: LocalizarAnterior
        '   FUNÇÃO..: Ler o registro que antecede ao atual
        '==============================================================================
        LocalizarAnterior = False 'Valor padrão para a função
        Dim sCondicao As String

        sCondicao = "WHERE Empresa = " & CStr(mEmpresa)
        sCondicao = sCondicao & " AND Codigo < " & CStr(mCodigo)

        ' DESC is what turns "any smaller code" into "the nearest smaller code" once TOP 1 is
        ' applied.
        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo DESC")

        If Localizar(1) Then
            LocalizarAnterior = True '--> Registro encontrado
            AtribuiValor()

        End If

        If drTabela IsNot Nothing Then drTabela.Close()

        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the row with the smallest Codigo for the company already in mEmpresa. Unlike
    ''' LocalizarUltimo, it takes no parameter, so mEmpresa must be set first.
    ''' </summary>
    Public Function LocalizarPrimeiro() As Boolean
        '==============================================================================
        '   ROTINA..: LocalizarPrimeiro
        '   FUNÇÃO..: Ler o primeiro registro
        '==============================================================================
        LocalizarPrimeiro = False 'Valor padrão para a função
        Dim sCondicao As String

        sCondicao = "WHERE Empresa = " & CStr(mEmpresa)

        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo ASC")

        If Localizar(1) Then
            LocalizarPrimeiro = True '--> Registro encontrado
            AtribuiValor()

        End If

        If drTabela IsNot Nothing Then drTabela.Close()

        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Mirror of LocalizarAnterior, using Codigo &gt; mCodigo in ascending order. From 5 among 3, 5
    ''' and 9 it moves to 9; from 9 it returns False and leaves the fields unchanged.
    ''' </summary>
    Public Function LocalizarProximo() As Boolean
        '==============================================================================
        '   ROTINA..: LocalizarProximo
        '   FUNÇÃO..: Ler o registro que sucede ao atual
        '==============================================================================
        LocalizarProximo = False 'Valor padrão para a função
        Dim sCondicao As String

        sCondicao = "WHERE Empresa = " & CStr(mEmpresa)
        sCondicao = sCondicao & " AND Codigo > " & CStr(mCodigo)

        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo ASC")

        If Localizar(1) Then
            LocalizarProximo = True '--> Registro encontrado
            AtribuiValor()

        End If

        If drTabela IsNot Nothing Then drTabela.Close()

        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the first row of the company whose [Tipo de Combustivel] equals the given text.
    ''' Without an ORDER BY, the row chosen among several matches is whichever the database returns
    ''' first.
    ''' </summary>
    Public Function LocalizarTipoCombustivel(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String) As Boolean
        '==============================================================================
        '   ROTINA..: LocalizarTipoCombustivel
        '   FUNÇÃO..: Localizar um registro na tabela Bomba.
        '==============================================================================
        LocalizarTipoCombustivel = False 'Valor padrão para a função
        Dim sCondicao As String

        sCondicao = "WHERE Empresa = " & CStr(pEmpresa)
        ' The text value goes through PreparaTexto, while the numeric key is joined with CStr
        ' directly.
        sCondicao = sCondicao & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)

        gSQL = PreparaSQL(sCondicao)

        If Localizar(1) Then
            LocalizarTipoCombustivel = True '--> Registro encontrado
            AtribuiValor()

        End If

        If drTabela IsNot Nothing Then drTabela.Close()

        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Matches the same way as LocalizarTipoCombustivel, plus a match on [Tipo de Preco]. Here the
    ''' rows are ordered by Codigo ascending, so among several matches the one with the lowest
    ''' Codigo is loaded.
    ''' </summary>
    Public Function LocalizarTipoCombustivelPreco(ByVal pEmpresa As Short, ByVal pTipoCombustivel As String, ByVal pTipoPreco As String) As Boolean
        '==============================================================================
        '   ROTINA..: LocalizarTipoCombustivelPreco
        '   FUNÇÃO..: Localizar um registro na tabela Bomba.
        '==============================================================================
        LocalizarTipoCombustivelPreco = False 'Valor padrão para a função
        Dim sCondicao As String

        sCondicao = "WHERE Empresa = " & CStr(pEmpresa)
        sCondicao = sCondicao & " AND [Tipo de Combustivel] = " & PreparaTexto(pTipoCombustivel)
        sCondicao = sCondicao & " AND [Tipo de Preco] = " & PreparaTexto(pTipoPreco)

        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo ASC")

        If Localizar(1) Then
            LocalizarTipoCombustivelPreco = True '--> Registro encontrado
            AtribuiValor()

        End If

        If drTabela IsNot Nothing Then drTabela.Close()

        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Loads the row with the largest Codigo for pEmpresa, picked by descending order with TOP 1.
    ''' On success, AtribuiValor also sets mEmpresa to pEmpresa, so LocalizarAnterior can follow on
    ''' from here.
    ''' </summary>
    Public Function LocalizarUltimo(ByVal pEmpresa As Short) As Boolean
        '==============================================================================
        '   ROTINA..: LocalizarUltimo
        '   FUNÇÃO..: Ler o último registro
        '==============================================================================
        LocalizarUltimo = False 'Valor padrão para a função
        Dim sCondicao As String

        sCondicao = "WHERE Empresa = " & CStr(pEmpresa)

        gSQL = PreparaSQL(sCondicao, "ORDER BY Codigo DESC")

        If Localizar(1) Then
            LocalizarUltimo = True '--> Registro encontrado
            AtribuiValor()

        End If

        If drTabela IsNot Nothing Then drTabela.Close()

        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Runs pSQL exactly as given and returns every row it yields in a DataSet table named "Bomba";
    ''' the query is not limited to the Bomba table. On failure it shows a message box, and because
    ''' no Return is reached the function returns Nothing, so callers must check for that before
    ''' use.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        '=======================================================================
        '   ROTINA..: MontaDS()
        '   FUNÇÃO..: Retornar um DataSet com a tabela Bomba
        '   OBS.....: Utilizar ao invés do método "LocalizarCodigo" quando:
        '             -> For necessário exibir mais de 1 registro;
        '             -> O objetivo é montar um grid ou listview.
        '=======================================================================
        Dim ds As New DataSet

        Try
            ' The adapter is kept in daTabela. Fill opens gConn itself if it is closed and closes
            ' it again afterwards, and leaves it as it is if it was already open.
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Bomba")
            Return ds
        Catch oExcept As Exception
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

    End Function

#Region "Rotinas Internas"
    ''' <summary>
    ''' Copies the 15 columns of the current drTabela row into the properties by column name, so the
    ''' SELECT in PreparaSQL must include every name read here. If a value cannot convert, for
    ''' example a DBNull into a String property, the fields set before that step hold the new row
    ''' and the later ones keep the old row. Errors are only logged through CriaLogRN, and the
    ''' calling lookup still reports the row as found.
    ''' </summary>
    Private Sub AtribuiValor()
        '------------------------------------------------------------------------------
        Dim xLocal As Short
        '------------------------------------------------------------------------------
        Try
            ' Each number is set just before the assignment it labels, so the number in the log
            ' entry names the step that failed; for example, xLocal=10 points at [Numero de
            ' Serie].
            xLocal = 1
            Me.Empresa = drTabela.Item("Empresa")
            xLocal = 2
            Me.Codigo = drTabela.Item("Codigo")
            xLocal = 3
            Me.TipoCombustivel = drTabela.Item("Tipo de Combustivel")
            xLocal = 4
            Me.PrecoCusto = drTabela.Item("Preco de Custo")
            xLocal = 5
            Me.PrecoVenda = drTabela.Item("Preco de Venda")
            xLocal = 6
            Me.NumeroTanque = drTabela.Item("Numero do Tanque")
            xLocal = 7
            Me.NumeroIlha = drTabela.Item("Numero da Ilha")
            xLocal = 8
            Me.TipoPreco = drTabela.Item("Tipo de Preco")
            xLocal = 9
            Me.CodigoProduto = drTabela.Item("Codigo do Produto")
            xLocal = 10
            Me.NumeroSerie = drTabela.Item("Numero de Serie")
            xLocal = 11
            Me.CodigoFisicoBomba = drTabela.Item("Codigo Fisico da Bomba")
            xLocal = 12
            Me.CodigoFisicoBico = drTabela.Item("Codigo Fisico do Bico")
            xLocal = 13
            Me.LadoFisicoBico = drTabela.Item("Lado Fisico do Bico")
            xLocal = 14
            Me.PontoAtendimentoBomba = drTabela.Item("Ponto de Atendimento da Bomba")
            xLocal = 15
            Me.LadoFisicoPA = drTabela.Item("Lado Fisico do PA")
         Catch oExcept As Exception
            CriaLogRN(Me.GetType.Name & ":AtribuiValor - Erro não identificado.", Err.Description, "xLocal=" & CStr(xLocal))
         End Try

    End Sub

    'Atualiza o CommandText e retorna um Recordset de acordo com os parâmetros
    Private Function AtualizaRecordset(ByVal pQtdRegistro As Short, _
                                       ByVal pLeRegistro As Boolean) As Boolean
        ' Runs gSQL as a reader, limited to pQtdRegistro rows when that is above 0, and leaves the
        ' reader in drTabela and the command in cmd for the caller to close and dispose. With
        ' pLeRegistro True it also moves to the first row and returns True only if one exists;
        ' with False it returns True as soon as the reader opens.
        AtualizaRecordset = False
        ' The length is taken before TOP is inserted, so the Mid below copies exactly the rest of
        ' the original text.
        Dim nTamanhoSql As Short = Len(gSQL)

        If pQtdRegistro > 0 Then
            ' Splits after the first six characters, which must be "SELECT". For example, "SELECT
            ' Empresa, Codigo ... WHERE Empresa = 1" with 1 becomes "SELECT TOP 1 Empresa, Codigo
            ' ... WHERE Empresa = 1". The rewritten text is stored back in gSQL.
            gSQL = Mid(gSQL, 1, 6) & " TOP " & CStr(pQtdRegistro) & Mid(gSQL, 7, nTamanhoSql - 6)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            ' From here on drTabela stays open; every path out of this function leaves closing it
            ' to the caller.
            drTabela = cmd.ExecuteReader

            If pLeRegistro Then
                If drTabela.Read() Then
                    AtualizaRecordset = True
                    '--> Registro encontrado
                Else
                    '--> Não há RECORD
                End If
            Else
                ' The reader is open but still positioned before its first row, so the caller must
                ' call Read itself.
                AtualizaRecordset = True
                '--> RECORD criado OK
            End If
        Catch oExcept As Exception
            ' On an error drTabela is not replaced, so the caller's Close acts on whatever reader
            ' the field already held.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    'Chama a função "AtualizaRecordset"
    Private Function Localizar(ByVal pQtdRegistro As Short, Optional ByVal pLeRegistro As Boolean = True) As Boolean
        '==============================================================================
        '   ROTINA..:  Localizar
        '   FUNÇÃO..:  Localizar um registro na tabela Bomba
        '==============================================================================
        Localizar = False 'Valor padrão para a função

        'Atualiza o objeto RecordSet para poder realizar a busca
        If AtualizaRecordset(pQtdRegistro, pLeRegistro) Then
            ' The result is exactly AtualizaRecordset's; every lookup in this class passes 1 and
            ' relies on the default pLeRegistro True.
            Localizar = True 'Registro encontrado
        End If

    End Function

    ''' <summary>
    ''' Builds a SELECT of all 15 columns of Bomba, followed by the condition and the optional
    ''' order. For example, "WHERE Empresa = 1" with no order gives "SELECT ... FROM Bomba WHERE
    ''' Empresa = 1". Callers store the result in gSQL, which AtualizaRecordset then rewrites with
    ''' TOP.
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, Optional ByVal pTipoOrdem As String = "") As String
        '==============================================================================
        '   ROTINA..:  Preparar SQL
        '   FUNÇÃO..:  Montar os comandos SQL para que possa ser efetuada
        '              a leitura em um registro da tabela Bomba. 
        '   PARÁMETROS:
        '              A cláusula pCondicao é usada para ler um único
        '              registro, e é composta apenas por campos chave da tabela.
        '              A cláusula pTipoOrdem permite que o registro seja
        '              lido na ordem DESC ou ASC.
        '==============================================================================
        Dim sSQL As String

        ' The column names listed here are the ones AtribuiValor reads by name, so the two lists
        ' must change together.
        sSQL = "SELECT Empresa, Codigo, [Tipo de Combustivel], [Preco de Custo], [Preco de Venda], [Numero do Tanque], [Numero da Ilha], [Tipo de Preco], [Codigo do Produto], [Numero de Serie], [Codigo Fisico da Bomba], [Codigo Fisico do Bico], [Lado Fisico do Bico], [Ponto de Atendimento da Bomba], [Lado Fisico do PA] FROM Bomba " & pCondicao & " " & pTipoOrdem

        ' Trim removes the trailing space left behind when pTipoOrdem is empty.
        PreparaSQL = Trim(sSQL)

    End Function
#End Region

End Class
