' Fuel registers: fuels, nozzles, tanks, pumps, physical pumps, tank capacities and measure tables.
Public MustInherit Class CombustivelBase
    Inherits BaseDeTeste

    ''' <summary>
    ''' Three consecutive days. Tests that order rows by date rely on D1 &lt; D2 &lt; D3, and D1
    ''' also serves as a plain stored value such as a seal date.
    ''' </summary>
    Protected Shared ReadOnly D1 As New Date(2024, 3, 10)
    Protected Shared ReadOnly D2 As New Date(2024, 3, 11)
    Protected Shared ReadOnly D3 As New Date(2024, 3, 12)

    ' What the classes wrote to their SGP_RN log (CriaLogRN) so far.
    Protected Function LogRN() As String
        ' Concatenates every SGP_RN_*.LOG file in the working directory. When no file exists the
        ' loop never runs and the result stays the empty string, which SemErros takes as no logged
        ' failure.
        Dim texto As String = ""
        For Each arquivo As String In Directory.GetFiles(Directory.GetCurrentDirectory(), "SGP_RN_*.LOG")
            texto &= File.ReadAllText(arquivo)
        Next
        Return texto
    End Function

    ' No message box and no log line: nothing failed silently.
    Protected Sub SemErros()
        ' Both checks must hold: Mensagens must be empty and no RN log text may exist. A method
        ' that returned its value but logged an error therefore still fails the test.
        Assert.Empty(Mensagens)
        Assert.Equal("", LogRN())
    End Sub

    ''' <summary>
    ''' Runs raw SQL on sgp_data.mdb under PastaDados. Tests use it to count rows, where COUNT(*)
    ''' comes back as a Long (hence 2L), and to set columns the classes do not write.
    ''' </summary>
    Protected Function Banco(ByVal pSQL As String) As Object
        Return Consulta(PastaDados & "sgp_data.mdb", pSQL)
    End Function

End Class

