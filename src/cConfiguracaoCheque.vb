' Stores the cheque layout for one pair of Empresa and Tipo de Cheque in the ConfiguracaoCheque
' table: sixteen Decimal values, one Superior and one Esquerda value for each of Valor, Extenso 1,
' Extenso 2, Favorecido, Cidade, Dia, Mes and Ano. For a lookup, LocalizarCodigo builds a SELECT
' with PreparaSQL and hands it to Localizar, which calls AtualizaRecordset to run it with TOP 1.
' AtribuiValor then copies the first row into the properties. Incluir, Alterar and Excluir each
' build the shared gSQL string and run it on gConn through a new OleDbCommand, returning True only
' when at least one row is affected. Database errors are shown in a MessageBox and the method
' returns False.
Option Strict Off
Option Explicit On 

Imports System.Windows.Forms

Public Class cConfiguracaoCheque

    ''' <summary>
    ''' Empresa and TipoCheque together identify a row; every WHERE clause in this class filters on
    ''' both.
    ''' </summary>
    Private mEmpresa As Short
    Private mTipoCheque As Short
    Private mValorSuperior As Decimal
    Private mValorEsquerda As Decimal
    Private mExtenso1Superior As Decimal
    Private mExtenso1Esquerda As Decimal
    Private mExtenso2Superior As Decimal
    Private mExtenso2Esquerda As Decimal
    Private mFavorecidoSuperior As Decimal
    Private mFavorecidoEsquerda As Decimal
    Private mCidadeSuperior As Decimal
    Private mCidadeEsquerda As Decimal
    Private mDiaSuperior As Decimal
    Private mDiaEsquerda As Decimal
    Private mMesSuperior As Decimal
    Private mMesEsquerda As Decimal
    Private mAnoSuperior As Decimal
    Private mAnoEsquerda As Decimal

    Private daTabela As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' AtualizaRecordset opens this reader and leaves it open so AtribuiValor can read the current
    ''' row; LocalizarCodigo closes it afterwards.
    ''' </summary>
    Private drTabela As OleDb.OleDbDataReader
    ''' <summary>
    ''' Every query method assigns a new command here and disposes it when it is done.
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
    Public Property TipoCheque() As Short
        Get
            TipoCheque = mTipoCheque
        End Get
        Set(ByVal Value As Short)
            mTipoCheque = Value
        End Set
    End Property
    Public Property ValorSuperior() As Decimal
        Get
            ValorSuperior = mValorSuperior
        End Get
        Set(ByVal Value As Decimal)
            mValorSuperior = Value
        End Set
    End Property
    Public Property ValorEsquerda() As Decimal
        Get
            ValorEsquerda = mValorEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mValorEsquerda = Value
        End Set
    End Property
    Public Property Extenso1Superior() As Decimal
        Get
            Extenso1Superior = mExtenso1Superior
        End Get
        Set(ByVal Value As Decimal)
            mExtenso1Superior = Value
        End Set
    End Property
    Public Property Extenso1Esquerda() As Decimal
        Get
            Extenso1Esquerda = mExtenso1Esquerda
        End Get
        Set(ByVal Value As Decimal)
            mExtenso1Esquerda = Value
        End Set
    End Property
    Public Property Extenso2Superior() As Decimal
        Get
            Extenso2Superior = mExtenso2Superior
        End Get
        Set(ByVal Value As Decimal)
            mExtenso2Superior = Value
        End Set
    End Property
    Public Property Extenso2Esquerda() As Decimal
        Get
            Extenso2Esquerda = mExtenso2Esquerda
        End Get
        Set(ByVal Value As Decimal)
            mExtenso2Esquerda = Value
        End Set
    End Property
    Public Property FavorecidoSuperior() As Decimal
        Get
            FavorecidoSuperior = mFavorecidoSuperior
        End Get
        Set(ByVal Value As Decimal)
            mFavorecidoSuperior = Value
        End Set
    End Property
    Public Property FavorecidoEsquerda() As Decimal
        Get
            FavorecidoEsquerda = mFavorecidoEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mFavorecidoEsquerda = Value
        End Set
    End Property
    Public Property CidadeSuperior() As Decimal
        Get
            CidadeSuperior = mCidadeSuperior
        End Get
        Set(ByVal Value As Decimal)
            mCidadeSuperior = Value
        End Set
    End Property
    Public Property CidadeEsquerda() As Decimal
        Get
            CidadeEsquerda = mCidadeEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mCidadeEsquerda = Value
        End Set
    End Property
    Public Property DiaSuperior() As Decimal
        Get
            DiaSuperior = mDiaSuperior
        End Get
        Set(ByVal Value As Decimal)
            mDiaSuperior = Value
        End Set
    End Property
    Public Property DiaEsquerda() As Decimal
        Get
            DiaEsquerda = mDiaEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mDiaEsquerda = Value
        End Set
    End Property
    Public Property MesSuperior() As Decimal
        Get
            MesSuperior = mMesSuperior
        End Get
        Set(ByVal Value As Decimal)
            mMesSuperior = Value
        End Set
    End Property
    Public Property MesEsquerda() As Decimal
        Get
            MesEsquerda = mMesEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mMesEsquerda = Value
        End Set
    End Property
    Public Property AnoSuperior() As Decimal
        Get
            AnoSuperior = mAnoSuperior
        End Get
        Set(ByVal Value As Decimal)
            mAnoSuperior = Value
        End Set
    End Property
    Public Property AnoEsquerda() As Decimal
        Get
            AnoEsquerda = mAnoEsquerda
        End Get
        Set(ByVal Value As Decimal)
            mAnoEsquerda = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True and loads the properties only when a row matches both keys; otherwise the
    ''' properties keep their earlier values. Example: LocalizarCodigo(1, 2) builds the filter WHERE
    ''' Empresa = 1 AND [Tipo de Cheque] = 2, and the query runs as SELECT TOP 1 ... with that
    ''' filter.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pTipoCheque As Short) As Boolean

        Dim wCondicao As String

        LocalizarCodigo = False

        wCondicao = " WHERE Empresa = " & pEmpresa
        wCondicao = wCondicao & "   AND [Tipo de Cheque] = " & pTipoCheque

        ' No ordering is passed, so if keys repeat, the row TOP 1 returns is whichever the
        ' provider yields first.
        gSQL = PreparaSQL(wCondicao, "")

        ' Asking for one row with xLeRegistro True means AtribuiValor runs only after Read has
        ' positioned on a row.
        If Localizar(1, True) Then
            AtribuiValor()
            LocalizarCodigo = True
        End If

        ' drTabela is Nothing if the query failed before ExecuteReader. The reader is closed here
        ' because an open OleDb reader blocks other commands on the same connection.
        If Not drTabela Is Nothing Then
            drTabela.Close()
        End If
        cmd.Dispose()

    End Function

    ''' <summary>
    ''' Inserts a row from the current field values. Returns True when ExecuteNonQuery reports an
    ''' affected row, and False after any error.
    ''' </summary>
    Public Function Incluir() As Boolean

        Incluir = False

        Try

            ' The column order here must match the order of the sqlNumero and sqlValor calls
            ' below, because VALUES is positional. The last call ends the list with " )".
            gSQL = "INSERT INTO ConfiguracaoCheque ( Empresa, [Tipo de Cheque], "
            gSQL = gSQL & "[Valor Superior], [Valor Esquerda], [Extenso 1 Superior], [Extenso 1 Esquerda], [Extenso 2 Superior], "
            gSQL = gSQL & "[Extenso 2 Esquerda], [Favorecido Superior], [Favorecido Esquerda], [Cidade Superior], [Cidade Esquerda], "
            gSQL = gSQL & "[Dia Superior], [Dia Esquerda], [Mes Superior], [Mes Esquerda], [Ano Superior], "
            gSQL = gSQL & "[Ano Esquerda] ) VALUES ( "
            ' The two key fields go through sqlNumero and the Decimal fields through sqlValor;
            ' CStr formats each value using the current culture.
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mTipoCheque), ", ")
            sqlValor(1, CStr(mValorSuperior), ", ")
            sqlValor(1, CStr(mValorEsquerda), ", ")
            sqlValor(1, CStr(mExtenso1Superior), ", ")
            sqlValor(1, CStr(mExtenso1Esquerda), ", ")
            sqlValor(1, CStr(mExtenso2Superior), ", ")
            sqlValor(1, CStr(mExtenso2Esquerda), ", ")
            sqlValor(1, CStr(mFavorecidoSuperior), ", ")
            sqlValor(1, CStr(mFavorecidoEsquerda), ", ")
            sqlValor(1, CStr(mCidadeSuperior), ", ")
            sqlValor(1, CStr(mCidadeEsquerda), ", ")
            sqlValor(1, CStr(mDiaSuperior), ", ")
            sqlValor(1, CStr(mDiaEsquerda), ", ")
            sqlValor(1, CStr(mMesSuperior), ", ")
            sqlValor(1, CStr(mMesEsquerda), ", ")
            sqlValor(1, CStr(mAnoSuperior), ", ")
            sqlValor(1, CStr(mAnoEsquerda), " )")

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' A count of zero leaves the result False and shows no message.
            If cmd.ExecuteNonQuery > 0 Then
                Incluir = True
            End If

        Catch
            ' Err.Description carries the message of the exception caught here.
            MessageBox.Show(Err.Description, "Erro: Incluir", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Overwrites every column of the row matching pEmpresa and pTipoCheque, including both key
    ''' columns. If the fields hold different keys from the parameters, the row moves to the new
    ''' keys.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pTipoCheque As Short) As Boolean

        Alterar = False

        Try

            gSQL = "UPDATE ConfiguracaoCheque SET "
            ' Only this first fragment has no leading comma; every later one starts with ", ",
            ' which keeps the SET list comma separated.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", [Tipo de Cheque] = ", CStr(mTipoCheque))
            sqlValor(2, ", [Valor Superior] = ", CStr(mValorSuperior))
            sqlValor(2, ", [Valor Esquerda] = ", CStr(mValorEsquerda))
            sqlValor(2, ", [Extenso 1 Superior] = ", CStr(mExtenso1Superior))
            sqlValor(2, ", [Extenso 1 Esquerda] = ", CStr(mExtenso1Esquerda))
            sqlValor(2, ", [Extenso 2 Superior] = ", CStr(mExtenso2Superior))
            sqlValor(2, ", [Extenso 2 Esquerda] = ", CStr(mExtenso2Esquerda))
            sqlValor(2, ", [Favorecido Superior] = ", CStr(mFavorecidoSuperior))
            sqlValor(2, ", [Favorecido Esquerda] = ", CStr(mFavorecidoEsquerda))
            sqlValor(2, ", [Cidade Superior] = ", CStr(mCidadeSuperior))
            sqlValor(2, ", [Cidade Esquerda] = ", CStr(mCidadeEsquerda))
            sqlValor(2, ", [Dia Superior] = ", CStr(mDiaSuperior))
            sqlValor(2, ", [Dia Esquerda] = ", CStr(mDiaEsquerda))
            sqlValor(2, ", [Mes Superior] = ", CStr(mMesSuperior))
            sqlValor(2, ", [Mes Esquerda] = ", CStr(mMesEsquerda))
            sqlValor(2, ", [Ano Superior] = ", CStr(mAnoSuperior))
            sqlValor(2, ", [Ano Esquerda] = ", CStr(mAnoEsquerda))

            ' The WHERE uses the parameters rather than mEmpresa and mTipoCheque, so the row is
            ' found by the keys it had before the change.
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND [Tipo de Cheque] = " & pTipoCheque

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' Zero affected rows means no row had those keys.
            If cmd.ExecuteNonQuery > 0 Then
                Alterar = True
            End If

        Catch
            MessageBox.Show(Err.Description, "Erro: Alterar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            cmd.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Deletes the rows matching both keys. The property values are neither used nor cleared.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pTipoCheque As Short) As Boolean

        Excluir = False

        Try

            gSQL = "DELETE FROM ConfiguracaoCheque"
            gSQL = gSQL & " WHERE Empresa = " & pEmpresa
            gSQL = gSQL & "   AND [Tipo de Cheque] = " & pTipoCheque

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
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
    ''' Builds a SELECT of the same eighteen columns that AtribuiValor reads. Trim drops the
    ''' trailing space left when xTipoOrdem is empty. Example: the condition " WHERE Empresa = 1"
    ''' with an empty order gives "SELECT ... FROM ConfiguracaoCheque  WHERE Empresa = 1".
    ''' </summary>
    Private Function PreparaSQL(ByVal xCondicao As String, ByVal xTipoOrdem As String) As String

        Dim wSQL As String

        wSQL = Trim("SELECT Empresa, [Tipo de Cheque], [Valor Superior], [Valor Esquerda], [Extenso 1 Superior], [Extenso 1 Esquerda], [Extenso 2 Superior], [Extenso 2 Esquerda], [Favorecido Superior], [Favorecido Esquerda], [Cidade Superior], [Cidade Esquerda], [Dia Superior], [Dia Esquerda], [Mes Superior], [Mes Esquerda], [Ano Superior], [Ano Esquerda] FROM ConfiguracaoCheque " & xCondicao & " " & xTipoOrdem)

        PreparaSQL = wSQL

    End Function

    ''' <summary>
    ''' Runs gSQL as a reader kept in drTabela. With xLeRegistro True it returns True only when a
    ''' first row exists. With False it returns True as soon as the reader opens, leaving the caller
    ''' to loop over Read.
    ''' </summary>
    Private Function AtualizaRecordset(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        'Inserir na statment qual a quantidade de registro
        'que quer retornar(TOP 1).
        'Para pegar todos coloque ZERO (xQtdRegistro).
        Dim xTam As Short

        AtualizaRecordset = False

        xTam = Len(gSQL)

        If xQtdRegistro > 0 Then
            ' Inserts TOP n after the first six characters and rewrites gSQL in place, which
            ' requires gSQL to start with SELECT. Example: "SELECT Empresa, ..." with n = 1
            ' becomes "SELECT" & " TOP 1" & " Empresa, ...", which is "SELECT TOP 1 Empresa, ...".
            gSQL = Mid(gSQL, 1, 6) & " TOP " & xQtdRegistro & Mid(gSQL, 7, xTam - 6)
        End If

        Try

            cmd = New OleDb.OleDbCommand(gSQL, gConn)
            ' The reader stays open after this method returns, and the caller must close it.
            drTabela = cmd.ExecuteReader()
            If xLeRegistro Then 'Se passou falso, indica que eu nao preciso ler um registro ( Do While drTabela.Read())
                If drTabela.Read() Then
                    AtualizaRecordset = True
                End If
            Else
                AtualizaRecordset = True 'Retorna sucesso a funcao
            End If

        Catch
            ' After an error the result stays False.
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Function

    ''' <summary>
    ''' Copies the current reader row through the property setters. With Option Strict Off, each
    ''' Object value is converted implicitly, so a DBNull column raises an InvalidCastException that
    ''' nothing here catches.
    ''' </summary>
    Private Sub AtribuiValor()

        Me.Empresa = drTabela.Item("Empresa")
        Me.TipoCheque = drTabela.Item("Tipo de Cheque")
        Me.ValorSuperior = drTabela.Item("Valor Superior")
        Me.ValorEsquerda = drTabela.Item("Valor Esquerda")
        Me.Extenso1Superior = drTabela.Item("Extenso 1 Superior")
        Me.Extenso1Esquerda = drTabela.Item("Extenso 1 Esquerda")
        Me.Extenso2Superior = drTabela.Item("Extenso 2 Superior")
        Me.Extenso2Esquerda = drTabela.Item("Extenso 2 Esquerda")
        Me.FavorecidoSuperior = drTabela.Item("Favorecido Superior")
        Me.FavorecidoEsquerda = drTabela.Item("Favorecido Esquerda")
        Me.CidadeSuperior = drTabela.Item("Cidade Superior")
        Me.CidadeEsquerda = drTabela.Item("Cidade Esquerda")
        Me.DiaSuperior = drTabela.Item("Dia Superior")
        Me.DiaEsquerda = drTabela.Item("Dia Esquerda")
        Me.MesSuperior = drTabela.Item("Mes Superior")
        Me.MesEsquerda = drTabela.Item("Mes Esquerda")
        Me.AnoSuperior = drTabela.Item("Ano Superior")
        Me.AnoEsquerda = drTabela.Item("Ano Esquerda")

    End Sub

    ''' <summary>
    ''' Calls AtualizaRecordset with the same arguments and returns its result unchanged.
    ''' </summary>
    Private Function Localizar(ByVal xQtdRegistro As Short, ByVal xLeRegistro As Boolean) As Boolean

        Localizar = False

        If AtualizaRecordset(xQtdRegistro, xLeRegistro) Then
            Localizar = True
        End If

    End Function
End Class
