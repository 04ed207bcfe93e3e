' Holds one item row of the Movimento_Cupom_Fiscal_Item table in private fields exposed as
' properties, and moves it to and from the database over the shared connection gConn. Incluir and
' Alterar build their SQL text in the shared gSQL from the current field values, while Alterar,
' Excluir and LocalizarCodigo pick the row by the five key values passed as arguments: Empresa,
' Codigo da Ecf, Data, Numero do Cupom and Ordem. LocalizarCodigo goes through PreparaSQL,
' Localizar and AtribuiValor, so a successful find overwrites every property with the row read.
' Tipo de Combustivel alone is sent as a positional parameter, so that Nothing can be written as
' NULL. Option Strict Off lets AtribuiValor assign the reader's Object values straight into typed
' properties.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class cMovimentoCupomFiscalItem
    ''' <summary>
    ''' Each field mirrors the table column whose position and SQL type its trailing comment gives,
    ''' and the order matches the column lists in Incluir and PreparaSQL.
    ''' </summary>
    Private mEmpresa As Short ' Col: 1 Tipo: SMALLINT
    Private mNumeroCupom As Integer ' Col: 2 Tipo: INT
    Private mData As Date ' Col: 3 Tipo: SMALLDATETIME
    Private mOrdem As Short ' Col: 4 Tipo: SMALLINT
    Private mCodigoProduto As Integer ' Col: 5 Tipo: INT
    Private mValorUnitario As Decimal ' Col: 6 Tipo: DECIMAL
    Private mQuantidade As Decimal ' Col: 7 Tipo: DECIMAL
    Private mValorTotal As Decimal ' Col: 8 Tipo: DECIMAL
    Private mItemCancelado As Boolean ' Col: 9 Tipo: BIT
    Private mValorDesconto As Decimal ' Col: 10 Tipo: DECIMAL
    Private mValorAcrescimo As Decimal ' Col: 11 Tipo: DECIMAL
    Private mDescontoEmbutido As Boolean ' Col: 12 Tipo: BIT
    Private mPeriodo As Short ' Col: 13 Tipo: TINYINT
    ''' <summary>
    ''' Nothing here stands for a NULL column: AtribuiValor sets it from a NULL, and
    ''' ValorTipoCombustivel turns it back into NULL on write.
    ''' </summary>
    Private mTipoCombustivel As String ' Col: 14 Tipo: CHAR
    Private mCodigoEcf As Short ' Col: 15 Tipo: SMALLINT
    Private mCodigoAliquota As Short ' Col: 16 Tipo: SMALLINT
    Private mCodigoGrupo As Short ' Col: 17 Tipo: SMALLINT

    ''' <summary>
    ''' These are shared by the methods below. cmd is replaced on every call, and drTabela stays
    ''' open after Localizar when its pFecha argument is False.
    ''' </summary>
    Private daTabela As OleDbDataAdapter
    Private drTabela As OleDbDataReader
    Private cmd As OleDbCommand

    Public Property Empresa() As Short
        Get
            Empresa = mEmpresa
        End Get
        Set(ByVal Value As Short)
            mEmpresa = Value
        End Set
    End Property

    Public Property NumeroCupom() As Integer
        Get
            NumeroCupom = mNumeroCupom
        End Get
        Set(ByVal Value As Integer)
            mNumeroCupom = Value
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

    Public Property Ordem() As Short
        Get
            Ordem = mOrdem
        End Get
        Set(ByVal Value As Short)
            mOrdem = Value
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

    Public Property ValorUnitario() As Decimal
        Get
            ValorUnitario = mValorUnitario
        End Get
        Set(ByVal Value As Decimal)
            mValorUnitario = Value
        End Set
    End Property

    Public Property Quantidade() As Decimal
        Get
            Quantidade = mQuantidade
        End Get
        Set(ByVal Value As Decimal)
            mQuantidade = Value
        End Set
    End Property

    Public Property ValorTotal() As Decimal
        Get
            ValorTotal = mValorTotal
        End Get
        Set(ByVal Value As Decimal)
            mValorTotal = Value
        End Set
    End Property

    Public Property ItemCancelado() As Boolean
        Get
            ItemCancelado = mItemCancelado
        End Get
        Set(ByVal Value As Boolean)
            mItemCancelado = Value
        End Set
    End Property

    Public Property ValorDesconto() As Decimal
        Get
            ValorDesconto = mValorDesconto
        End Get
        Set(ByVal Value As Decimal)
            mValorDesconto = Value
        End Set
    End Property

    Public Property ValorAcrescimo() As Decimal
        Get
            ValorAcrescimo = mValorAcrescimo
        End Get
        Set(ByVal Value As Decimal)
            mValorAcrescimo = Value
        End Set
    End Property

    Public Property DescontoEmbutido() As Boolean
        Get
            DescontoEmbutido = mDescontoEmbutido
        End Get
        Set(ByVal Value As Boolean)
            mDescontoEmbutido = Value
        End Set
    End Property


    Public Property Periodo() As Short
        Get
            Periodo = mPeriodo
        End Get
        Set(ByVal Value As Short)
            mPeriodo = Value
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

    Public Property CodigoEcf() As Short
        Get
            CodigoEcf = mCodigoEcf
        End Get
        Set(ByVal Value As Short)
            mCodigoEcf = Value
        End Set
    End Property

    Public Property CodigoGrupo() As Short
        Get
            CodigoGrupo = mCodigoGrupo
        End Get
        Set(ByVal Value As Short)
            mCodigoGrupo = Value
        End Set
    End Property

    Public Property CodigoAliquota() As Short
        Get
            CodigoAliquota = mCodigoAliquota
        End Get
        Set(ByVal Value As Short)
            mCodigoAliquota = Value
        End Set
    End Property

    ''' <summary>
    ''' The arguments identify the row to change, not the fields, so updating the key columns from
    ''' the fields can move a row to a new key. It returns True only when at least one row was
    ''' updated, and False after showing a message on any error.
    ''' </summary>
    Public Function Alterar(ByVal pEmpresa As Short, ByVal pCodigoEcf As Short, _
                            ByVal pData As Date, ByVal pNumeroCupom As Integer, _
                            ByVal pOrdem As Short) As Boolean


        Alterar = False
        Try
            'Monta o SQL
            gSQL = "UPDATE Movimento_Cupom_Fiscal_Item SET "
            ' Each helper is called with mode 2 and given the column prefix and then the value
            ' text, the prefix starting with a comma after the first column.
            sqlNumero(2, "Empresa = ", CStr(mEmpresa))
            sqlNumero(2, ", [Numero do Cupom] = ", CStr(mNumeroCupom))
            sqlData(2, ", Data = ", CStr(mData))
            sqlNumero(2, ", Ordem = ", CStr(mOrdem))
            sqlNumero(2, ", [Codigo do Produto] = ", CStr(mCodigoProduto))
            sqlValor(2, ", [Valor Unitario] = ", CStr(mValorUnitario))
            sqlValor(2, ", Quantidade = ", CStr(mQuantidade))
            sqlValor(2, ", [Valor Total] = ", CStr(mValorTotal))
            sqlBoolean(2, ", [Item Cancelado] = ", CStr(mItemCancelado))
            sqlValor(2, ", [Valor do Desconto] = ", CStr(mValorDesconto))
            sqlValor(2, ", [Valor do Acrescimo] = ", CStr(mValorAcrescimo))
            sqlBoolean(2, ", [Desconto Embutido] = ", CStr(mDescontoEmbutido))
            sqlNumero(2, ", Periodo = ", CStr(mPeriodo))
            ' This placeholder is filled by the single parameter added below. OleDb binds
            ' parameters by position, so the name given to it does not matter, and adding another
            ' ? before it would shift the binding.
            gSQL = gSQL & ", [Tipo de Combustivel] = ?"
            sqlNumero(2, ", [Codigo da Ecf] = ", CStr(mCodigoEcf))
            sqlNumero(2, ", [Codigo da Aliquota] = ", CStr(mCodigoAliquota))
            sqlNumero(2, ", [Codigo do Grupo] = ", CStr(mCodigoGrupo))

            ' The key is written from the arguments rather than the fields, with the date
            ' formatted by PreparaData.
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND [Codigo da Ecf] = " & CStr(pCodigoEcf)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Numero do Cupom] = " & CStr(pNumeroCupom)
            gSQL = gSQL & " AND Ordem = " & CStr(pOrdem)

            cmd = New OleDbCommand(gSQL, gConn)
            cmd.Parameters.AddWithValue("@TipoCombustivel", ValorTipoCombustivel())
            ' Zero rows affected, as when no row has the given key, leaves the result False
            ' without a message.
            If cmd.ExecuteNonQuery() > 0 Then
                Alterar = True
            End If
        Catch
            MessageBox.Show("Erro ao Alterar Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row with the given five-part key and returns True when a row was removed, or
    ''' False when none matched or after showing a message on error. The fields are neither read nor
    ''' changed.
    ''' </summary>
    Public Function Excluir(ByVal pEmpresa As Short, ByVal pCodigoEcf As Short, _
                            ByVal pData As Date, ByVal pNumeroCupom As Integer, _
                            ByVal pOrdem As Short) As Boolean
        Excluir = False
        Try
            gSQL = "DELETE FROM Movimento_Cupom_Fiscal_Item"
            gSQL = gSQL & " WHERE Empresa = " & CStr(pEmpresa)
            gSQL = gSQL & " AND [Codigo da Ecf] = " & CStr(pCodigoEcf)
            gSQL = gSQL & " AND Data = " & PreparaData(pData)
            gSQL = gSQL & " AND [Numero do Cupom] = " & CStr(pNumeroCupom)
            gSQL = gSQL & " AND Ordem = " & CStr(pOrdem)

            cmd = New OleDbCommand(gSQL, gConn)
            If cmd.ExecuteNonQuery() > 0 Then
                Excluir = True
            End If
        Catch
            MessageBox.Show("Erro ao Excluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes the current fields as a new row. Unlike Alterar and Excluir, it also records a log
    ''' entry through CriaLogRN, passing the SQL text, both when no row is inserted and when an
    ''' error is raised.
    ''' </summary>
    Public Function Incluir() As Boolean
        Incluir = False
        Try
            gSQL = "INSERT INTO Movimento_Cupom_Fiscal_Item ( Empresa, [Numero do Cupom], Data, Ordem, [Codigo do Produto], "
            gSQL += "[Valor Unitario], Quantidade, [Valor Total], [Item Cancelado], [Valor do Desconto], "
            gSQL += "[Valor do Acrescimo], [Desconto Embutido], Periodo, [Tipo de Combustivel], "
            gSQL += "[Codigo da Ecf], [Codigo da Aliquota], [Codigo do Grupo] ) VALUES ( "
            ' Mode 1 takes the value text and then the separator, and the last call closes the
            ' VALUES list with " )".
            sqlNumero(1, CStr(mEmpresa), ", ")
            sqlNumero(1, CStr(mNumeroCupom), ", ")
            sqlData(1, CStr(mData), ", ")
            sqlNumero(1, CStr(mOrdem), ", ")
            sqlNumero(1, CStr(mCodigoProduto), ", ")
            sqlValor(1, CStr(mValorUnitario), ", ")
            sqlValor(1, CStr(mQuantidade), ", ")
            sqlValor(1, CStr(mValorTotal), ", ")
            sqlBoolean(1, CStr(mItemCancelado), ", ")
            sqlValor(1, CStr(mValorDesconto), ", ")
            sqlValor(1, CStr(mValorAcrescimo), ", ")
            sqlBoolean(1, CStr(mDescontoEmbutido), ", ")
            sqlNumero(1, CStr(mPeriodo), ", ")
            ' This is the fourteenth value, in the same place as [Tipo de Combustivel] in the
            ' column list, and is bound below.
            gSQL = gSQL & "?, "
            sqlNumero(1, CStr(mCodigoEcf), ", ")
            sqlNumero(1, CStr(mCodigoAliquota), ", ")
            sqlNumero(1, CStr(mCodigoGrupo), " )")

            cmd = New OleDbCommand(gSQL, gConn)
            cmd.Parameters.AddWithValue("@TipoCombustivel", ValorTipoCombustivel())
            If cmd.ExecuteNonQuery() > 0 Then
                Incluir = True
            Else
                CriaLogRN(Me.GetType.Name & ":Incluir - Não foi possível incluir", Err.Description, gSQL)
            End If
        Catch
            CriaLogRN(Me.GetType.Name & ":Incluir - Erro inesperado", Err.Description, gSQL)
            MessageBox.Show("Erro ao Incluir Registro.", "Erro Inesperado!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads the row with the given key into the properties. It returns False, leaving the
    ''' properties as they were, when no row matches or the query fails.
    ''' </summary>
    Public Function LocalizarCodigo(ByVal pEmpresa As Short, ByVal pCodigoEcf As Short, _
                                    ByVal pData As Date, ByVal pNumeroCupom As Integer, _
                                    ByVal pOrdem As Short) As Boolean
        Dim lCondicao As String

        LocalizarCodigo = False
        lCondicao = " WHERE Empresa = " & CStr(pEmpresa)
        lCondicao = lCondicao & " AND [Codigo da Ecf] = " & CStr(pCodigoEcf)
        lCondicao = lCondicao & " AND Data = " & PreparaData(pData)
        lCondicao = lCondicao & " AND [Numero do Cupom] = " & CStr(pNumeroCupom)
        lCondicao = lCondicao & " AND Ordem = " & CStr(pOrdem)

        gSQL = PreparaSQL(lCondicao, "")
        ' Asks for at most one row, reads it, copies it into the properties and closes the reader
        ' and command.
        If Localizar(1, True, True, True) Then
            LocalizarCodigo = True
        End If
    End Function

    ''' <summary>
    ''' Fills a DataSet with any query text under the table name Movimento_Cupom_Fiscal_Item. On
    ''' error it shows the message and returns Nothing, as the result is never assigned.
    ''' </summary>
    Public Function MontaDS(ByVal pSQL As String) As DataSet
        Dim ds As New DataSet

        Try
            daTabela = New OleDbDataAdapter(pSQL, gConn)
            daTabela.Fill(ds, "Movimento_Cupom_Fiscal_Item")
            MontaDS = ds
        Catch
            MessageBox.Show(Err.Description, "Erro: MontaDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ds.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Codigo da Aliquota and Codigo do Grupo accept NULL, as 0, and Tipo de Combustivel, as
    ''' Nothing (the NULL written for an item of no fuel). A NULL in any other column fails the
    ''' assignment.
    ''' </summary>
    Private Sub AtribuiValor()
        'Recupera os valores da tabela e coloca nas propriedades
        Empresa = drTabela("Empresa")
        NumeroCupom = drTabela("Numero do Cupom")
        Data = drTabela("Data")
        Ordem = drTabela("Ordem")
        CodigoProduto = drTabela("Codigo do Produto")
        ValorUnitario = drTabela("Valor Unitario")
        Quantidade = drTabela("Quantidade")
        ValorTotal = drTabela("Valor Total")
        ItemCancelado = drTabela("Item Cancelado")
        ValorDesconto = drTabela("Valor do Desconto")
        ValorAcrescimo = drTabela("Valor do Acrescimo")
        DescontoEmbutido = drTabela("Desconto Embutido")
        Periodo = drTabela("Periodo")
        ' A NULL fuel type becomes Nothing, so that a later Alterar writes NULL back instead of
        ' text.
        If IsDBNull(drTabela("Tipo de Combustivel")) Then
            TipoCombustivel = Nothing
        Else
            TipoCombustivel = drTabela("Tipo de Combustivel")
        End If
        CodigoEcf = drTabela("Codigo da Ecf")
        If IsDBNull(drTabela("Codigo da Aliquota")) Then
            CodigoAliquota = 0
        Else
            CodigoAliquota = drTabela("Codigo da Aliquota")
        End If

        If IsDBNull(drTabela("Codigo do Grupo")) Then
            CodigoGrupo = 0
        Else
            CodigoGrupo = drTabela("Codigo do Grupo")
        End If

    End Sub

    ''' <summary>
    ''' pQtdRegistro above zero limits the query with TOP, pLeRegistro moves to the first row,
    ''' pAtribuiValor copies it into the properties, and pFecha closes the reader and command. With
    ''' pLeRegistro False it returns True without reading, and with pFecha False the open reader is
    ''' left in drTabela for the caller.
    ''' </summary>
    Private Function Localizar(ByVal pQtdRegistro As Short, _
                            ByVal pLeRegistro As Boolean, _
                            ByVal pAtribuiValor As Boolean, _
                            ByVal pFecha As Boolean) As Boolean

        ' This is the length of "SELECT", so gSQL must begin with that word for the TOP clause to
        ' land right after it.
        Const cTOPINI As Short = 6 '"SELECT " + "TOP <N>"
        Dim lTamOrigem As Short

        Localizar = False
        lTamOrigem = Len(gSQL)
        If pQtdRegistro > 0 Then
            ' Example with pQtdRegistro 1: "SELECT Empresa, ..." is split into "SELECT" and "
            ' Empresa, ...", giving "SELECT Top 1 Empresa, ...".
            gSQL = Mid(gSQL, 1, cTOPINI) & " Top " & CStr(pQtdRegistro) & Mid(gSQL, cTOPINI + 1, lTamOrigem - cTOPINI)
        End If

        Try
            cmd = New OleDbCommand(gSQL, gConn)
            drTabela = cmd.ExecuteReader
            If pLeRegistro Then
                If drTabela.Read Then
                    Localizar = True
                    If pAtribuiValor Then AtribuiValor()
                End If
            Else
                Localizar = True
            End If
        Catch
            ' This also covers a failure in AtribuiValor after a row was read, as with a NULL in a
            ' column it does not guard.
            Localizar = False
            MessageBox.Show(Err.Description, "Erro: AtualizaRecordset", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If pFecha Then
                If Not drTabela Is Nothing Then drTabela.Close()
                cmd.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Supplies the value for the [Tipo de Combustivel] parameter. Nothing is sent as DBNull.Value
    ''' so the column gets NULL, and any other string is sent as is.
    ''' </summary>
    Private Function ValorTipoCombustivel() As Object
        If mTipoCombustivel Is Nothing Then
            Return DBNull.Value
        End If
        Return mTipoCombustivel
    End Function

    ''' <summary>
    ''' Builds the SELECT used by LocalizarCodigo, listing the columns in the same order as Incluir.
    ''' Trim drops the trailing space left when pTipoOrdem is empty, and Localizar relies on the
    ''' leading "SELECT".
    ''' </summary>
    Private Function PreparaSQL(ByVal pCondicao As String, ByVal pTipoOrdem As String) As String
        Dim lSQL As String

        lSQL = "SELECT Empresa, [Numero do Cupom], Data, Ordem, [Codigo do Produto], "
        lSQL += "[Valor Unitario], Quantidade, [Valor Total], [Item Cancelado], [Valor do Desconto], "
        lSQL += "[Valor do Acrescimo], [Desconto Embutido], Periodo, [Tipo de Combustivel], "
        lSQL += "[Codigo da Ecf], [Codigo da Aliquota], [Codigo do Grupo] "
        lSQL += "FROM Movimento_Cupom_Fiscal_Item " & pCondicao & " " & pTipoOrdem

        PreparaSQL = Trim(lSQL)

    End Function

End Class