Public Class CombustivelCadastroTests
    Inherits CombustivelBase

    <Fact>
    Public Sub Combustivel_Cadastro()
        ' The codes are inserted as GC, AL, DS, but navigation below walks AL, DS, GC, so the
        ' register is ordered by code, not by insertion.
        For Each c As String() In {New String() {"GC", "Gasolina"}, New String() {"AL", "Alcool"}, New String() {"DS", "Diesel"}}
            Assert.True(New cCombustivel With {.Empresa = 1, .Codigo = c(0), .Nome = c(1), .QuantidadeEmEstoque = 1500.5D, .PrecoMedio = 5.4321D, .Ordem = 1}.Incluir())
        Next
        Dim comb As New cCombustivel With {.Empresa = 1}
        Assert.True(comb.LocalizarPrimeiro())
        Assert.Equal("AL", comb.Codigo)
        ' Stepping back from the first row returns False rather than wrapping around.
        Assert.False(comb.LocalizarAnterior())
        Assert.True(comb.LocalizarProximo())
        Assert.Equal("DS", comb.Codigo)
        Assert.True(comb.LocalizarUltimo(1))
        Assert.Equal("GC", comb.Codigo)
        Assert.Equal(1500.5D, comb.QuantidadeEmEstoque)
        Assert.Equal(5.4321D, comb.PrecoMedio)
        Assert.False(comb.LocalizarProximo())
        Assert.True(comb.LocalizarAnterior())
        Assert.Equal("DS", comb.Codigo)
        ' LocalizarNome loads the GC row into comb, so Alterar(1, "GC") writes that row with only
        ' the name changed.
        Assert.True(comb.LocalizarNome(1, "Gasolina"))
        comb.Nome = "Gasolina Comum"
        Assert.True(comb.Alterar(1, "GC"))
        Assert.True(comb.Excluir(1, "AL"))
        Assert.False(comb.LocalizarCodigo(1, "AL"))
        ' The company is part of the key: GC exists only under company 1.
        Assert.False(comb.LocalizarCodigo(2, "GC"))
        Assert.True(comb.LocalizarCodigo(1, "GC"))
        Assert.Equal("Gasolina Comum", comb.Nome)
        ' Three rows were inserted and AL was deleted, leaving two.
        Assert.Equal(2, comb.MontaDS("SELECT * FROM Combustivel").Tables("Combustivel").Rows.Count)
        SemErros()
    End Sub

    <Fact>
    Public Sub BicoAutomacao_Cadastro()
        ' These rows carry no company. The nozzle code alone is the key used by LocalizarCodigo,
        ' Alterar and Excluir.
        Assert.True(New cBicoAutomacao With {.CodigoBico = 1, .CodigoAutomacao = "01A"}.Incluir())
        Assert.True(New cBicoAutomacao With {.CodigoBico = 2, .CodigoAutomacao = "02B"}.Incluir())
        Dim bico As New cBicoAutomacao()
        Assert.True(bico.LocalizarCodigo(2))
        Assert.Equal("02B", bico.CodigoAutomacao)
        bico.CodigoAutomacao = "02C"
        Assert.True(bico.Alterar(2))
        Assert.True(bico.Excluir(1))
        Assert.False(bico.LocalizarCodigo(1))
        ' Deleting a missing nozzle returns False, and SemErros at the end still passes, so this
        ' miss leaves no RN log line.
        Assert.False(bico.Excluir(9))
        Assert.True(bico.LocalizarCodigo(2))
        Assert.Equal("02C", bico.CodigoAutomacao)
        Assert.Equal(1, bico.MontaDS("SELECT * FROM BicoAutomacao").Tables("BicoAutomacao").Rows.Count)
        SemErros()
    End Sub

    <Fact>
    Public Sub CapacidadeTanque_Cadastro()
        ' Inserted as 15000, 5000, 30000. Navigation below runs 5000, 15000, 30000, so the
        ' capacity value itself is the ordered key.
        For Each c As Decimal In {15000D, 5000D, 30000D}
            Assert.True(New cCapacidadeTanque With {.CapacidadeArmazenamento = c}.Incluir())
        Next
        Dim cap As New cCapacidadeTanque()
        Assert.True(cap.LocalizarPrimeiro())
        Assert.Equal(5000D, cap.CapacidadeArmazenamento)
        Assert.False(cap.LocalizarAnterior())
        Assert.True(cap.LocalizarProximo())
        Assert.Equal(15000D, cap.CapacidadeArmazenamento)
        Assert.True(cap.LocalizarUltimo())
        Assert.Equal(30000D, cap.CapacidadeArmazenamento)
        Assert.False(cap.LocalizarProximo())
        cap.CapacidadeArmazenamento = 20000D
        ' Alterar(15000) rewrites the key itself: the row becomes 20000. That is why 15000 is no
        ' longer found and 20000 can be deleted.
        Assert.True(cap.Alterar(15000D))
        Assert.False(cap.LocalizarCodigo(15000D))
        Assert.True(cap.Excluir(20000D))
        ' The remaining rows are 5000 and 30000.
        Assert.Equal(2, cap.MontaDS("SELECT * FROM Capacidade_Tanque").Tables("Capacidade_Tanque").Rows.Count)
        Assert.True(New cCapacidadeTanque With {.CapacidadeArmazenamento = 7500.5D}.Incluir())
        ' 7500.5 falls between 5000 and 30000, and the next and previous steps from it reach those
        ' two. Neighbours are therefore found by value, and a fractional key works.
        Assert.True(cap.LocalizarCodigo(7500.5D))
        Assert.True(cap.LocalizarProximo())
        Assert.Equal(30000D, cap.CapacidadeArmazenamento)
        Assert.True(cap.LocalizarCodigo(7500.5D))
        Assert.True(cap.LocalizarAnterior())
        Assert.Equal(5000D, cap.CapacidadeArmazenamento)
        Assert.True(cap.Excluir(7500.5D))
        SemErros()
    End Sub

    <Fact>
    Public Sub ConvMedicaoComb_Cadastro()
        ' Each level scales the readings: level 2 gives 2 * 10.5 = 21 and level 3 gives 3 * 30.25
        ' = 90.75, the values checked below.
        For medida As Short = 1 To 3
            Assert.True(New cConvMedicaoComb With {.Empresa = 1, .Medida = medida, .MedicaoTanque10 = medida * 10.5D, .MedicaoTanque30 = medida * 30.25D}.Incluir())
        Next
        Dim conv As New cConvMedicaoComb With {.Empresa = 1}
        Assert.True(conv.LocalizarPrimeiro())
        Assert.Equal(CShort(1), conv.Medida)
        Assert.False(conv.LocalizarAnterior())
        Assert.True(conv.LocalizarProximo())
        Assert.Equal(21D, conv.MedicaoTanque10)
        Assert.True(conv.LocalizarUltimo(1))
        Assert.Equal(90.75D, conv.MedicaoTanque30)
        Assert.False(conv.LocalizarProximo())
        Assert.True(conv.LocalizarAnterior())
        ' After stepping back from the last row the object holds level 2, so Alterar(1, 2) stores
        ' level 2 with a tank-15 reading of 7.5.
        conv.MedicaoTanque15 = 7.5D
        Assert.True(conv.Alterar(1, 2))
        Assert.True(conv.Excluir(1, 3))
        Assert.False(conv.LocalizarCodigo(1, 3))
        Assert.True(conv.LocalizarCodigo(1, 2))
        Assert.Equal(7.5D, conv.MedicaoTanque15)
        Assert.Equal(2, conv.MontaDS("SELECT * FROM Conversao_Medicao_Combustivel").Tables(0).Rows.Count)
        SemErros()
    End Sub

    <Fact>
    Public Sub TanqueCombustivel_CadastroEPrimeiroTanqueDoCombustivel()
        ' Tanks are inserted out of order (3 GC, 1 DS, 2 GC). This shows that
        ' LocalizarPrimeiroTanqueComb returns the lowest-numbered tank of the fuel, 2, not the
        ' first one inserted, 3.
        For Each t As Object() In {New Object() {3S, "GC"}, New Object() {1S, "DS"}, New Object() {2S, "GC"}}
            Assert.True(New cTanqueCombustivel With {.Empresa = 1, .NumeroTanque = t(0), .TipoCombustivel = t(1), .CapacidadeArmazenamento = 15000}.Incluir())
        Next
        Dim tanque As New cTanqueCombustivel With {.Empresa = 1}
        Assert.True(tanque.LocalizarPrimeiroTanqueComb(1, "GC"))
        Assert.Equal(CShort(2), tanque.NumeroTanque)
        Assert.False(tanque.LocalizarPrimeiroTanqueComb(1, "AL"))
        ' Overall order is by tank number, so the first row is tank 1, the diesel tank.
        Assert.True(tanque.LocalizarPrimeiro())
        Assert.Equal("DS", tanque.TipoCombustivel)
        Assert.False(tanque.LocalizarAnterior())
        Assert.True(tanque.LocalizarProximo())
        Assert.Equal(CShort(2), tanque.NumeroTanque)
        Assert.True(tanque.LocalizarUltimo(1))
        Assert.Equal(CShort(3), tanque.NumeroTanque)
        Assert.False(tanque.LocalizarProximo())
        tanque.CapacidadeArmazenamento = 30000
        ' Only the capacity changes; the key stays company 1, tank 3.
        Assert.True(tanque.Alterar(1, 3))
        Assert.True(tanque.Excluir(1, 1))
        Assert.False(tanque.LocalizarCodigo(1, 1))
        Assert.True(tanque.LocalizarCodigo(1, 3))
        Assert.Equal(30000, tanque.CapacidadeArmazenamento)
        Assert.Equal(2, tanque.MontaDS("SELECT * FROM Tanque_Combustivel").Tables("Tanque_Combustivel").Rows.Count)
        SemErros()
    End Sub

    ''' <summary>
    ''' Inserts a pump with fixed prices, tank "1", island 1 and a serial of "S" plus its code, and
    ''' asserts the insert. Callers vary the code, fuel, price type and product.
    ''' </summary>
    Private Shared Function NovaBomba(ByVal pCodigo As Short, ByVal pTipo As String, ByVal pPreco As String, ByVal pProduto As Integer) As cBomba
        Dim bomba As New cBomba With {.Empresa = 1, .Codigo = pCodigo, .TipoCombustivel = pTipo, .PrecoCusto = 4.1234D, .PrecoVenda = 5.999D,
                                       .NumeroTanque = "1", .NumeroIlha = 1, .TipoPreco = pPreco, .CodigoProduto = pProduto, .NumeroSerie = "S" & pCodigo}
        Assert.True(bomba.Incluir())
        Return bomba
    End Function

    <Fact>
    Public Sub Bomba_CadastroEConsultas()
        ' Codes 2, 1, 3 are inserted out of order; navigation follows the code.
        NovaBomba(2, "GC", "AV", 101)
        NovaBomba(1, "GC", "PZ", 101)
        NovaBomba(3, "DS", "AV", 102)
        Dim bomba As New cBomba With {.Empresa = 1}
        Assert.True(bomba.LocalizarPrimeiro())
        Assert.Equal(CShort(1), bomba.Codigo)
        Assert.Equal(4.1234D, bomba.PrecoCusto)
        Assert.False(bomba.LocalizarAnterior())
        Assert.True(bomba.LocalizarProximo())
        Assert.Equal(CShort(2), bomba.Codigo)
        Assert.True(bomba.LocalizarUltimo(1))
        Assert.False(bomba.LocalizarProximo())
        ' LocalizarCodigoProduto returns the fuel type of the pump with that product, and the
        ' empty string when no pump matches.
        Assert.Equal("DS", bomba.LocalizarCodigoProduto(1, 102))
        Assert.Equal("", bomba.LocalizarCodigoProduto(1, 999))
        ' Pump 1 is GC too but has price type PZ, so the GC/AV search lands on pump 2.
        Assert.True(bomba.LocalizarTipoCombustivelPreco(1, "GC", "AV"))
        Assert.Equal(CShort(2), bomba.Codigo)
        Assert.False(bomba.LocalizarTipoCombustivelPreco(1, "DS", "PZ"))
        Assert.True(bomba.LocalizarTipoCombustivel(1, "DS"))
        Assert.Equal(CShort(3), bomba.Codigo)
        ' With pump 3 loaded, AlterarCodigoProduto(1, 101) writes the sale price to the pumps of
        ' product 101. That is pumps 1 and 2, hence the count of 2, while pump 3 (product 102)
        ' keeps 5.999. Product 999 matches nothing and returns False.
        bomba.PrecoVenda = 6.199D
        Assert.True(bomba.AlterarCodigoProduto(1, 101))
        Assert.False(bomba.AlterarCodigoProduto(1, 999))
        Assert.Equal(2L, Banco("SELECT COUNT(*) FROM Bomba WHERE [Preco de Venda] = 6.199"))
        ' Reloading pump 3 replaces the in-memory 6.199 with its stored price before the island is
        ' changed and written.
        Assert.True(bomba.LocalizarCodigo(1, 3))
        bomba.NumeroIlha = 2
        Assert.True(bomba.Alterar(1, 3))
        Assert.True(bomba.Excluir(1, 1))
        Assert.False(bomba.LocalizarCodigo(1, 1))
        ' Pump 1 is deleted, leaving pumps 2 and 3, both with an island above zero.
        Assert.Equal(2, bomba.MontaDS("SELECT * FROM Bomba WHERE [Numero da Ilha] > 0").Tables("Bomba").Rows.Count)
        SemErros()
    End Sub

    <Fact>
    Public Sub BombaFisica_CadastroEConsultas()
        For codigo As Short = 1 To 3
            ' Only pump 2 has digital reading, which the second navigation step checks.
            Assert.True(New cBombaFisica With {.Empresa = 1, .Codigo = codigo, .Fabricante = "Wayne", .Modelo = "M" & codigo, .NumeroSerie = "NS" & codigo,
                                               .LeituraDigital = (codigo = 2), .QuantidadeDigitoLeitura = 7, .NumeroLacre = "L1", .DataAplicacaoLacre = D1}.Incluir())
        Next
        ' The look-ups by fuel, price type and product filter on columns the register does not write.
        Banco("UPDATE BombaFisica SET [Tipo de Combustivel] = 'GC', [Tipo de Preco] = 'AV', [Codigo do Produto] = 101 WHERE Codigo >= 2")
        ' After the update, pumps 2 and 3 are GC/AV with product 101 and pump 1 has none of these.
        ' Each look-up below can therefore only match pump 2 or 3.
        Dim bomba As New cBombaFisica With {.Empresa = 1}
        Assert.True(bomba.LocalizarPrimeiro())
        Assert.False(bomba.LocalizarAnterior())
        Assert.True(bomba.LocalizarProximo())
        Assert.True(bomba.LeituraDigital)
        Assert.Equal(D1, bomba.DataAplicacaoLacre)
        Assert.True(bomba.LocalizarUltimo(1))
        Assert.Equal("M3", bomba.Modelo)
        Assert.False(bomba.LocalizarProximo())
        Assert.Equal("GC", bomba.LocalizarCodigoProduto(1, 101))
        Assert.Equal("", bomba.LocalizarCodigoProduto(1, 999))
        ' Both pumps 2 and 3 match, and the lower code, 2, is returned.
        Assert.True(bomba.LocalizarTipoCombustivelPreco(1, "GC", "AV"))
        Assert.Equal(CShort(2), bomba.Codigo)
        Assert.True(bomba.LocalizarTipoCombustivel(1, "GC"))
        Assert.False(bomba.LocalizarTipoCombustivel(1, "DS"))
        bomba.NumeroLacre = "L2"
        Assert.True(bomba.Alterar(1, 2))
        Assert.True(bomba.Excluir(1, 1))
        Assert.False(bomba.LocalizarCodigo(1, 1))
        Assert.True(bomba.LocalizarCodigo(1, 2))
        Assert.Equal("L2", bomba.NumeroLacre)
        ' The dataset table is named Bomba even though the query reads BombaFisica.
        Assert.Equal(2, bomba.MontaDS("SELECT * FROM BombaFisica").Tables("Bomba").Rows.Count)
        Assert.True(New cBombaFisica With {.Empresa = 1, .Codigo = 4, .Modelo = "M4"}.Incluir())   ' no seal date: stored as NULL
        Assert.True(bomba.LocalizarCodigo(1, 4))
        Assert.Equal("M4", bomba.Modelo)
        ' The seal date stored as NULL reads back as Date.MinValue.
        Assert.Equal(Date.MinValue, bomba.DataAplicacaoLacre)
        SemErros()
    End Sub

End Class
