' Cash desk receipts: cComposicaoRecebimento, cMovimentoRecebimento and cMovimentoCreditoAntecipado.
Public Class CaixaRecebimentoTests
    Inherits BaseCaixa

    ''' <summary>
    ''' Fills every column of a composition for company 1, requires Incluir to succeed and returns
    ''' the Numero that Incluir left on the object, so callers can see how numbers are handed out.
    ''' </summary>
    Private Shared Function NovaComposicao(ByVal pComposicao As cComposicaoRecebimento, ByVal pData As Date, ByVal pSequencia As Short, ByVal pValor As Decimal) As Short
        With pComposicao
            .Empresa = 1 : .Data = pData : .Sequencia = pSequencia : .TipoDocumento = "CH" : .CodigoRecebimento = 2
            .DataInicial = pData : .DataFinal = pData : .TipoData = "E" : .NumeroDocumento = "D" & pSequencia : .ValorRecebido = pValor
            .Quantidade = 1.5D : .Observacao = "Obs" : .ComplementoRegistro = "" : .Periodo = 1 : .CodigoCliente = 70000
        End With
        Assert.True(pComposicao.Incluir())
        Return pComposicao.Numero
    End Function

    <Fact>
    Public Sub ComposicaoRecebimento_NumeroNaPrimeiraSequenciaECadastro()
        Dim primeira As New cComposicaoRecebimento()
        ' Reusing one object for Sequencia 2 keeps Numero 1, and a fresh object starting at
        ' Sequencia 1 on the same day gets 2. Another date starts again at 1, so numbers count per
        ' company and date.
        Assert.Equal(CShort(1), NovaComposicao(primeira, Dia, 1, 10D))
        Assert.Equal(CShort(1), NovaComposicao(primeira, Dia, 2, 20D))
        Assert.Equal(CShort(2), NovaComposicao(New cComposicaoRecebimento(), Dia, 1, 30D))
        Assert.Equal(CShort(1), NovaComposicao(New cComposicaoRecebimento(), #1/11/2024#, 1, 40D))
        Dim composicao As New cComposicaoRecebimento()
        ' ProximoRegistro answers one past the highest Numero of that day: 2 exists on this day,
        ' so 3, while a date with no compositions gives 1.
        Assert.Equal(3, composicao.ProximoRegistro(1, Dia))
        Assert.Equal(1, composicao.ProximoRegistro(1, #1/12/2024#))
        ' The key runs company, date, Numero, Sequencia: Numero 1 Sequencia 2 is the composition
        ' saved with 20.00, and Sequencia 3 was never stored.
        Assert.True(composicao.LocalizarCodigo(1, Dia, 1, 2))
        Assert.Equal(20D, composicao.ValorRecebido)
        Assert.Equal(1.5D, composicao.Quantidade)
        Assert.Equal(70000, composicao.CodigoCliente)
        Assert.False(composicao.LocalizarCodigo(1, Dia, 1, 3))
        ' The apostrophe checks that a value holding a single quote goes through Alterar and comes
        ' back unchanged.
        composicao.Observacao = "D'Avila"
        Assert.True(composicao.Alterar(1, Dia, 1, 2))
        Assert.True(composicao.LocalizarCodigo(1, Dia, 1, 2))
        Assert.Equal("D'Avila", composicao.Observacao)
        ' Excluir reports False once the row is gone, so a repeated delete is visible to the
        ' caller.
        Assert.True(composicao.Excluir(1, Dia, 1, 2))
        Assert.False(composicao.Excluir(1, Dia, 1, 2))
        ' Four compositions were added and one removed, leaving 3. MontaDS names its table
        ' ComposicaoRecebimento, so it can be fetched by that name.
        Assert.Equal(3, composicao.MontaDS("SELECT * FROM ComposicaoRecebimento").Tables("ComposicaoRecebimento").Rows.Count)
        Assert.True(New cComposicaoRecebimento With {.Empresa = 1, .Data = #1/12/2024#, .Sequencia = 1, .CodigoCliente = 9}.Incluir())   ' no initial or final date: stored as NULL
        ' The row saved with null dates is still found by its key and its other fields are read
        ' back.
        Assert.True(composicao.LocalizarCodigo(1, #1/12/2024#, 1, 1))
        Assert.Equal(9, composicao.CodigoCliente)
        ' None of the calls above left a message in Mensagens.
        Assert.Empty(Mensagens)
    End Sub

    ''' <summary>
    ''' Adds a receipt of company 1 and returns the NumeroMovimento that Incluir assigned. The
    ''' financial movement number also goes into the document number, so receipts can be told apart
    ''' when read back.
    ''' </summary>
    Private Shared Function NovoRecebimento(ByVal pData As Date, ByVal pPeriodo As Short, ByVal pTipo As Short, ByVal pFinanceiro As Integer, ByVal pValor As Decimal) As Short
        Dim recebimento As New cMovimentoRecebimento With {.Empresa = 1, .Data = pData, .Periodo = pPeriodo, .TipoRecebimento = pTipo, .TipoData = "E",
                                                           .DataInicial = pData, .DataFinal = pData, .NumeroDocumento = "R" & pFinanceiro, .ValorRecebido = pValor,
                                                           .NumeroMovimentoFinanceiro = pFinanceiro, .ValorBruto = pValor, .Juros = 0.5D}
        Assert.True(recebimento.Incluir())
        Return recebimento.NumeroMovimento
    End Function

    <Fact>
    Public Sub Recebimento_NumeracaoDoDiaBuscaEspecialECadastro()
        ' NumeroMovimento counts per company and date only: the receipt of period 2 and type 2
        ' still takes 3 after 1 and 2, and another date restarts at 1.
        Assert.Equal(CShort(1), NovoRecebimento(Dia, 1, 1, 76, 10D))
        Assert.Equal(CShort(2), NovoRecebimento(Dia, 1, 1, 77, 20D))
        Assert.Equal(CShort(3), NovoRecebimento(Dia, 2, 2, 78, 30D))
        Assert.Equal(CShort(1), NovoRecebimento(#1/11/2024#, 1, 1, 79, 40D))
        ' The navigation below runs from this object, which carries only company 1 and type 1.
        Dim recebimento As New cMovimentoRecebimento With {.Empresa = 1, .TipoRecebimento = 1}
        Assert.Equal(4, recebimento.ProximoRegistro(1, Dia))
        ' LocalizarRegistroEspecial finds a receipt by company, date, period, type and financial
        ' movement number; asking for period 2 instead of 1 misses it.
        Assert.True(recebimento.LocalizarRegistroEspecial(1, Dia, 1, 1, 77))
        Assert.Equal(20D, recebimento.ValorRecebido)
        Assert.Equal(0.5D, recebimento.Juros)
        Assert.False(recebimento.LocalizarRegistroEspecial(1, Dia, 2, 1, 77))
        ' Stepping forward goes from the first receipt to R77 and then to the 11 January one,
        ' passing over the period 2, type 2 receipt; nothing follows it.
        Assert.True(recebimento.LocalizarPrimeiro())
        Assert.False(recebimento.LocalizarAnterior())
        Assert.True(recebimento.LocalizarProximo())
        Assert.Equal("R77", recebimento.NumeroDocumento)
        Assert.True(recebimento.LocalizarProximo())
        Assert.Equal(#1/11/2024#, recebimento.Data)
        Assert.False(recebimento.LocalizarProximo())
        Assert.True(recebimento.LocalizarAnterior())
        Assert.Equal(CShort(2), recebimento.NumeroMovimento)
        ' LocalizarUltimo with 1 and 2 lands on the 30.00 receipt, the only one of type 2.
        Assert.True(recebimento.LocalizarUltimo(1, 2))
        Assert.Equal(30D, recebimento.ValorBruto)
        recebimento.Observacao = "Conferido"
        Assert.True(recebimento.Alterar(1, Dia, 2, 2, 3))
        Assert.True(recebimento.LocalizarCodigo(1, Dia, 2, 2, 3))
        Assert.Equal("Conferido", recebimento.Observacao)
        Assert.True(recebimento.Excluir(1, Dia, 2, 2, 3))
        Assert.False(recebimento.LocalizarCodigo(1, Dia, 2, 2, 3))
        ' Four receipts added and one deleted leave 3 rows.
        Assert.Equal(3, recebimento.MontaDS("SELECT * FROM MovimentoRecebimento").Tables(0).Rows.Count)
        For i As Integer = 1 To 57   ' more than 55 receipts on one day
            NovoRecebimento(#1/15/2024#, 1, 3, 100 + i, i)
        Next
        ' With 57 receipts on one day, stepping from 56 to 57 and from 2 back to 1 shows
        ' navigation holds at both ends of a full day.
        Assert.True(recebimento.LocalizarCodigo(1, #1/15/2024#, 1, 3, 56))
        Assert.True(recebimento.LocalizarProximo())
        Assert.Equal(CShort(57), recebimento.NumeroMovimento)
        Assert.True(recebimento.LocalizarCodigo(1, #1/15/2024#, 1, 3, 2))
        Assert.True(recebimento.LocalizarAnterior())
        Assert.Equal(CShort(1), recebimento.NumeroMovimento)
        Assert.True(New cMovimentoRecebimento With {.Empresa = 1, .Data = #1/16/2024#, .Periodo = 1, .TipoRecebimento = 3, .ValorRecebido = 9D}.Incluir())   ' no initial or final date: stored as NULL
        ' The receipt with null dates is read back, and its null final date comes out as
        ' Date.MinValue.
        Assert.True(recebimento.LocalizarCodigo(1, #1/16/2024#, 1, 3, 1))
        Assert.Equal(Date.MinValue, recebimento.DataFinal)
        Assert.Equal(9D, recebimento.ValorRecebido)
        ' A financial movement number past 32767 is found as well.
        Dim financeiro As Integer = 40000
        NovoRecebimento(Dia, 3, 1, financeiro, 5D)
        ' Period 3 holds only this receipt, so the match can come from no other row.
        Assert.True(recebimento.LocalizarRegistroEspecial(1, Dia, 3, 1, financeiro))
        Assert.Equal(5D, recebimento.ValorRecebido)
        Assert.Empty(Mensagens)
    End Sub

    ''' <summary>
    ''' Each credit gets 2 split documents worth half its value each, which later shows whether
    ''' Alterar keeps these columns.
    ''' </summary>
    Private Shared Sub NovoCredito(ByVal pData As Date, ByVal pCliente As Short, ByVal pDocumento As Integer, ByVal pValor As Decimal)
        Dim credito As New cMovimentoCreditoAntecipado With {.Empresa = 1, .Data = pData, .CodigoCliente = pCliente, .NumeroDocumento = pDocumento, .Valor = pValor,
                                                             .QuantidadeIndexada = 2.5D, .QuantidadeDocumentoFracionado = 2, .ValorporDocumentoFracionado = pValor / 2}
        Assert.True(credito.Incluir())
    End Sub

    <Fact>
    Public Sub CreditoAntecipado_CadastroEBuscaPorDocumento()
        NovoCredito(Dia, 3, 100, 10D)
        NovoCredito(Dia, 4, 101, 20D)
        NovoCredito(#1/12/2024#, 3, 100, 30D)
        Dim credito As New cMovimentoCreditoAntecipado With {.Empresa = 1}
        ' Two credits carry document 100. The one dated 12 January, which comes last in navigation
        ' order, is returned.
        Assert.True(credito.LocalizarNumeroDocumento(1, 100))
        Assert.Equal(#1/12/2024#, credito.Data)
        Assert.False(credito.LocalizarNumeroDocumento(1, 999))
        ' The navigation order is the customer 3 credit of 10.00, then customer 4 with 20.00, then
        ' the 12 January credit of 30.00.
        Assert.True(credito.LocalizarPrimeiro())
        Assert.False(credito.LocalizarAnterior())
        Assert.True(credito.LocalizarProximo())
        Assert.Equal(20D, credito.Valor)
        Assert.Equal(101, credito.NumeroDocumento)
        Assert.True(credito.LocalizarProximo())
        Assert.Equal(30D, credito.Valor)
        Assert.False(credito.LocalizarProximo())
        Assert.True(credito.LocalizarAnterior())
        Assert.Equal(CShort(4), credito.CodigoCliente)
        ' LocalizarUltimo(1) reaches the 12 January credit again, and Alterar then uses its key.
        Assert.True(credito.LocalizarUltimo(1))
        Assert.Equal(2.5D, credito.QuantidadeIndexada)
        credito.Observacao = "Frota"
        Assert.True(credito.Alterar(1, #1/12/2024#, 3, 100))
        Assert.True(credito.LocalizarCodigo(1, #1/12/2024#, 3, 100))
        Assert.Equal("Frota", credito.Observacao)
        ' 15 is the 30.00 value halved by NovoCredito, so Alterar kept the split value while
        ' changing the observation.
        Assert.Equal(15D, credito.ValorporDocumentoFracionado)
        Assert.True(credito.Excluir(1, #1/12/2024#, 3, 100))
        Assert.False(credito.LocalizarCodigo(1, #1/12/2024#, 3, 100))
        ' Three credits with one deleted leave 2 rows.
        Assert.Equal(2, credito.MontaDS("SELECT * FROM MovimentoCreditoAntecipado").Tables(0).Rows.Count)
        Assert.Empty(Mensagens)
    End Sub

    <Fact>
    Public Sub CreditoAntecipado_NavegaComMaisDe30NoDia()
        ' One credit before the busy day, 31 on it (customers 1 to 31, document 200) and one
        ' after, so navigation must leave a day holding more than 30 credits at both ends.
        NovoCredito(#1/5/2024#, 1, 1, 5D)
        For cliente As Short = 1 To 31
            NovoCredito(Dia, cliente, 200, 10D)
        Next
        NovoCredito(#1/12/2024#, 1, 300, 30D)
        Dim credito As New cMovimentoCreditoAntecipado With {.Empresa = 1}
        ' From the last customer of the day the next credit is the 12 January document 300, and
        ' from the first customer the previous one is the 5 January credit.
        Assert.True(credito.LocalizarCodigo(1, Dia, 31, 200))
        Assert.True(credito.LocalizarProximo())
        Assert.Equal(300, credito.NumeroDocumento)
        Assert.True(credito.LocalizarCodigo(1, Dia, 1, 200))
        Assert.True(credito.LocalizarAnterior())
        Assert.Equal(#1/5/2024#, credito.Data)
        Assert.Empty(Mensagens)
    End Sub

End Class
