' Cash desk: cAberturaCaixa (opening, closing, checking, receipt by finance) and cSuprimentoCaixa.
' The base of the cash-desk test classes: raw SQL on the test database and the errors logged.
Public MustInherit Class BaseCaixa
    Inherits BaseDeTeste

    ''' <summary>
    ''' Shared day for every derived test. VB date literals are month/day/year, so the literals
    ''' ending in 11 and 9 used below are the day after and the day before this one.
    ''' </summary>
    Protected Const Dia As Date = #1/10/2024#

    ''' <summary>
    ''' Runs pSQL through the inherited Consulta against sgp_data.mdb in PastaDados and hands back
    ''' its result untyped; the count checks below compare that result with Long values.
    ''' </summary>
    Protected Function Sql(ByVal pSQL As String) As Object
        Return Consulta(PastaDados & "sgp_data.mdb", pSQL)
    End Function

    ' What the classes log instead of showing (CriaLogRN writes SGP_RN_*.LOG in the data folder).
    Protected Function Logs() As String
        ' Concatenates, with no separator, the text of every SGP_RN_*.LOG in the current working
        ' directory, in the order GetFiles lists them; with no such file the result is an empty
        ' string.
        Return String.Join("", Directory.GetFiles(Directory.GetCurrentDirectory(), "SGP_RN_*.LOG").Select(Function(f) File.ReadAllText(f)))
    End Function

End Class

Public Class CaixaAberturaTests
    Inherits BaseCaixa

    ''' <summary>
    ''' Fixes company 1, cash type "P", 6:30 and movement type 1, so callers vary only date, period,
    ''' island and employee. Key arguments later follow that order: company, date, type, period,
    ''' island, employee, movement. A failed Incluir fails the calling test here.
    ''' </summary>
    Private Shared Function NovaAbertura(ByVal pData As Date, ByVal pPeriodo As Short, ByVal pIlha As Short, ByVal pFuncionario As Short) As cAberturaCaixa
        Dim abertura As New cAberturaCaixa With {.Empresa = 1, .DataAbertura = pData, .TipoCaixa = "P", .Periodo = pPeriodo, .NumeroIlha = pIlha,
                                                 .CodigoFuncionario = pFuncionario, .HoraAbertura = #6:30:00 AM#, .TipoMovimento = 1}
        Assert.True(abertura.Incluir())
        Return abertura
    End Function

    <Fact>
    Public Sub Abertura_CadastroCompleto()
        NovaAbertura(Dia, 1, 1, 7)
        NovaAbertura(Dia, 2, 1, 8)
        NovaAbertura(#1/11/2024#, 1, 1, 7)
        Dim abertura As New cAberturaCaixa With {.Empresa = 1}
        Assert.True(abertura.LocalizarPrimeiro())
        Assert.Equal(CShort(1), abertura.Periodo)
        Assert.Equal(#6:30:00 AM#.TimeOfDay, abertura.HoraAbertura.TimeOfDay)
        ' An opening that was never closed reads back CDate("00:00:00"), the zero Date, as its
        ' closing date.
        Assert.Equal(CDate("00:00:00"), abertura.DataFechamento)
        ' On the first row LocalizarAnterior returns False. The later steps show a failed move
        ' keeps the current row: after the False at the end, stepping back still lands on period
        ' 2.
        Assert.False(abertura.LocalizarAnterior())
        Assert.True(abertura.LocalizarProximo())
        Assert.Equal(CShort(8), abertura.CodigoFuncionario)
        Assert.True(abertura.LocalizarProximo())
        Assert.Equal(#1/11/2024#, abertura.DataAbertura)
        Assert.False(abertura.LocalizarProximo())
        Assert.True(abertura.LocalizarAnterior())
        Assert.Equal(CShort(2), abertura.Periodo)
        Assert.True(abertura.LocalizarUltimo(1))
        Assert.Equal(#1/11/2024#, abertura.DataAbertura)
        abertura.HoraAbertura = #7:15:00 AM#
        ' Alterar takes the full seven-part key and writes the HoraAbertura set just before it, as
        ' the reread then confirms.
        Assert.True(abertura.Alterar(1, #1/11/2024#, "P", 1, 1, 7, 1))
        Assert.True(abertura.LocalizarCodigo(1, #1/11/2024#, "P", 1, 1, 7, 1))
        Assert.Equal(#7:15:00 AM#.TimeOfDay, abertura.HoraAbertura.TimeOfDay)
        ' Same key with employee 9 matches nothing, so the lookup returns False.
        Assert.False(abertura.LocalizarCodigo(1, #1/11/2024#, "P", 1, 1, 9, 1))
        Assert.True(abertura.Excluir(1, #1/11/2024#, "P", 1, 1, 7, 1))
        ' A second delete of a key already gone returns False rather than True.
        Assert.False(abertura.Excluir(1, #1/11/2024#, "P", 1, 1, 7, 1))
        ' Three rows inserted minus one deleted leaves 2.
        Assert.Equal(2, abertura.MontaDS("SELECT * FROM AberturaCaixa").Tables("AberturaCaixa").Rows.Count)
        ' LocalizarDataTipoPer keys on company, date, type, period, island and movement, without
        ' the employee. Period 2 yields employee 8, and period 3 has no row.
        Assert.True(abertura.LocalizarDataTipoPer(1, Dia, "P", 2, 1, 1))
        Assert.Equal(CShort(8), abertura.CodigoFuncionario)
        Assert.False(abertura.LocalizarDataTipoPer(1, Dia, "P", 3, 1, 1))
        ' The class must not have raised any message during the whole sequence.
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Abertura_NavegaAlemDas30DoDiaELeHoraVazia()
        ' Forty openings that differ only by employee, so neighbours are found by employee order
        ' past the 30th row: 35 steps to 36 and 3 steps back to 2.
        For funcionario As Short = 1 To 40   ' more than 30 openings on one day
            NovaAbertura(Dia, 1, 1, funcionario)
        Next
        Dim abertura As New cAberturaCaixa()
        Assert.True(abertura.LocalizarCodigo(1, Dia, "P", 1, 1, 35, 1))
        Assert.True(abertura.LocalizarProximo())
        Assert.Equal(CShort(36), abertura.CodigoFuncionario)
        Assert.True(abertura.LocalizarCodigo(1, Dia, "P", 1, 1, 3, 1))
        Assert.True(abertura.LocalizarAnterior())
        Assert.Equal(CShort(2), abertura.CodigoFuncionario)
        Dim meiaNoite As New cAberturaCaixa With {.Empresa = 1, .DataAbertura = Dia, .TipoCaixa = "P", .Periodo = 3, .NumeroIlha = 1,
                                                  .CodigoFuncionario = 9, .HoraAbertura = #12:00:00 AM#, .TipoMovimento = 1}
        ' HoraAbertura is exactly midnight, a TimeOfDay of zero.
        Assert.True(meiaNoite.Incluir())   ' a shift opened at midnight: Hora da Abertura stored as Null
        ' Closing employee 2 between the insert and the reread must leave the midnight row
        ' untouched.
        Assert.True(abertura.FechaCaixa(1, Dia, "P", 1, 1, 2, 1, Dia, #2:00:00 PM#, 3))
        Assert.True(abertura.LocalizarCodigo(1, Dia, "P", 1, 1, 2, 1))
        Assert.True(abertura.LocalizarCodigo(1, Dia, "P", 3, 1, 9, 1))
        ' The midnight row reads back with a zero time, a zero closing date and FechadoPeloNivel
        ' 0.
        Assert.Equal(TimeSpan.Zero, abertura.HoraAbertura.TimeOfDay)
        Assert.Equal(CDate("00:00:00"), abertura.DataFechamento)
        Assert.Equal(CShort(0), abertura.FechadoPeloNivel)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Abertura_FechaReabreEDizQuemEsta()
        ' Names are needed because LocalizarDataPeriodo reports the employee's name.
        Sql("INSERT INTO Funcionario (Empresa, Codigo, Nome) VALUES (1, 7, 'Ana'), (1, 8, 'Rui')")
        NovaAbertura(Dia, 1, 1, 7)
        NovaAbertura(Dia, 2, 1, 8)
        Dim abertura As New cAberturaCaixa()
        Assert.Equal("CAIXA ABERTO|@|Ana|@|", abertura.LocalizarDataPeriodo(1, Dia, "P", 1, 1, 1))
        Assert.True(abertura.FechaCaixa(1, Dia, "P", 1, 1, 7, 1, Dia, #2:00:00 PM#, 3))
        Assert.Equal("CAIXA FECHADO|@|Ana|@|", abertura.LocalizarDataPeriodo(1, Dia, "P", 1, 1, 1))
        Assert.Equal("CAIXA ABERTO|@|Rui|@|", abertura.LocalizarDataPeriodo(1, Dia, "P", 2, 1, 1))
        Assert.Equal("", abertura.LocalizarDataPeriodo(1, Dia, "P", 3, 1, 1))
        Assert.True(abertura.LocalizarCodigo(1, Dia, "P", 1, 1, 7, 1))
        Assert.Equal(Dia, abertura.DataFechamento)
        Assert.Equal(#2:00:00 PM#.TimeOfDay, abertura.HoraFechamento.TimeOfDay)
        Assert.Equal(CShort(3), abertura.FechadoPeloNivel)
        ' Reopening turns the status text back to CAIXA ABERTO.
        Assert.True(abertura.ReabreCaixa(1, Dia, "P", 1, 1, 7, 1))
        Assert.Equal("CAIXA ABERTO|@|Ana|@|", abertura.LocalizarDataPeriodo(1, Dia, "P", 1, 1, 1))
        ' Employee 9 has no opening, so both closing and reopening return False.
        Assert.False(abertura.FechaCaixa(1, Dia, "P", 1, 1, 9, 1, Dia, #2:00:00 PM#, 3))
        Assert.False(abertura.ReabreCaixa(1, Dia, "P", 1, 1, 9, 1))
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Abertura_ConfereERecebePeloFinanceiro()
        NovaAbertura(Dia, 1, 1, 7)
        NovaAbertura(Dia, 2, 1, 8)
        Dim abertura As New cAberturaCaixa()
        ' After the key come conference date and level 5. RecebeCaixaFinanceiro then sets the
        ' received flag to True.
        Assert.True(abertura.ConfereCaixa(1, Dia, "P", 2, 1, 8, 1, #1/12/2024#, 5))
        Assert.True(abertura.RecebeCaixaFinanceiro(1, Dia, "P", 2, 1, 8, 1, True))
        Assert.True(abertura.LocalizarCodigo(1, Dia, "P", 2, 1, 8, 1))
        Assert.Equal(#1/12/2024#, abertura.DataConferencia)
        Assert.Equal(CShort(5), abertura.ConferidoPeloNivel)
        Assert.True(abertura.RecebidoPeloFinanceiro)
        ' The period 1 row stays untouched, with level 0 and not received.
        Assert.True(abertura.LocalizarCodigo(1, Dia, "P", 1, 1, 7, 1))
        Assert.False(abertura.RecebidoPeloFinanceiro)
        Assert.Equal(CShort(0), abertura.ConferidoPeloNivel)
        ' Period 3 has no opening, so both calls return False.
        Assert.False(abertura.ConfereCaixa(1, Dia, "P", 3, 1, 8, 1, #1/12/2024#, 5))
        Assert.False(abertura.RecebeCaixaFinanceiro(1, Dia, "P", 3, 1, 8, 1, True))
        Assert.Empty(Mensagens)
    End Sub

    Private Shared Sub NovoSuprimento(ByVal pData As Date, ByVal pPeriodo As Short, ByVal pComposicao As Short, ByVal pValor As Decimal)
        ' Island is always 1. Supply keys in later calls run company, date, period, island,
        ' composition.
        Dim suprimento As New cSuprimentoCaixa With {.Empresa = 1, .Data = pData, .Periodo = pPeriodo, .NumeroIlha = 1, .CodigoComposicao = pComposicao, .Valor = pValor}
        Assert.True(suprimento.Incluir())
    End Sub

    <Fact>
    Public Sub Suprimento_CadastroCompleto()
        ' Browsing order is date, period, composition: 50.25, 20, then the next day's 10.
        NovoSuprimento(Dia, 1, 1, 50.25D)
        NovoSuprimento(Dia, 1, 2, 20D)
        NovoSuprimento(#1/11/2024#, 1, 1, 10D)
        Dim suprimento As New cSuprimentoCaixa With {.Empresa = 1}
        Assert.True(suprimento.LocalizarPrimeiro())
        Assert.Equal(50.25D, suprimento.Valor)
        Assert.False(suprimento.LocalizarAnterior())
        Assert.True(suprimento.LocalizarProximo())
        Assert.Equal(CShort(2), suprimento.CodigoComposicao)
        Assert.True(suprimento.LocalizarProximo())
        ' The failed move leaves the row on the next day, so stepping back reaches 20.
        Assert.False(suprimento.LocalizarProximo())
        Assert.Equal(#1/11/2024#, suprimento.Data)
        Assert.True(suprimento.LocalizarAnterior())
        Assert.Equal(20D, suprimento.Valor)
        Assert.True(suprimento.LocalizarUltimo(1))
        suprimento.Valor = 15.5D
        Assert.True(suprimento.Alterar(1, #1/11/2024#, 1, 1, 1))
        Assert.True(suprimento.LocalizarCodigo(1, #1/11/2024#, 1, 1, 1))
        Assert.Equal(15.5D, suprimento.Valor)
        Assert.False(suprimento.LocalizarCodigo(1, #1/11/2024#, 1, 1, 9))
        Assert.True(suprimento.Excluir(1, #1/11/2024#, 1, 1, 1))
        Assert.False(suprimento.Excluir(1, #1/11/2024#, 1, 1, 1))
        Assert.Equal(2, suprimento.MontaDS("SELECT * FROM SuprimentoCaixa").Tables("SuprimentoCaixa").Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub Suprimento_PassaDeTurnoEmTurnoEExcluiOTurno()
        ' Each value marks its row: period 1 composition 1 = 1, period 1 composition 2 = 2, period
        ' 2 composition 1 = 3, period 2 composition 2 = 4.
        NovoSuprimento(Dia, 1, 1, 1D)
        NovoSuprimento(Dia, 1, 2, 2D)
        NovoSuprimento(Dia, 2, 1, 3D)
        NovoSuprimento(Dia, 2, 2, 4D)
        Dim suprimento As New cSuprimentoCaixa With {.Empresa = 1}
        Assert.True(suprimento.LocalizarPrimeiro())
        ' From period 1 composition 1, this skips the rest of the period and lands on the first
        ' row of period 2 (3). From period 2 there is no later period, so it returns False.
        Assert.True(suprimento.LocalizarProximoPerData())
        Assert.Equal(3D, suprimento.Valor)
        Assert.False(suprimento.LocalizarProximoPerData())
        Assert.True(suprimento.LocalizarCodigo(1, Dia, 2, 1, 2))
        ' From period 2 composition 2 this lands on the last row of period 1 (2). From there
        ' nothing earlier exists, so it returns False.
        Assert.True(suprimento.LocalizarAnteriorPerData())
        Assert.Equal(2D, suprimento.Valor)
        Assert.False(suprimento.LocalizarAnteriorPerData())
        ' This removes every period 1 row for that day and island. Repeating it finds nothing and
        ' returns False.
        Assert.True(suprimento.ExcluirDataPer(1, Dia, 1, 1))
        Assert.False(suprimento.ExcluirDataPer(1, Dia, 1, 1))
        Assert.Equal(2L, Sql("SELECT COUNT(*) FROM SuprimentoCaixa WHERE Periodo = 2"))
        Assert.Equal(0L, Sql("SELECT COUNT(*) FROM SuprimentoCaixa WHERE Periodo = 1"))
        ' More than 100 rows on one day: the browse still finds the neighbours past the 100th row.
        For composicao As Short = 1 To 101
            NovoSuprimento(Dia, 1, composicao, 1D)
        Next
        NovoSuprimento(#1/9/2024#, 1, 1, 9D)
        ' After the 101 refills, period 1 has compositions 1–101 worth 1 each and the previous day
        ' has one row worth 9. From period 2 composition 1 the next row is composition 2 (4).
        Assert.True(suprimento.LocalizarCodigo(1, Dia, 2, 1, 1))
        Assert.True(suprimento.LocalizarProximo())
        Assert.Equal(4D, suprimento.Valor)
        ' From composition 101 the jump to the next period still reaches period 2's first row (3).
        Assert.True(suprimento.LocalizarCodigo(1, Dia, 1, 1, 101))
        Assert.True(suprimento.LocalizarProximoPerData())
        Assert.Equal(3D, suprimento.Valor)
        Assert.True(suprimento.LocalizarCodigo(1, Dia, 1, 1, 1))
        ' Both previous-row moves from the day's first row cross into the previous day's row (9).
        Assert.True(suprimento.LocalizarAnterior())
        Assert.Equal(9D, suprimento.Valor)
        Assert.True(suprimento.LocalizarCodigo(1, Dia, 1, 1, 1))
        Assert.True(suprimento.LocalizarAnteriorPerData())
        Assert.Equal(9D, suprimento.Valor)
    End Sub

End Class
